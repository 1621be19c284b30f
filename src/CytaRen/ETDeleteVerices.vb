' Implements an ArcMap tool that deletes the vertices of current-layer features lying inside a
' rectangle the user drags on the map. OnCreate binds to the application and editor and hooks the
' editor's start and stop events, which recompute toolEnabled; the Enabled property reports that
' flag. OnClick caches the focus map's view and display objects and subscribes to its AfterDraw
' event. Each mouse press tracks a rubber-band envelope and projects it into the layer's spatial
' reference. If any features are found in it, the deletion runs inside one editor operation, which
' is aborted if an error occurs.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Imports CogoTools

Namespace CytaRen
''' <summary>
''' Deletes the vertices that lie inside a rectangle drawn by the user
''' </summary>
<ComClass(ETDeleteVerices.ClassId, ETDeleteVerices.InterfaceId, ETDeleteVerices.EventsId), _
 ProgId("CytaRen.ETDeleteVerices")> _
Public NotInheritable Class ETDeleteVerices
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These fixed identifiers feed the ComClass attribute, so changing any of them makes ArcMap
    ''' treat the tool as a different COM class and drop its existing registration.
    ''' </summary>
    Public Const ClassId As String = "397c088a-5bf3-411c-91f1-dc177340d716"
    Public Const InterfaceId As String = "d705a911-450c-4071-9fcf-c069a15ac325"
    Public Const EventsId As String = "2766f9a9-0420-46c1-86fc-a9314b802426"
#End Region

#Region "Class Factory Component Category Registration Function"
    ''' <summary>
    ''' Invoked by COM registration of the assembly, not by ArcMap at run time.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The class GUID is formatted into a key template, so the category entry is tied to
        ' ClassId above.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    ''' <summary>
    ''' Mirrors ArcGISCategoryRegistration with the same key, so unregistration removes exactly the
    ''' entry that was added.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub
#End Region

#Region "Private fields"
    Private m_Editor As IEditor

    ''' <summary>
    ''' Declared as the Editor class with WithEvents so the OnStartEditing and OnStopEditing
    ''' handlers below attach as soon as OnCreate assigns it.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick; until then AfterDraw is not handled.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Backs the Enabled property; it stays False until an editor start or stop event recomputes
    ''' it.
    ''' </summary>
    Private toolEnabled As Boolean
    Private strType As String

    Private m_pActiveView As IActiveView
    Private m_pDisplayTransform As IDisplayTransformation
    Private m_pScreenDisp As IScreenDisplay
    Private intxMove As Integer
    Private intyMove As Integer
    ''' <summary>
    ''' True only while the rubber-band envelope is being tracked in OnMouseDown.
    ''' </summary>
    Private m_DeletingByArea As Boolean

#End Region

#Region "Public Methods"

#Region "Class Construction"
    Public Sub New()
        m_category = StringTable.GetString(71) ' localizable text
        m_caption = StringTable.GetString(77828)   ' localizable text
        m_message = StringTable.GetString(77877)   ' localizable text 
        m_toolTip = StringTable.GetString(77877)   ' localizable text 
        m_name = StringTable.GetString(78041)     ' unique id, non-localizable (e.g. "MyCategory_ArcMapTool")
        m_helpFile = AppContext.HelpFilePath   ' localizable text 
        m_helpID = 1037

        m_bitmap = ToolImageResources.delete_vertices1
        ' If the cursor resource cannot be read, the exception is swallowed and m_cursor stays
        ' unset, so construction never fails on it.
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(ms)

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Overridden Class Methods"
    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' When this sum of table entries is not 28, the command is disabled and the hook is
            ' never bound, so the editor events below stay unwired.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_Editor = EditorAccess.GetEditor()
                    m_pEditorEvents = m_Editor
                    ' At creation toolEnabled normally still holds its default False, so enabling
                    ' depends on the later editing events.
                    m_enabled = toolEnabled

                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub


    ''' <summary>
    ''' Whether the tool is enabled
    ''' <remarks>looks like enabled is not working so using a var to check</remarks>
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return toolEnabled
        End Get
    End Property
#End Region

#End Region
    ''' <summary>
    ''' Runs when an edit session starts; the layer check decides whether the tool becomes
    ''' available, and any error forces it off.
    ''' </summary>
    Private Sub PopulateHasStorageToolEnabled() Handles m_pEditorEvents.OnStartEditing
        Try
            ' Enable this command if the current layer is a feature class
            toolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            toolEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OkOnly)

        End Try
    End Sub
    ''' <summary>
    ''' Runs when an edit session stops and re-evaluates the same layer check as the start handler.
    ''' </summary>
    Private Sub PopulateNeedsEditingToolEnabled() Handles m_pEditorEvents.OnStopEditing
        Try
            ' Enable this command if the current layer is a feature class
            toolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly)

        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As IDisplay, ByVal Phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            ' Acts only when strType matches one particular string; switching it to another value
            ' means the redraw caused by Refresh does not trigger yet another Refresh.
            Select Case strType
                Case StringTable.GetString(94)
                    m_pActiveView.Refresh()
                    strType = StringTable.GetString(101)

            End Select
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    ''' 
    Public Overrides Sub OnClick()
        Dim pApp As IApplication = AppContext.MxApplication
        Dim pDoc As IMxDocument

        ' Get the active view from the ArcMap application
        pDoc = pApp.Document
        ' The focus map is stored both as the view and, below, as the event source, so AfterDraw
        ' follows whichever map was focused when the tool was clicked.
        m_pActiveView = pDoc.FocusMap
        m_pDisplayTransform = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pDoc.FocusMap

        m_pScreenDisp = m_pActiveView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pActiveView As IActiveView
        Dim pEnv_ As IEnvelope
        Dim pRB_ As IRubberBand
        Dim pEditor As IEditor
        Dim pEditLayers As IEditLayers
        Dim pFeatCls As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pFeatCur As IFeatureCursor = Nothing
        Dim pInvArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Dim pFeatLyr As IFeatureLayer
        Dim m_SR As ISpatialReference
        Dim pMouseCurs_ As IMouseCursor
        Dim pIndex As Integer
        Dim result As Boolean
        Dim opStarted As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()
            ' Marks the tracking phase; it is cleared as soon as TrackNew returns.
            m_DeletingByArea = True
            ' Get the first selected feature from Editors
            Dim bo As Boolean
            bo = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            ' Get the active view from the ArcMap application

            Dim pApp As IApplication = AppContext.MxApplication

            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            pActiveView = pMap
            pEditLayers = pEditor

            pRB_ = New RubberEnvelope
            ' TrackNew blocks until the user finishes dragging and returns Nothing when no
            ' rectangle was drawn.
            pEnv_ = pRB_.TrackNew(pMxDoc.ActiveView.ScreenDisplay, Nothing)

            m_DeletingByArea = False
            ' If user didn't draw an envelope, just get out of here.
            If pEnv_ Is Nothing Then Exit Sub

            pFeatLyr = pEditLayers.CurrentLayer

            pFeatCls = pFeatLyr.FeatureClass
            pGeoDataset = pFeatCls ' Cast it up so get access to the spatialref
            m_SR = pGeoDataset.SpatialReference

            ' added 12/29/2005
            'save the envelope spatial reference
            pEnv_.SpatialReference = pMap.SpatialReference
            pEnv_.Project(m_SR)

            ' Counting first lets an empty selection exit before any edit operation is opened, and
            ' the count is passed on to the deletion routine.
            pIndex = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv_, pFeatCls, m_SR, StringTable.GetString(266))

            If pIndex = 0 Then Exit Sub

            Dim pArea_ As ESRI.ArcGIS.Geometry.IArea
            pArea_ = pEnv_

            pInvArea = New ESRI.ArcGIS.Carto.InvalidArea
            pInvArea.Display = pEditor.Display
            ' opStarted is set right after StartOperation so the Catch block aborts only an
            ' operation that is really open.
            pEditor.StartOperation()
            opStarted = True

            'get by area much faster 1/13/2006
            pFeatCur = LayerUtilities.ET_SearchByGeometry(pEnv_, pFeatCls, m_SR, StringTable.GetString(266), StringTable.GetString(474))

            pMouseCurs_ = New MouseCursor
            pMouseCurs_.SetCursor(2)

            ' Uses the envelope both to pick features through the cursor and to decide which of
            ' their vertices go, and records the changed extents in pInvArea.
            result = PolygonEditor.ET_DeleteMultiVertices(pFeatLyr, pFeatCur, pEnv_, pIndex, pInvArea, AppContext.MxApplication)

            ' Redraw of the touched area happens before StopOperation closes the edit, and the
            ' operation is stored under a label taken from the string table.
            pInvArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            pEditor.StopOperation(StringTable.GetString(77797))    ' saving edits
            opStarted = False

            ' Refreshes any open attribute table for the layer so it shows the edited features.
            Call TableWindowHelper.ET_RefreshTable(pFeatLyr)

        Catch ex As Exception
            ' Rolls back partial vertex deletions so the failed edit leaves no half-finished
            ' operation on the undo stack.
            If opStarted Then pEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214), MsgBoxStyle.OkOnly)
        Finally
            ' The Finally block also runs after the early Exit Sub paths; releasing the feature
            ' cursor here frees its hold on the feature class.
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMap))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pFeatCur))
            pEditor = Nothing
            pActiveView = Nothing
            pEnv_ = Nothing
            pRB_ = Nothing
            pEditLayers = Nothing
            pFeatLyr = Nothing
            pFeatCls = Nothing
            m_SR = Nothing
            pInvArea = Nothing
            pMouseCurs_ = Nothing
            pGeoDataset = Nothing
        End Try


    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            ' Records the last pointer position in screen coordinates on every move.
            intxMove = X
            intyMove = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
