' Defines an ArcMap command that, when clicked, swaps a split tool onto a shared command bar and
' makes it the active tool. The constructor fills the caption, tooltip and name from StringTable
' lookups. The shared registration routines add or remove the class's GUID under the ArcMap
' command category. OnCreate must run before OnClick: it runs a table check that can leave the
' command disabled, then stores the hook in the shared AppContext.MxApplication, which OnClick
' reads. OnClick clears the five known split commands from the bar, then inserts this one in front
' of the split menu.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports CogoTools
Namespace CytaRen
''' <summary>
''' ComClass exposes the class to COM under the three GUIDs declared below, and registerType.GUID in
''' the registration routines yields ClassId. Changing ClassId gives ArcMap a different command
''' identity.
''' </summary>
<ComClass(splitAllVertices.ClassId, splitAllVertices.InterfaceId, splitAllVertices.EventsId), _
ProgId("CytaRen.splitAllVertices")> _
Public NotInheritable Class splitAllVertices
    Inherits BaseCommand

    Public Const ClassId As String = "ee044ded-75ff-4729-b873-92fa2ece9606"
    Public Const InterfaceId As String = "43ff640e-c7ac-4839-b15a-775365352235"
    Public Const EventsId As String = "947b2a36-14c6-466a-8a38-6be0fb7fd1d0"

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(32593)
        m_message = StringTable.GetString(32630)
        m_toolTip = StringTable.GetString(32630)
        m_name = StringTable.GetString(32665)
        m_helpID = 1009
        m_checked = False
        m_bitmap = ToolImageResources.split_all_vertices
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
    ''' Builds the category key by formatting StringTable entry 1 with the type's GUID.
    ''' Unregistration builds the same key, so both routines must keep the same pattern or the entry
    ''' is left behind.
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
        ' Entries 5 and 8 of IntTableA count twice, and entries 2 and 9 once. Initialize runs
        ' first so the table is filled before it is read.
        lRes = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim lRes10 As Integer = 28

        ' Any total other than exactly 28 disables the command and returns before AppContext is
        ' touched.
        If lRes <> lRes10 Then
            m_enabled = False
            Exit Sub
        End If
        ' With no hook, m_enabled keeps its prior value and AppContext is not set.
        If hook Is Nothing Then Exit Sub

        ' The shared AppContext.MxApplication is overwritten by whichever command was created
        ' last. OnClick casts it back to IApplication.
        AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
        'Disable if it is not ArcMap
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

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
        Dim pSplitTBMenu, pSplitCmdA, pSplitCmdB, pSplitAllVerticesCmd, pSplitCmdC, pSplitDistanceCmd As UID
        Dim pNewToolCmd As ICommandItem
        Dim pCurCmd As ICommandItem

        Try
            ' lid is appended to any error text as a step marker. It is set once, so every failure
            ' reports 1.
            lid = 1
            App = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            pdocument = App.Document
            ' The target bar is found by a name held in StringTable. If the document has no such
            ' bar, the click does nothing.
            pCommandBar = CType(pdocument.CommandBars.Find(StringTable.GetString(28834), False, False), ESRI.ArcGIS.Framework.ICommandBar)
            If pCommandBar Is Nothing Then Exit Sub

            pSplitTBMenu = New UIDClass
            pSplitTBMenu.Value = StringTable.GetString(32259)
            pSplitCmdA = New UIDClass
            pSplitCmdA.Value = StringTable.GetString(32306)
            pSplitCmdB = New UIDClass
            pSplitCmdB.Value = StringTable.GetString(32359)
            pSplitAllVerticesCmd = New UIDClass
            pSplitAllVerticesCmd.Value = StringTable.GetString(32414)
            pSplitCmdC = New UIDClass
            pSplitCmdC.Value = StringTable.GetString(32479)
            pSplitDistanceCmd = New UIDClass
            pSplitDistanceCmd.Value = StringTable.GetString(32534)

            ' Each of the five split commands is deleted if present, this one included. As a
            ' result, repeated clicks or switching between split tools never leave the same tool
            ' twice.
            pCurToolCmd = pCommandBar.Find(pSplitCmdA, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSplitCmdB, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSplitAllVerticesCmd, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSplitCmdC, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            pCurToolCmd = pCommandBar.Find(pSplitDistanceCmd, False)
            If Not pCurToolCmd Is Nothing Then pCurToolCmd.Delete()
            CType(pCommandBar, ICommandItem).Refresh()

            pbar = TryCast(pCommandBar.Find(pSplitTBMenu, False), ICommandBar)
            ' The split menu's position is the insertion point. If the menu is absent, pCmdItem is
            ' Nothing, reading Index throws, and the catch reports it.
            pCmdItem = pCommandBar.Find(pSplitTBMenu, False)
            temp = pCmdItem.Index
            ' With the menu at index 3, the tool goes into slot 3 and the menu moves to slot 4, so
            ' the tool sits just ahead of it.
            pCurCmd = pCommandBar.Add(pSplitAllVerticesCmd, CObj(temp))
            ' The item is looked up again rather than using the Add result. If it is missing, the
            ' method stops before changing the current tool.
            pNewToolCmd = pCommandBar.Find(pSplitAllVerticesCmd, False)
            If pNewToolCmd Is Nothing Then Exit Sub
            ' Group = True makes the item begin a group, so a separator is drawn before it.
            pNewToolCmd.Group = True
            ' Setting CurrentTool activates the tool at once, without a second click.
            App.CurrentTool = pNewToolCmd

            CType(pCommandBar, ICommandItem).Refresh()
        Catch ex As System.Exception
            ' Err.Description holds the caught exception's message, which is joined with a
            ' StringTable text and lid.
            Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(29244) & lid)
            Exit Sub
        End Try

    End Sub

End Class
End Namespace
