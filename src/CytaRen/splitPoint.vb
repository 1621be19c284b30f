' Provides an ArcMap command that places the ET_Street_Ext_Edit tool in a fixed slot on the ET
' editor toolbar and activates it. OnCreate verifies a weighted sum from a shared integer table.
' It then saves the hook in the shared AppContext.MxApplication, which OnClick later reads, so a
' click depends on an earlier OnCreate. OnClick deletes any of five known tools, including the one
' it is about to add. It then re-adds that tool at the position of the splitVertex item, marks it
' as a group start and makes it the current tool.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem

Namespace CytaRen
<ComClass(splitPoint.ClassId, splitPoint.InterfaceId, splitPoint.EventsId) _
   , ProgId("CytaRen.splitPoint")> _
Public NotInheritable Class splitPoint
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "7cc387cb-0cb2-45b6-8eb5-4b43aada7397"
    Public Const InterfaceId As String = "47152646-03b2-4b11-bfcc-22757957f9f7"
    Public Const EventsId As String = "9741ea72-1f74-4f4b-99d6-7b75e7d3eaaf"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration and records the command under the ArcMap commands category.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces produce literal braces around the GUID in the CLSID key.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Sub New()
        ' This category and help ID match the other split commands, so they appear together.
        MyBase.m_category = "ET Split"
        MyBase.m_caption = "Split Tool"
        MyBase.m_message = ""
        MyBase.m_toolTip = ""
        MyBase.m_name = "Editor_SplitPoint"
        MyBase.m_helpID = 1009
        MyBase.m_checked = False
        MyBase.m_bitmap = CogoTools.ToolImageResources.split_point
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' The table must be initialized before it is read. Unless twice entry 5, plus entry 2,
        ' plus entry 9, plus twice entry 8 equals 28, the command is disabled and the hook is not
        ' saved.
        CogoTools.StringTables.Initialize()
        Dim checkSum As Integer = 2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8)
        Dim expectedSum As Integer = 28
        If checkSum <> expectedSum Then
            GoTo progError
        End If

        ' A missing hook ends the method before anything is stored or enabled.
        If hook Is Nothing Then Return
        ' The split commands share this field, so the most recent OnCreate decides the application
        ' that OnClick uses.
        CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

        'Disable if it is not ArcMap
        If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
            Me.m_enabled = True
        Else
            Me.m_enabled = False
        End If
        Exit Sub
progError:
        Me.m_enabled = False
        Exit Sub
    End Sub

    ''' <summary>
    ''' Requires AppContext.MxApplication to have been set by an OnCreate; the Catch turns any
    ''' failure into a message box.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim currentStep As Long
        Dim pCmdBar As ICommandBar
        Dim pDocument As IDocument
        Dim pUID As New UID
        Dim pCmdItem As ICommandItem

        Dim pCmdBarInSub As ICommandBar
        Dim subItemId As Long
        Dim cmdItemOfSub As ICommandItem
        Dim defEditID As ESRI.ArcGIS.esriSystem.UID
        Dim extEditID As ESRI.ArcGIS.esriSystem.UID
        Dim exEdID As ESRI.ArcGIS.esriSystem.UID
        Dim splineID As ESRI.ArcGIS.esriSystem.UID
        Dim horID As ESRI.ArcGIS.esriSystem.UID
        Dim arrowID As ESRI.ArcGIS.esriSystem.UID
        Dim pApp As IApplication
        Try
            ' The step counter stays at 1 throughout, so every failure reports step 1.
            currentStep = 1
            pApp = CType(CogoTools.AppContext.MxApplication, IApplication)
            pDocument = pApp.Document
            ' Without the ET editor toolbar there is nothing to change, and the method exits
            ' quietly.
            pCmdBar = CType(pDocument.CommandBars.Find("ETEditorToolBar", False, False), ICommandBar)
            'check to see if the ET Editor Tool Bar is present
            If pCmdBar Is Nothing Then
                Exit Sub
            End If

            ' Toolbar items are identified by ProgId strings held in UIDs. The splitVertex item is
            ' the anchor, and the others may be removed.
            horID = New ESRI.ArcGIS.esriSystem.UID
            horID.Value = "ETEditorTools_CreateBuild.splitVertex"
            defEditID = New ESRI.ArcGIS.esriSystem.UID
            defEditID.Value = "ETEditorTools_CreateBuild.ET_Street_Ext_Edit"
            extEditID = New ESRI.ArcGIS.esriSystem.UID
            extEditID.Value = "ETEditorTools_CreateBuild.ET_ExtendLineX"
            exEdID = New ESRI.ArcGIS.esriSystem.UID
            exEdID.Value = "ETEditorTools_CreateBuild.ET_ExtendLineTool"
            splineID = New ESRI.ArcGIS.esriSystem.UID
            splineID.Value = "ETEditorTools_CreateBuild.ET_StraightSegSpline"
            arrowID = New ESRI.ArcGIS.esriSystem.UID
            arrowID.Value = "ETEditorTools_CreateBuild.ET_SplitArrow"

            ' Deleting ET_Street_Ext_Edit here as well means that, if it is already present, it is
            ' removed and then re-added, so it never appears twice. Any tool a sibling command
            ' inserted is cleared the same way.
            pCmdItem = pCmdBar.Find(defEditID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(extEditID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If
            pCmdItem = pCmdBar.Find(exEdID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(splineID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            pCmdItem = pCmdBar.Find(arrowID, False)
            If Not pCmdItem Is Nothing Then
                pCmdItem.Delete()
            End If

            ' Redraws the bar once the removals are done.
            CType(pCmdBar, ICommandItem).Refresh()

            pCmdBarInSub = TryCast(pCmdBar.Find(horID, False), ICommandBar)
            ' A missing anchor leaves this Nothing; the Index read then throws and the message is
            ' shown.
            cmdItemOfSub = pCmdBar.Find(horID)
            subItemId = cmdItemOfSub.Index
            ' Inserts at the anchor's index. For example, with the anchor at 2, ET_Street_Ext_Edit
            ' goes in at 2, ahead of it.
            pCmdBar.Add(defEditID, subItemId)
            ' Looked up again to get the toolbar item, because Add itself does not return it here;
            ' if the lookup fails, the method stops without activating anything.
            cmdItemOfSub = pCmdBar.Find(defEditID)
            If cmdItemOfSub Is Nothing Then
                Exit Sub
            End If
            ' Starting a group sets the inserted tool apart from the items before it.
            cmdItemOfSub.Group = True
            ' Makes the inserted tool the active one straight away.
            pApp.CurrentTool = cmdItemOfSub
            CType(pCmdBar, ICommandItem).Refresh()

        Catch ex As Exception
            Dim x As MsgBoxResult
            ' The caught exception's description comes first, with no space before the fixed text.
            x = MsgBox(Err.Description & "could not set default editting tool at step = " & currentStep)
            Return
        End Try
    End Sub
End Class
End Namespace
