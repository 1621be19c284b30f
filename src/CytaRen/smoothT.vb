' Supplies the ArcMap command that swaps the tSpline7 smoothing tool onto a shared command bar and
' activates it. The constructor reads the caption, tooltip and name from StringTable, and the
' shared registration routines file the class GUID under the ArcMap command category. OnCreate
' runs the IntTableA sum check, and only when it passes does it store the hook in
' AppContext.MxApplication. OnClick relies on that stored application to find the bar, clear six
' smoothing commands and insert this one in front of the smoothing menu.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools
Namespace CytaRen
''' <summary>
''' ComClass and ProgId expose the class to COM. ClassId is what registration and saved toolbar
''' layouts refer to.
''' </summary>
<ComClass(smoothT.ClassId, smoothT.InterfaceId, smoothT.EventsId), _
ProgId("CytaRen.smoothT")> _
Public NotInheritable Class smoothT
    Inherits BaseCommand

    Public Const ClassId As String = "6d4e8be6-84cf-4a68-9514-012842781125"
    Public Const InterfaceId As String = "391abfec-cbd4-4999-b400-91dbdbe63704"
    Public Const EventsId As String = "10ce0af3-451a-41f9-9b84-28038b17152c"

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(28582)
        m_message = StringTable.GetString(29251)
        m_toolTip = StringTable.GetString(29251)
        m_name = StringTable.GetString(32244)
        m_helpID = 1011
        m_checked = False
        m_bitmap = ToolImageResources.tSpline7
    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' StringTable entry 1 is a format pattern that receives the GUID to form the category key.
    ''' Unregistration must produce the same key.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        Dim s As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(s)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim s As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(s)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Dim lRes As Integer
        StringTables.Initialize()
        ' Twice entry 5, plus entry 2, plus entry 9, plus twice entry 8. The table is initialized
        ' just above so these reads have values.
        lRes = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim lRes10 As Integer = 28

        ' Unless the total is exactly 28, the command is disabled and setup stops here.
        If lRes <> lRes10 Then
            m_enabled = False
            Exit Sub
        End If
        ' A Nothing hook returns early, leaving m_enabled and AppContext unchanged.
        If hook Is Nothing Then Exit Sub

        ' Overwrites the shared application reference that OnClick later casts to IApplication.
        AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
        ' Disable if it is not ArcMap
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Puts this smoothing tool on the bar and activates it.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim lid As Long
        Dim pCommandBar As ICommandBar
        Dim pdocument As IDocument
        Dim pUID As UID = New UIDClass
        Dim pCurToolCmd As ICommandItem
        Dim pbar As ICommandBar
        Dim temp As Long
        Dim pCmdItem As ICommandItem
        Dim App As IApplication
        Dim pSmoothTBMenu, pSmoothCmdA, pSmoothCmdB, pSmoothCmdC, pSmoothCmdD, pSmoothBCmd, pSmoothTCmd As UID
        Dim pNewToolCmd As ICommandItem
        Dim pCurCmd As ICommandItem

        Try
            ' lid is not assigned in this method, so any error message ends with 0.
            App = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            pdocument = App.Document
            ' Without the named bar, the click ends with no change.
            pCommandBar = CType(pdocument.CommandBars.Find(StringTable.GetString(28834), False, False), ESRI.ArcGIS.Framework.ICommandBar)
            If pCommandBar Is Nothing Then Exit Sub

            pSmoothTBMenu = New UIDClass
            pSmoothTBMenu.Value = StringTable.GetString(28865)
            pSmoothCmdA = New UIDClass
            pSmoothCmdA.Value = StringTable.GetString(28908)
            pSmoothCmdB = New UIDClass
            pSmoothCmdB.Value = StringTable.GetString(28961)
            pSmoothCmdC = New UIDClass
            pSmoothCmdC.Value = StringTable.GetString(29008)
            pSmoothCmdD = New UIDClass
            pSmoothCmdD.Value = StringTable.GetString(29069)
            pSmoothBCmd = New UIDClass
            pSmoothBCmd.Value = StringTable.GetString(29126)
            pSmoothTCmd = New UIDClass
            pSmoothTCmd.Value = StringTable.GetString(29185)

            ' The six smoothing commands, this one included, are each deleted if found. This keeps
            ' the bar from collecting duplicates when tools are switched back and forth.
            pCurToolCmd = pCommandBar.Find(pSmoothCmdA, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSmoothCmdB, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSmoothCmdC, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSmoothCmdD, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSmoothBCmd, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSmoothTCmd, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            ' The bar is redrawn after the deletions and before the index lookup.
            CType(pCommandBar, ICommandItem).Refresh()

            pbar = TryCast(pCommandBar.Find(pSmoothTBMenu, False), ICommandBar)
            ' A missing smoothing menu makes pCmdItem Nothing, so the Index read throws and the
            ' catch shows the error.
            pCmdItem = pCommandBar.Find(pSmoothTBMenu, False)
            temp = pCmdItem.Index
            ' The tool takes the menu's index, and the menu shifts one place right. For example,
            ' index 1 for the menu means the tool lands at 1 and the menu at 2.
            pCurCmd = pCommandBar.Add(pSmoothTCmd, CObj(temp))
            ' A fresh lookup confirms the insert. If it fails, the method exits before touching
            ' CurrentTool.
            pNewToolCmd = pCommandBar.Find(pSmoothTCmd, False)
            If pNewToolCmd Is Nothing Then Exit Sub
            ' Marks the tool as the start of a group, which draws a separator before it.
            pNewToolCmd.Group = True
            ' The tool becomes active immediately after insertion.
            App.CurrentTool = pNewToolCmd

            CType(pCommandBar, ICommandItem).Refresh()
        Catch ex As System.Exception
            ' The error text joins the exception message from Err with a StringTable string and
            ' lid.
            Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(29244) & lid)
            Exit Sub
        End Try

    End Sub

End Class
End Namespace
