' Provides the ArcMap command that puts the distance-based split tool on a shared command bar and
' activates it. The constructor takes its caption, tooltip and name from StringTable entries and
' uses the split_distance bitmap. RegisterFunction and UnregisterFunction add or remove the class
' GUID in the ArcMap command category. OnCreate gates the command on a sum of IntTableA entries
' and then publishes the hook through AppContext.MxApplication. OnClick depends on that value: it
' removes the five split commands and inserts this one before the split menu.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The ProgId and the three GUID constants form the COM identity that toolbars and registration
''' refer to.
''' </summary>
<ComClass(splitDistance.ClassId, splitDistance.InterfaceId, splitDistance.EventsId), _
ProgId("CytaRen.splitDistance")> _
Public NotInheritable Class splitDistance
    Inherits BaseCommand

    Public Const ClassId As String = "da3c202b-88ab-41e0-8621-e3c1d4103525"
    Public Const InterfaceId As String = "0b704ddf-1bab-412d-8593-7acff4f0aac9"
    Public Const EventsId As String = "a77e347a-4fd8-4447-8e13-64c3cf94902a"

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(32698)
        m_message = StringTable.GetString(32630)
        m_toolTip = StringTable.GetString(32630)
        m_name = StringTable.GetString(32727)
        m_helpID = 1009
        m_checked = False
        m_bitmap = ToolImageResources.split_distance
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
    ''' The key passed to MxCommands comes from StringTable entry 1 with the GUID inserted. The
    ''' unregister routine rebuilds the identical key.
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
        ' Weights: twice entry 5, entry 2, entry 9 and twice entry 8. StringTables.Initialize must
        ' come first so these reads see filled values.
        lRes = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim lRes10 As Integer = 28

        ' Only a total of 28 lets setup continue. Any other total disables the command and skips
        ' storing the hook.
        If lRes <> lRes10 Then
            m_enabled = False
            Exit Sub
        End If
        ' A missing hook leaves both m_enabled and AppContext untouched.
        If Not hook Is Nothing Then
            ' AppContext.MxApplication is shared state, and each command's OnCreate overwrites it.
            AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
            ' Disable if it is not ArcMap
            If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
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
            ' The step marker for the error message is fixed at 1 for the whole block.
            lid = 1
            App = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            pdocument = App.Document
            ' If the named bar is not found, OnClick returns without changing anything.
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

            ' All five split commands are cleared before this one is re-added. Deleting this
            ' command too keeps a second click from producing a duplicate.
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
            ' The bar is redrawn after the removals, before the menu's index is read.
            CType(pCommandBar, ICommandItem).Refresh()

            pbar = TryCast(pCommandBar.Find(pSplitTBMenu, False), ICommandBar)
            ' If the split menu is not on the bar, Index is read from Nothing and the exception
            ' goes to the catch.
            pCmdItem = pCommandBar.Find(pSplitTBMenu, False)
            temp = pCmdItem.Index
            ' Inserting at the menu's index puts the tool directly in front of the menu. For
            ' example, a menu at index 2 leaves the tool at 2 and the menu at 3.
            pCurCmd = pCommandBar.Add(pSplitDistanceCmd, CObj(temp))
            pNewToolCmd = pCommandBar.Find(pSplitDistanceCmd, False)
            ' A failed lookup after Add ends the click quietly, with no current-tool change.
            If pNewToolCmd Is Nothing Then Exit Sub
            ' The tool starts a group, so a separator appears before it.
            pNewToolCmd.Group = True
            ' The inserted tool becomes the active tool immediately.
            App.CurrentTool = pNewToolCmd

            CType(pCommandBar, ICommandItem).Refresh()
        Catch ex As System.Exception
            ' The message combines the exception text from Err, a StringTable string and the step
            ' marker.
            MsgBox(Err.Description & StringTable.GetString(29244) & lid)
            Exit Sub
        End Try

    End Sub

End Class
End Namespace
