' Implements the ArcMap command that places one smoothing tool, the one built on the bSpline7
' image, on a shared command bar and activates it. Captions, tooltip and name come from
' StringTable, and the registration pair files the class GUID under the ArcMap command category.
' OnCreate must succeed first: a weighted sum of four IntTableA entries must equal 28, and then
' the hook is stored in AppContext.MxApplication. OnClick reads that application, removes six
' smoothing commands from the bar, and inserts this one ahead of the smoothing menu.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools
Namespace CytaRen
''' <summary>
''' The three GUIDs below are the class's COM identity, and the registration routines use ClassId
''' through registerType.GUID.
''' </summary>
<ComClass(smoothB.ClassId, smoothB.InterfaceId, smoothB.EventsId), _
ProgId("CytaRen.smoothB")> _
Public NotInheritable Class smoothB
    Inherits BaseCommand

    Public Const ClassId As String = "a2327204-9899-418e-8656-1c5c5505eea4"
    Public Const InterfaceId As String = "db7de897-f49e-40e0-826f-3fdb75783031"
    Public Const EventsId As String = "304e930e-3e41-41ab-b096-dd27defb6beb"

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(28371)
        m_message = StringTable.GetString(29251)
        m_toolTip = StringTable.GetString(29251)
        m_name = StringTable.GetString(32229)
        m_helpID = 1011
        m_checked = False
        m_bitmap = ToolImageResources.bSpline7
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
    ''' The category key is StringTable entry 1 formatted with the GUID. The matching unregister
    ''' call must rebuild it identically.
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
        ' Entries 5 and 8 are doubled, and entries 2 and 9 are added once. Initialize fills the
        ' table before these reads.
        lRes = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim lRes10 As Integer = 28

        ' Any total other than 28 disables the command and returns before the hook is recorded.
        If lRes <> lRes10 Then
            m_enabled = False
            Exit Sub
        End If
        ' With no hook, neither m_enabled nor AppContext changes.
        If Not hook Is Nothing Then
            ' Stores the application in shared state that every command's OnCreate overwrites and
            ' that OnClick reads.
            AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
            ' Disable if it is not ArcMap
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Swaps the smoothing tool on the bar and makes it current.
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
            ' lid is never assigned in this method, so the error message ends with 0.
            App = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            pdocument = App.Document
            ' The bar is located by a StringTable name. If it is absent, the click does nothing.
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

            ' Removes each of the six smoothing commands if present, this one included. Only one
            ' copy of this tool ends up on the bar, however often it is clicked.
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
            ' The bar is redrawn after the removals, before the menu's position is read.
            CType(pCommandBar, ICommandItem).Refresh()

            pbar = TryCast(pCommandBar.Find(pSmoothTBMenu, False), ICommandBar)
            ' If the smoothing menu is missing, pCmdItem is Nothing and reading Index throws into
            ' the catch.
            pCmdItem = pCommandBar.Find(pSmoothTBMenu, False)
            temp = pCmdItem.Index
            ' Inserting at the menu's index pushes the menu one slot right. For example, a menu at
            ' 5 leaves the tool at 5 and the menu at 6.
            pCurCmd = pCommandBar.Add(pSmoothBCmd, CObj(temp))
            ' The item is looked up again after Add. If it is not there, the method stops before
            ' changing the current tool.
            pNewToolCmd = pCommandBar.Find(pSmoothBCmd, False)
            If pNewToolCmd Is Nothing Then Exit Sub
            ' The tool begins a new group, so a separator precedes it.
            pNewToolCmd.Group = True
            ' Activating it as CurrentTool lets the user use it without another click.
            App.CurrentTool = pNewToolCmd

            CType(pCommandBar, ICommandItem).Refresh()
        Catch ex As System.Exception
            ' Err.Description carries the caught exception's message, followed by a StringTable
            ' text and lid.
            Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(29244) & lid)
            Exit Sub
        End Try

    End Sub

End Class
End Namespace
