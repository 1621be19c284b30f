' Implements an ArcMap editing tool that extends a polyline feature: the user drags a line from a
' point on the feature toward a target, and on release the one feature found near the drag start
' is passed to PolylineOperations.ET_ExtendPolyline2 inside a single edit operation. OnCreate
' hooks the editor events, and their start and stop editing handlers decide whether the tool is
' enabled for the current edit layer. OnClick caches the focus map's view, screen display and
' display transformation, which every mouse and key handler uses. OnMouseDown starts a rubber-band
' line, OnMouseMove tracks it and records the cursor position that OnKeyUp later reads, and
' OnMouseUp finishes the line and performs the edit.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports CogoTools
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor

Namespace CytaRen
<ComClass(ETExtendPolyline.ClassId, ETExtendPolyline.InterfaceId, ETExtendPolyline.EventsId), _
 ProgId("CytaRen.ETExtendPolyline")> _
Public NotInheritable Class ETExtendPolyline
    Inherits BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "a95099cf-2bea-4a1c-a6af-9d9ee513d2db"
    Public Const InterfaceId As String = "11fd44db-d463-4c01-ab13-7b205ba5fcfa"
    Public Const EventsId As String = "818d76a5-ea4d-4645-b435-b7bb792243fe"
#End Region

#Region "Class Instance Declarations"
    ''' <summary>
    ''' Set in OnCreate; it supplies the feedback display, the current edit layer and the edit
    ''' operation wrapping each extension.
    ''' </summary>
    Private m_editor As IEditor
    ''' <summary>
    ''' Written only by the editing start and stop handlers, and returned by Enabled, so the tool
    ''' stays unavailable until an edit session begins on a layer that IsValidEditLayer accepts.
    ''' </summary>
    Private m_toolEnabled As Boolean

    Private m_activeView As IActiveView
    ''' <summary>
    ''' Cached by OnClick; every screen-to-map conversion in the mouse and key handlers goes through
    ''' it, so OnClick must run before them.
    ''' </summary>
    Private m_displayTransform As IDisplayTransformation
    ''' <summary>
    ''' Created anew on each mouse down and finished with Stop on mouse up; m_isDrawing guards
    ''' OnMouseMove so it only moves an existing feedback.
    ''' </summary>
    Private m_lineFeedback As INewLineFeedback
    Private m_screenDisplay As IScreenDisplay
    Private m_drawState As String
    Private m_isDrawing As Boolean
    ''' <summary>
    ''' Last cursor position from OnMouseMove, used by OnKeyUp, which receives no coordinates of its
    ''' own.
    ''' </summary>
    Private m_mouseX As Integer
    Private m_mouseY As Integer
    ''' <summary>
    ''' Map point of the mouse-down; on mouse up it is projected to the layer's spatial reference
    ''' and centres the feature search.
    ''' </summary>
    Private m_startPoint As IPoint
    Private m_endPoint As IPoint
    ''' <summary>
    ''' Assigned from m_editor in OnCreate so that the OnStartEditing and OnStopEditing handlers
    ''' below receive events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor       '' to get editor Events

    ''' <summary>
    ''' Assigned to the focus map in OnClick, which connects RefreshAfterDraw to that map's
    ''' AfterDraw event.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map      '' to get focusMapChanged event
#End Region

#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The category ID is a string-table format pattern filled with the class GUID, so
        ' registration and unregistration produce the same key for a given type.
        Dim categoryID1 As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(categoryID1)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim categoryID As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(categoryID)
    End Sub
#End Region

    Public Sub New()
        MyBase.New()

        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(86640)
        m_message = StringTable.GetString(86640)
        m_toolTip = StringTable.GetString(87023)
        m_name = StringTable.GetString(87223)

        m_helpID = 1003                 'help id
        m_helpFile = AppContext.HelpFilePath

        m_bitmap = ToolImageResources.extend1

        ' If the cursor resource cannot be loaded, a message is shown and m_cursor is left unset;
        ' construction still completes.
        Try
            Dim tempMemoryStream As System.IO.MemoryStream = New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(tempMemoryStream)
        Catch ex As Exception
            Dim a = MsgBox(Err.Description & StringTable.GetString(5160))
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()

            Dim chkedtns As Integer
            ' Weighted sum of four IntTableA entries (two of them doubled); any total other than
            ' 28 leaves the tool disabled and skips hooking the editor.
            chkedtns = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            Dim aint As Integer = 28

            If chkedtns <> aint Then
                m_enabled = False
                Return
            End If

            If Not hook Is Nothing Then

                ' Only an ArcMap application hook stores the application and connects editor
                ' events; any other hook type disables the tool.
                If TypeOf hook Is IMxApplication Then
                    AppContext.HookApplication = hook
                    m_editor = EditorAccess.GetEditor()
                    m_pEditorEvents = m_editor

                    ' At creation m_toolEnabled is still False unless an editing event has already
                    ' run, so the tool normally starts disabled.
                    m_enabled = m_toolEnabled
                Else
                    m_enabled = False
                End If

            End If

        Catch ex As Exception
            Dim a = MsgBox(Err.Description, 0, StringTable.GetString(71))
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_toolEnabled
        End Get
    End Property

    Private Sub CheckEditStateOrDisable() Handles m_pEditorEvents.OnStartEditing
        Try
            ' On any error while checking the layer, the tool is disabled and the error is
            ' reported.
            m_toolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            m_toolEnabled = False
            Dim a = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try
    End Sub
    Private Sub CheckEditState() Handles m_pEditorEvents.OnStopEditing
        Try
            ' Re-evaluated on stop editing as well; unlike the start handler, an error here leaves
            ' the previous enabled state in place.
            m_toolEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            Dim a = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    Private Sub RefreshAfterDraw(ByVal adisplay As IDisplay, ByVal aphase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' The state switch after the refresh makes this run once per state change; Refresh
            ' causes another draw, and without the switch each AfterDraw would trigger it again.
            If m_drawState = StringTable.GetString(94) Then
                '''' focusMapChanged occurs just before anything is drawn into the new map
                m_activeView.Refresh()

                m_drawState = StringTable.GetString(101)

            End If
        Catch ex As Exception
            Dim a = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub

    Public Overrides Sub OnClick()

        Dim pApp As IApplication 'Returns the application from its hook or finds the current application
        Dim pDoc As IMxDocument ' IDocument + application level + 

        pApp = AppContext.HookApplication

        pDoc = pApp.Document

        m_activeView = pDoc.FocusMap
        m_displayTransform = m_activeView.ScreenDisplay.DisplayTransformation       'get the transformation object 

        ' Reassigning the WithEvents field moves the AfterDraw subscription to the current focus
        ' map each time the tool is clicked.
        m_pActiveViewEvents = pDoc.FocusMap

        m_screenDisplay = m_activeView.ScreenDisplay

    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True  ' Cancel Menu
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pEnv As Double
        Dim strAction As String
        Dim actions As ComboPromptOptionsForm = New ComboPromptOptionsForm
        Dim dataFSet As IEnvelope
        Try
            Dim pt1 As IPoint
            ' The key actions centre on the last mouse position; dataFSet is that point's envelope
            ' scaled by 1.1 as a ratio.
            pt1 = m_displayTransform.ToMapPoint(m_mouseX, m_mouseY)
            dataFSet = pt1.Envelope
            dataFSet.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case Keys.S
                    pEnv = ArcObjectHelpers.ComputeExtentTolerance(dataFSet)
                Case Keys.A
                    Dim sResult As String
                    strAction = SettingsAccess.Settings.Extend_Action
                    ' Opens a prompt seeded with the saved Extend_Action; a non-empty answer
                    ' replaces the setting and is saved at once, while an empty answer such as a
                    ' cancel leaves it unchanged.
                    sResult = actions.getModalResult(StringTable.GetString(86640), StringTable.GetString(1117), strAction, dataFSet, StringTable.GetString(86671))
                    If Len(sResult) > 0 Then
                        SettingsAccess.Settings.Extend_Action = sResult
                        SettingsAccess.Settings.Save()
                    End If

            End Select
        Catch ex As Exception
            Dim a = MsgBox(Err.Description & StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, _
                                     ByVal X As Integer, ByVal Y As Integer)
        Try
            m_mouseX = X
            m_mouseY = Y
            If m_isDrawing Then
                m_lineFeedback.MoveTo(m_displayTransform.ToMapPoint(X, Y))
            End If
        Catch ex As Exception
            Dim a = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
        End Try
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, _
                                     ByVal X As Integer, ByVal Y As Integer)
        Try
            m_isDrawing = True
            ' A new feedback per press discards any line left over from an earlier drag.
            m_lineFeedback = New NewLineFeedback
            m_lineFeedback.Display = m_editor.Display
            m_lineFeedback.Start(m_displayTransform.ToMapPoint(X, Y))
            ' Converted separately from the point passed to Start, so later projection of
            ' m_startPoint does not touch the feedback's geometry.
            m_startPoint = m_displayTransform.ToMapPoint(X, Y) 'remember the starting point for this line
        Catch ex As Exception
            Dim a = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711))

        Finally
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, _
                                   ByVal X As Integer, ByVal Y As Integer)

        Dim j As Long
        Dim pDoc As IMxDocument = Nothing
        Dim pEditLayers As IEditLayers
        Dim pLayer As IFeatureLayer
        Dim pFC As IFeatureClass

        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim nofchangeofappl As Boolean
        Dim editorOk As Boolean
        Dim tpMap As IMap = Nothing
        Dim rcnt As Long
        Dim fuz As Double
        Dim searchEnv As IEnvelope
        Dim pGeoDataset As IGeoDataset
        Dim searchSpatialRef As ISpatialReference
        Dim result As Boolean
        Dim pInvalidArea As IInvalidArea
        Dim pMouseCursor As IMouseCursor
        Dim opOpen As Boolean = False
        Try
            m_isDrawing = False

            editorOk = ArcObjectHelpers.ET_IsValidCurrEditSession(m_editor)

            ' j records how far the method got; the Catch block appends it to the error message to
            ' show the failing step.
            j = 1

            ' nofchangeofappl is True only when the saved Extend_Action equals the given
            ' string-table entry; it is passed through to the extension routine.
            If SettingsAccess.Settings.Extend_Action = StringTable.GetString(86724) Then nofchangeofappl = True Else nofchangeofappl = False

            j = 2

            Dim pApp As IApplication = AppContext.HookApplication
            pDoc = pApp.Document
            tpMap = pDoc.FocusMap
            pEditLayers = m_editor

            pLayer = pEditLayers.CurrentLayer
            pFC = pLayer.FeatureClass
            fuz = SettingsAccess.Settings.Fuzzy
            ' A zero or negative Fuzzy setting falls back to the feature class XY tolerance; the
            ' value is then adjusted for the end point and the two spatial references.
            If fuz <= 0 Then fuz = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFC)

            pGeoDataset = pLayer
            searchSpatialRef = pGeoDataset.SpatialReference

            searchEnv = m_startPoint.Envelope
            j = 3
            ' False means the search tolerance is added as an absolute distance around the start
            ' point.
            searchEnv.Expand(pDoc.SearchTolerance, pDoc.SearchTolerance, False)
            m_lineFeedback.MoveTo(m_displayTransform.ToMapPoint(X, Y))

            Dim pline As IPolyline
            pline = m_lineFeedback.Stop()

            m_endPoint = m_displayTransform.ToMapPoint(X, Y)

            fuz = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(m_endPoint, fuz, searchSpatialRef, tpMap.SpatialReference)

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_editor.Display
            j = 4

            ' The points and envelope are first tagged with the map's spatial reference, as they
            ' came from screen coordinates, then projected into the layer's reference so the
            ' search and edit run in feature-class coordinates.
            m_startPoint.SpatialReference = tpMap.SpatialReference
            m_endPoint.SpatialReference = tpMap.SpatialReference
            searchEnv.SpatialReference = tpMap.SpatialReference

            j = 41
            m_startPoint.Project(searchSpatialRef)
            m_endPoint.Project(searchSpatialRef)

            j = 43
            searchEnv.Project(searchSpatialRef)

            j = 5
            rcnt = LayerUtilities.ET_GetFeatureCountByGeometry(searchEnv, pFC, searchSpatialRef, StringTable.GetString(266))
            ' Exactly one feature must lie near the start point; for zero or several a message is
            ' shown and nothing is edited, though the Finally block still runs.
            If rcnt = 1 Then

            Else
                Dim a = MsgBox(StringTable.GetString(86753))
                Exit Sub
            End If

            j = 6

            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(searchEnv, pFC, searchSpatialRef, StringTable.GetString(266), StringTable.GetString(287))

            j = 61
            ' opOpen is set immediately after StartOperation so the Catch block aborts the
            ' operation only when one is actually open.
            m_editor.StartOperation()
            opOpen = True

            j = 7
            result = PolylineOperations.ET_ExtendPolyline2(pFeatureCursor, pLayer, searchSpatialRef, m_startPoint, m_endPoint, searchEnv, fuz, pInvalidArea, nofchangeofappl, SettingsAccess.Settings.AddressOver, CType(AppContext.HookApplication, AppRef))

            ' Closing the operation makes the extension a single undoable step named by the
            ' string-table entry.
            m_editor.StopOperation(StringTable.GetString(86909))
            opOpen = False

            TableWindowHelper.ET_RefreshTable(pLayer)

            ' Redraws the area collected by the extension routine through pInvalidArea, then the
            ' table window is already refreshed for the layer.
            pInvalidArea.Invalidate(-2)

            j = 8
            Exit Sub
        Catch ex As Exception
            ' An abort undoes any partial change made by ET_ExtendPolyline2 before the error is
            ' reported.
            If opOpen Then m_editor.AbortOperation()
            Dim a = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(86944) & j)

            Exit Sub
        Finally
            ' The Finally block also runs on the early exits, so pFeatureCursor can still be Nothing when
            ' it is released here.
            Dim pl As Object = pDoc
            ' The document, map and cursor go through ET_ReleaseObject; the remaining references
            ' are only cleared.
            ArcObjectHelpers.ET_ReleaseObject(pl)
            pl = tpMap
            ArcObjectHelpers.ET_ReleaseObject(pl)
            pl = pFeatureCursor
            ArcObjectHelpers.ET_ReleaseObject(pl)
            pMouseCursor = Nothing
            pEditLayers = Nothing
            pLayer = Nothing
            pGeoDataset = Nothing
            searchSpatialRef = Nothing
            pFC = Nothing
        End Try
    End Sub
End Class
End Namespace
