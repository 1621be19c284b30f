' Lets an ArcMap user drag a vertex that several features in the current edit layer share to a new
' place, and writes the move as one edit operation. OnCreate connects the editor events; their
' handlers set the cached Enabled flag and record whether the layer holds polygons or polylines.
' OnClick caches the focus map's view, screen display and search tolerance, so it has to run
' before any mouse handler. Each mouse move snaps the pointer into m_snapPoint. A first press on a
' shared vertex places an anchor, a second press on that anchor builds rubber-band lines and arms
' the drag, and releasing the button hands the snapped point and the dic_Shared picks to
' PolygonEditor.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The three GUID constants below fix the COM class, interface and events identities that
''' registration writes under CLSID; changing any of them gives a different COM type that has to be
''' registered again.
''' </summary>
<ComClass(ETMoveSharedNode.ClassId, ETMoveSharedNode.InterfaceId, ETMoveSharedNode.EventsId), _
 ProgId("CytaRen.ETMoveSharedNode")> _
Public NotInheritable Class ETMoveSharedNode
   Inherits BaseTool

#Region "Class Constants"
    Public Const ClassId As String = "fc51e677-7f69-4548-9347-fbe29b4eeb22"
    Public Const InterfaceId As String = "9d7f27f7-af9f-4810-b5be-c98eea7b7c1f"
    Public Const EventsId As String = "eb6ab4ce-bc48-4e37-ae3a-ecb330840e2d"
#End Region

#Region "Class Fields"
    ''' <summary>
    ''' Obtained once in OnCreate and reused for everything editor-related; the code also casts it
    ''' to IEditLayers for the current layer and to ISnapEnvironment for snapping.
    ''' </summary>
    Private m_Editor As IEditor
    'Editor Events
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Bound to the focus map in OnClick, which connects the AfterDraw handler; until then no map
    ''' events reach this tool.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Written only by the two editor event handlers, which set it to False when their layer check
    ''' fails or, in one of them, when it throws. It is what the Enabled property returns.
    ''' </summary>
    Private m_EnabledCached As Boolean
    Private m_Type As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_X As Integer
    Private m_Y As Integer
    Private m_MouseDown As Boolean
    ''' <summary>
    ''' Group of line feedbacks built on the second press on the anchor. It is moved during the
    ''' drag, erased and dropped on mouse-up, and dropped on Deactivate.
    ''' </summary>
    Private m_pFeedBack As IDisplayFeedback
    ''' <summary>
    ''' Marker on the picked shared vertex; Nothing means no vertex is picked, so the next press
    ''' places a new anchor instead of arming a drag.
    ''' </summary>
    Private m_pAP As IAnchorPoint
    ''' <summary>
    ''' Maps feature OID to a text locator, either "ring, vertex" for polygons or "(A)", "(B)" or
    ''' "(F)" for lines, as filled by the filter functions. It is replaced only after a press whose
    ''' filter succeeds and is handed to PolygonEditor on mouse-up.
    ''' </summary>
    Private dic_Shared As Dictionary(Of Integer, String)

    ''' <summary>
    ''' True only between an arming press on the anchor and the next mouse-up, or a move without the
    ''' left button. Only while it is True does OnMouseUp write anything.
    ''' </summary>
    Private m_SelectMode As Boolean
    ''' <summary>
    ''' True while the pointer is within m_SearchTol of the anchor; with m_SelectMode it chooses the
    ''' vertex-edit cursor over the selection cursor.
    ''' </summary>
    Private m_VertexEditMode As Boolean
    ''' <summary>
    ''' Copied from the document's search tolerance in OnClick and used for every anchor hit test.
    ''' </summary>
    Private m_SearchTol As Double

    ''' <summary>
    ''' True for a polygon edit layer and False for a polyline one. It chooses both the filter used
    ''' on mouse-down and the PolygonEditor update used on mouse-up.
    ''' </summary>
    Private m_polygonMode As Boolean
    Private m_pSnapEnv As ISnapEnvironment
    ''' <summary>
    ''' Pointer position in map coordinates, snapped on every mouse move; the press and release
    ''' handlers use it rather than their pixel arguments. It gets an initial point in OnCreate so
    ''' Refresh and Deactivate have a geometry before the first move.
    ''' </summary>
    Private m_snapPoint As IPoint
    ''' <summary>
    ''' Records whether an editor agent is currently drawn at m_snapPoint. The old agent is erased
    ''' by inverting again at the same point, so this flag must be True exactly when one is on
    ''' screen.
    ''' </summary>
    Private m_lastMouseMoveValid As Boolean
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' Sets the captions, bitmap and help entry the framework shows. If the cursor resource fails
    ''' to load, the exception is swallowed and the base class cursor stays in use.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "ET_GeoTools"
        MyBase.m_caption = "ETmoveSharedNode" 'localizable text 
        MyBase.m_message = "ETmoveSharedNode" 'localizable text
        MyBase.m_toolTip = "ETmoveSharedNode" 'localizable text
        MyBase.m_name = "ET_MoveSharedNode"
        MyBase.m_helpID = 1034
        ' Our first attempt at ESRI help.  Trick to get an ID is copy how-to doc from esri website, changes URL to number, ID-1000
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.moveSharedNode1
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            Me.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

    ' Define what Esri Category item the plug-in object is registered 
    '   to. This is where the plug-in gets inserted into the Arc Catalog 
    '   or Arc Map tree (or any Esri application).  
    '
#Region "COM Registration Function(s)"
    ''' <summary>
    ''' COM calls these while the assembly is registered or unregistered; they add or remove the
    ''' class in the ArcMap commands category.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces in the format string produce literal braces, for example
        ' HKEY_CLASSES_ROOT\CLSID\{fc51e677-7f69-4548-9347-fbe29b4eeb22} for this class.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region


    ''' <summary>
    ''' Called once when ArcMap loads the tool. It sets up the editor link, the snap environment and
    ''' the first snap point that every mouse handler relies on.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()

            ' If the weighted sum of these four table entries is not 28, the method returns before
            ' the editor events are connected. Enabled reads m_EnabledCached, not m_enabled, so
            ' what keeps the tool off is that no handler can ever set that flag.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' A null hook skips all setup, which leaves m_Editor and m_pSnapEnv unset.
            If Not hook Is Nothing Then
                ' Store the hook (application object: ArcMap) for other procedures to use
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    m_Editor = EditorAccess.GetEditor()

                    ' Assigning to the WithEvents field hooks up the current-task and current-layer
                    ' handlers that set m_EnabledCached.
                    m_pEditorEvents = m_Editor


                    ' m_EnabledCached is still False here unless one of those handlers has
                    ' already run.
                    MyBase.m_enabled = m_EnabledCached ' make sure that edit session is active before enabling command

                    ' A fresh point gives InvertAgent in Refresh and Deactivate a geometry before
                    ' any mouse move has run.
                    m_snapPoint = New ESRI.ArcGIS.Geometry.Point

                    ' Casts the editor to its snap environment; OnMouseMove uses it to snap each
                    ' pointer position.
                    m_pSnapEnv = m_Editor
                Else ' Wrong hook
                    MyBase.m_enabled = False
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ' Any failure during setup is reported through Err.Description and leaves whatever was
            ' assigned before it in place.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ET_GeoTools")
        End Try

    End Sub
    ''' <summary>
    ''' ArcMap polls this often, so it only returns the flag that the editor event handlers keep up
    ''' to date.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_EnabledCached
        End Get
    End Property


    ''' <summary>
    ''' Runs when the edit layer changes. It applies the same check and shape-type logic as the
    ''' current-task handler below, so a change to one should be made in both.
    ''' </summary>
    Private Sub Get_CurrentLayerMakeup() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try
            ' The layer test depends on a string taken from the shared string table; the result
            ' becomes the Enabled state.
            m_EnabledCached = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))

            If m_EnabledCached Then

                Dim pEd As IEditLayers
                pEd = m_Editor

                Dim pFeatureClass As IFeatureClass
                ' The cast to IEditLayers exposes the layer now being edited; its feature class
                ' shape type decides the mode.
                pFeatureClass = pEd.CurrentLayer.FeatureClass

                If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    m_polygonMode = False
                ElseIf pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    m_polygonMode = True
                End If

            End If

        Catch ex As Exception
            ' Any failure while checking disables the tool until a later event passes the check.
            m_EnabledCached = False
            MsgBox("Error: " & Err.Number & vbCrLf & Err.Description & vbCrLf _
                    & Err.Source & vbCrLf & "Error in checking conditions.")
        End Try

    End Sub

    ''' <summary>
    ''' Runs on OnCurrentTaskChanged. Enabled returns m_EnabledCached, so the tool becomes available
    ''' only after this handler or the current-layer one finds an active edit session. Shape types
    ''' other than polyline and polygon leave m_polygonMode unchanged.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCurrentFeatureChanged() Handles m_pEditorEvents.OnCurrentTaskChanged
        Try
            m_EnabledCached = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))

            If m_EnabledCached Then

                Dim pEd As IEditLayers
                pEd = m_Editor

                Dim pFeatureClass As IFeatureClass
                pFeatureClass = pEd.CurrentLayer.FeatureClass

                If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    m_polygonMode = False
                ElseIf pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    m_polygonMode = True
                End If

            End If

        Catch ex As Exception
            MsgBox("Error: " & Err.Number & vbCrLf & Err.Description & vbCrLf _
                    & Err.Source & vbCrLf & "Error in checking conditions.",
                    Nothing, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' When m_Type is "Refresh", this refreshes the view once and then changes m_Type, so the
    ''' AfterDraw raised by that refresh does not trigger another one.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_Type = "Refresh" Then
                m_pActiveView.Refresh()
                m_Type = "AfterDraw"
            End If
        Catch ex As Exception
            MsgBox("Error: " & Err.Number & vbCrLf & Err.Description & vbCrLf _
                    & Err.Source & vbCrLf & "Error in AfterDraw.")
        End Try
    End Sub

    ''' <summary>
    ''' Caches the focus map's view, display transformation, screen display and search tolerance.
    ''' OnMouseMove uses m_pScreenDisplay, so the tool must be clicked before it receives mouse
    ''' input.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As IApplication
        pApp = AppContext.MxApplication
        Dim pMxDoc As IMxDocument
        pMxDoc = pApp.Document

        m_pActiveView = pMxDoc.FocusMap
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        ' Assigning the WithEvents field subscribes AfterDraw to the focus map.
        m_pActiveViewEvents = pMxDoc.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

        m_SearchTol = pMxDoc.SearchTolerance

    End Sub

    ''' <summary>
    ''' Returning True tells ArcMap the right-click was handled, so no context menu appears while
    ''' the tool is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        OnContextMenu = True
    End Function

    ''' <summary>
    ''' Clears the anchor, feedback, modes, display and picks so the next activation starts with no
    ''' vertex picked.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean

        'Re-draw the active view
        'If the attrubute window exists it will update too
        m_pActiveView.Refresh()

        m_pFeedBack = Nothing
        m_pAP = Nothing
        m_SelectMode = False
        m_VertexEditMode = False
        m_pScreenDisplay = Nothing
        dic_Shared = Nothing
        ' Erases the agent drawn by the last mouse move; resetting the flag next keeps OnMouseMove
        ' from inverting again at a point that is no longer drawn.
        m_Editor.InvertAgent(m_snapPoint, 0)
        m_lastMouseMoveValid = False

        Deactivate = True

    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Picks the shared vertex under the snapped pointer. The first press places the anchor; a
    ''' press on an existing anchor builds the feedback and arms the drag; a press anywhere else
    ''' drops the anchor.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        'Determine the what in the display was hit.
        Dim nHit As Integer
        Dim pActiveView As IActiveView
        Dim pEd As IEditLayers
        Dim pEditor As IEditor
        Dim pEnv As IEnvelope
        Dim pFeatureClass As IFeatureClass
        Dim pUnsplitCursor As IFeatureCursor
        Dim pFeatureLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pISR As ISpatialReference
        Dim pMap As IMap
        Dim pMouseCursor As IMouseCursor
        Dim pMxdoc As IMxDocument = Nothing
        pMap = Nothing
        pUnsplitCursor = Nothing
        Dim pInvalidArea As IInvalidArea         'local control params designed for Tool, not for feedbackTool
        Dim pRubberBand As IRubberBand

        Try
            pEditor = EditorAccess.GetEditor()
            m_MouseDown = True

            Dim bFiltered As Boolean
            Dim pDicShared As Dictionary(Of Integer, String)
            Dim pApp As IApplication
            pApp = AppContext.MxApplication
            pMxdoc = pApp.Document
            pMap = pMxdoc.FocusMap
            pActiveView = pMap
            pEd = m_Editor
            pFeatureLayer = pEd.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pISR = pGeoDataset.SpatialReference

            Dim hitPt As IPoint
            Dim pPts As IPointCollection
            Dim pSnapPoint As IPoint
            pSnapPoint = m_snapPoint
            ' The search box is built around the snapped point, not the raw pixel. With a
            ' tolerance of 3 around (100, 200) it spans 97 to 103 in X and 197 to 203 in Y,
            ' because Expand with False adds the amounts as absolute distances.
            pEnv = pSnapPoint.Envelope
            pEnv.Expand(pMxdoc.SearchTolerance, pMxdoc.SearchTolerance, False)
            pEnv.SpatialReference = pMap.SpatialReference
            ' The box is tagged with the map's spatial reference and then projected, so the
            ' Contains tests in the filters compare it with feature coordinates in the layer's own
            ' system.
            pEnv.Project(pISR)     'align search geometry with dataset coordinate system

            ' A count comes first so an empty hit can leave early without opening a cursor.
            nHit = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureClass, pISR, StringTable.GetString(266))

            ' Nothing under the pointer cancels any pick in progress; the refresh removes the
            ' anchor from the screen.
            If nHit = 0 Then
                m_pAP = Nothing
                m_VertexEditMode = False
                m_SelectMode = False
                pMxdoc.ActiveView.Refresh()
                Exit Sub
            End If

            pUnsplitCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureClass, pISR, StringTable.GetString(266), StringTable.GetString(287))

            ' The dictionary and multipoint are new on every press, so picks from earlier presses
            ' never carry over. dic_Shared is replaced only after the filter succeeds.
            pDicShared = New Dictionary(Of Integer, String)
            pPts = New Multipoint

            hitPt = Nothing
            ' The polygon filter looks at every ring vertex, while the line filter looks only at
            ' the two ends of each line.
            If m_polygonMode Then
                bFiltered = FilterUnsplitFeaturesPolygon(pUnsplitCursor, pEnv, pDicShared, pPts, hitPt)
            Else
                bFiltered = FilterUnsplitFeaturesLine(pUnsplitCursor, pEnv, pDicShared, pPts, hitPt)
            End If

            ' Features can fall inside the box with no vertex or end inside it; that case resets
            ' the tool just as an empty search does.
            If bFiltered = False Then
                m_pAP = Nothing
                m_VertexEditMode = False
                m_SelectMode = False
                pMxdoc.ActiveView.Refresh()
                Exit Sub
            End If

            ' On an arming press this replaces the picks with a fresh search at the same spot, so
            ' the update on mouse-up uses the features found by that press.
            dic_Shared = pDicShared

            If m_pAP Is Nothing Then

                ' New Anchor Point
                AddAnchorPoint(hitPt)
            Else
                ' The anchor counts as hit within m_SearchTol of the snapped point. A miss only
                ' drops the anchor, and the next press places a new one.
                If m_pAP.HitTest(pSnapPoint, m_SearchTol) = True Then
                    AddFeedback(pPts)
                    m_VertexEditMode = True
                    m_SelectMode = True
                Else
                    m_pAP = Nothing
                End If
            End If

        Catch ex As Exception
            MsgBox("Error: " & Err.Number & vbCrLf & Err.Description & vbCrLf _
                    & Err.Source & vbCrLf & "Error in GDBTool107 'ETrSharedMultiPointFeature.vb'. Function: 'MouseDown'")
        Finally
            ' The Finally block releases the COM objects fetched in this handler whether the pick
            ' succeeded, ended early or failed.
            ArcObjectHelpers.ET_ReleaseObject((pMxdoc))
            ArcObjectHelpers.ET_ReleaseObject((pMap))
            ArcObjectHelpers.ET_ReleaseObject((pUnsplitCursor))

            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberBand = Nothing
            pEd = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pISR = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Tracks and snaps the pointer, redraws the editor agent and, while a drag is armed, moves the
    ''' anchor and feedback with it.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pHitMP As IPoint
        Dim lngDebug As Long
        Try
            ' The cursor is rebuilt from resources on every move, so it always matches the current
            ' mode flags.
            If m_SelectMode = True Or m_VertexEditMode = True Then
                Dim ms As New System.IO.MemoryStream(ToolImageResources.VertexEdit)
                Me.m_cursor = New System.Windows.Forms.Cursor(ms)
            Else
                Dim ms As New System.IO.MemoryStream(ToolImageResources.sel_new1)
                Me.m_cursor = New System.Windows.Forms.Cursor(ms)
            End If

            m_X = X
            m_Y = Y

            lngDebug = 1
            ' The previous agent has to be inverted at its old point before m_snapPoint is
            ' replaced; otherwise a stale agent stays on screen.
            If m_lastMouseMoveValid Then
                m_Editor.InvertAgent(m_snapPoint, 0)
            End If

            m_lastMouseMoveValid = True

            lngDebug = 11
            ' Converts the pixel position into map units; SnapPoint then moves the point onto a
            ' snap target if one lies within the snap tolerance.
            m_snapPoint = m_pScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            lngDebug = 12
            m_pSnapEnv.SnapPoint(m_snapPoint)

            lngDebug = 13
            m_Editor.InvertAgent(m_snapPoint, 0)

            lngDebug = 2
            pHitMP = m_snapPoint

            ' With no anchor, only the agent is drawn. Button value 1 is the left button; moving
            ' without it clears m_SelectMode, so a later release writes nothing.
            If Not m_pAP Is Nothing Then
                ' Check when MouseOver Anchor Point
                If m_pAP.HitTest(pHitMP, m_SearchTol) = True Then
                    m_VertexEditMode = True
                Else
                    m_VertexEditMode = False
                End If
                If Button = 1 Then
                    ' Point/Anchor moved
                    If m_SelectMode Then
                        m_pAP.MoveTo(pHitMP, m_pScreenDisplay)
                        ' Move Point(s) to new location
                        If Not m_pFeedBack Is Nothing Then
                            m_pFeedBack.MoveTo(pHitMP)
                        End If
                    End If
                Else
                    m_SelectMode = False
                End If
            End If
        Catch ex As Exception
            ' lngDebug shows the last stage reached; for example 12 means the failure came at or
            ' after the SnapPoint call but before the agent was drawn.
            MsgBox("Error: " & Err.Number & vbCrLf & Err.Description & vbCrLf _
                    & Err.Source & vbCrLf & "Error in GDBTool107 'ETrSharedMultiPointFeature.vb'. Function: 'MouseMove'" & vbCrLf & lngDebug)

        End Try

    End Sub

    ''' <summary>
    ''' Ends a drag. When the drag is armed it writes the new position for every picked feature
    ''' inside one edit operation, then clears the pick and the feedback.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pActiveView As IActiveView
        Dim pEd As IEditLayers
        Dim pEnv As IEnvelope
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatureLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pISR As ISpatialReference
        Dim pMap As IMap
        Dim pMxdoc As IMxDocument = Nothing
        pMap = Nothing
        pFeatureCursor = Nothing
        Dim pPoint As IPoint
        Dim bOperationOpen As Boolean = False

        Try


            'Get the current view and mouse location
            m_MouseDown = False
            Dim bResponse As Boolean

            Dim pApp As IApplication
            pApp = AppContext.MxApplication
            pMxdoc = pApp.Document
            pMap = pMxdoc.FocusMap
            pActiveView = pMap
            pEd = m_Editor
            pFeatureLayer = pEd.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pISR = pGeoDataset.SpatialReference

            ' A clone is projected so m_snapPoint keeps map coordinates, which the InvertAgent
            ' calls in OnMouseMove, Refresh and Deactivate need.
            pPoint = CType(CType(m_snapPoint, IClone).Clone(), IPoint)
            pPoint.SpatialReference = pMap.SpatialReference
            pPoint.Project(pISR)

            ' Only an armed drag writes. Start and StopOperation make all picked features move as
            ' one undoable step named "Move Shared Point".
            If m_SelectMode = True Then
                m_Editor.StartOperation()
                bOperationOpen = True
                If m_polygonMode Then
                    bResponse = PolygonEditor.ET_UpdateSharedPolygon(pFeatureClass, pPoint, dic_Shared, AppContext.MxApplication)
                Else
                    bResponse = PolygonEditor.ET_UpdateShared(pFeatureClass, pPoint, dic_Shared, AppContext.MxApplication)
                End If
                m_Editor.StopOperation("Move Shared Point")
                bOperationOpen = False
                ' Refreshes the layer's attribute table so it shows the moved geometry.
                TableWindowHelper.ET_RefreshTable(pFeatureLayer)
                m_SelectMode = False
                m_VertexEditMode = False
                m_pAP = Nothing
            End If
            ' Refresh(0) erases the rubber-band lines before the feedback is dropped, so no lines
            ' are left on screen.
            If Not m_pFeedBack Is Nothing Then
                m_pFeedBack.Refresh(0)
                m_pFeedBack = Nothing
            End If

            ' Refresh the screen using the optimized Esri function
            pMxdoc.ActiveView.Refresh()

        Catch ex As Exception
            ' The abort runs only while this handler's own operation is open, so an error before
            ' StartOperation or after StopOperation aborts nothing.
            If bOperationOpen Then m_Editor.AbortOperation()
            MsgBox("Error: " & Err.Number & vbCrLf & Err.Description & vbCrLf _
                    & Err.Source & vbCrLf & "Error in GDBTool107 'ETrSharedMultiPointFeature.vb'. Function: 'MouseUp'")
        Finally
            ArcObjectHelpers.ET_ReleaseObject((pMxdoc))
            ArcObjectHelpers.ET_ReleaseObject((pMap))
            ArcObjectHelpers.ET_ReleaseObject((pFeatureCursor))

            pActiveView = Nothing
            pEnv = Nothing
            pEd = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pISR = Nothing
            pGeoDataset = Nothing
            pPoint = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Called when ArcMap repaints the tool. It redraws the agent, the anchor and the feedback,
    ''' which a normal view redraw would otherwise leave off the screen.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)

        Dim pApp As IApplication
        pApp = AppContext.MxApplication
        Dim pMxdoc As IMxDocument
        pMxdoc = pApp.Document
        Try
            m_Editor.InvertAgent(m_snapPoint, hDC)
            If Not m_pAP Is Nothing Then
                ' The anchor is drawn on the screen display's own device context with no screen
                ' cache, not on the hDC passed in.
                m_pScreenDisplay.StartDrawing(m_pScreenDisplay.hDC, esriScreenCache.esriNoScreenCache)
                m_pAP.Draw(m_pScreenDisplay)
                m_pScreenDisplay.FinishDrawing()
            End If

            If Not m_pFeedBack Is Nothing Then
                m_pFeedBack.Refresh(hDC) ' Refresh the feedback layer
            End If
        Catch ex As Exception

        Finally
            ArcObjectHelpers.ET_ReleaseObject((pMxdoc))

        End Try
    End Sub

    ''' <summary>
    ''' Builds a new anchor marker, a circle of size 8 with RGB 200, 0, 200, at the hit vertex. Any
    ''' failure is shown in a message and leaves m_pAP as it was at that point.
    ''' </summary>
    Private Sub AddAnchorPoint(ByVal inPoint As IPoint)
        ' Creates an anchor point
        Try
            Dim pSimpleMarkerSymbol As ISimpleMarkerSymbol
            pSimpleMarkerSymbol = New SimpleMarkerSymbol
            Dim pRbgColor As IRgbColor
            pRbgColor = New RgbColor

            pRbgColor.Red = 200
            pRbgColor.Green = 0
            pRbgColor.Blue = 200

            'Setup the marker symbol
            pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCircle
            pSimpleMarkerSymbol.Size = 8.0#
            pSimpleMarkerSymbol.Color = pRbgColor

            'Setup the anchorpoint
            m_pAP = New AnchorPoint
            m_pAP.Symbol = pSimpleMarkerSymbol
            m_pAP.MoveTo(inPoint, m_pScreenDisplay)
        Catch ex As Exception
            MsgBox(Err.Description & " when adding an anchor point. Program Stopped", MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one NewLineFeedback per neighbour point, each anchored at that neighbour; moving the
    ''' group then stretches every line from its fixed neighbour to the pointer. A vertex shared by
    ''' three lines that each have interior vertices gives three points and three lines. A count of
    ''' 0 or above 8 gives an empty group.
    ''' </summary>
    Private Sub AddFeedback(ByVal inPointCollection As IPointCollection)

        ' An existing feedback is kept as it is, so the points given on a later press are ignored
        ' until mouse-up or Deactivate drops it.
        If m_pFeedBack Is Nothing Then
            m_pFeedBack = New GroupFeedback

            Dim pNewLineFeedback As INewLineFeedback
            Dim pGroupFeedback As ISet
            pGroupFeedback = m_pFeedBack

            Select Case inPointCollection.PointCount
                Case Is = 0

                Case Is = 1
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 2
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 3

                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(2))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 4

                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(2))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(3))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 5

                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(2))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(3))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(4))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 6

                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(2))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(3))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(4))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(5))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 7

                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(2))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(3))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(4))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(5))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(6))
                    pGroupFeedback.Add(pNewLineFeedback)

                Case Is = 8 ' 8 Points

                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(0))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(1))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(2))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(3))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(4))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(5))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(6))
                    pGroupFeedback.Add(pNewLineFeedback)
                    pNewLineFeedback = New NewLineFeedback
                    pNewLineFeedback.Start(inPointCollection.Point(7))
                    pGroupFeedback.Add(pNewLineFeedback)

            End Select

           ' The display is assigned after all lines are added, so every line draws on the same
           ' screen.
           m_pFeedBack.Display = m_pScreenDisplay


        End If
    End Sub

    ''' <summary>
    ''' Collects the polygons that have a vertex inside the search box, together with each hit
    ''' vertex's ring neighbours. It returns True when at least one feature was recorded and False
    ''' when none was or an error occurred. Neighbours are collected into inPointCollection, and
    ''' refHitPoint gets the hit vertex of the last feature added.
    ''' </summary>
    Private Function FilterUnsplitFeaturesPolygon(ByVal inUnsplitCursor As IFeatureCursor, ByVal inEnvelope As IEnvelope,
                                             ByRef refDic_Shared As Dictionary(Of Integer, String), ByVal inPointCollection As IPointCollection, ByRef refHitPoint As IPoint) As Boolean
        ''MODULE: 'ETrEditTools.clsSharedMultiPointFeature.EditingFeaturesJunctionCursor
        ''PURPOSE:   REMOVE FEATURES WITH BOTH ENDS OUTSIDE SEARCH ENVELOPE. 
        ''           IDENTIFY FEATURES WITH 1 OR 2 ENDS OUTSIDE SEARCH ENVELOPE.

        'CHECK PROCESSING TIME REQUIRED.  POSSIBLE TO USE SELECTIONSET OF FEATURES WITH A SHARED NODE REMOVES A SEARCH IN PROGRAM.
        ' THE SELECTIONSET WOULD BE A LIST OF OIDS USED FOR BUILDING THE INFORMATION DICTIONARY OF FEATURES TO BE MODIFIED.
        'OTHERWISE THE SELECTIONSET FROM THE FILTERING OF THE CURSOR COULD BE USED WITH THE UPDATESELECTIONSET

        Dim iVertex As Integer, ringIndex As Integer
        Dim lngRing As Long, lngVertex As Long
        ' Neighbours are deduplicated on their "X, Y" text, so a point shared by adjacent polygons
        ' is added once and gets only one rubber-band line.
        Dim lstAddedPoints As New List(Of String)

        Try
            Dim pFeature As IFeature
            Dim pGeometryCollection As IGeometryCollection
            Dim segmentPoint As IPoint
            Dim pPolygon As IPolygon
            Dim pRelOperator As IRelationalOperator
            pRelOperator = inEnvelope

            pFeature = inUnsplitCursor.NextFeature
            While Not pFeature Is Nothing
                pPolygon = pFeature.ShapeCopy
                pGeometryCollection = pPolygon
                For ringIndex = 0 To pGeometryCollection.GeometryCount - 1
                    Dim ring As IRing
                    Dim pHitPoint As IPoint
                    Dim pPointCollection As IPointCollection
                    ring = pGeometryCollection.Geometry(ringIndex)
                    ' Rings with zero length are skipped, and no neighbour lookup is done on them.
                    If ring.Length > 0 Then
                        pPointCollection = ring
                        For iVertex = 0 To pPointCollection.PointCount - 1
                            pHitPoint = pPointCollection.Point(iVertex)
                            If pRelOperator.Contains(pHitPoint) Then
                                ' Check endpoints for inside condition
                                lngRing = ringIndex
                                lngVertex = iVertex
                                ' A closed ring repeats its first point as its last, so a hit on
                                ' either end uses Point(1) and Point(count - 2) as neighbours. For
                                ' a closed square of five points, a hit on vertex 0 gives
                                ' neighbours 1 and 3.
                                If iVertex = 0 Or iVertex = (pPointCollection.PointCount - 1) Then
                                    segmentPoint = pPointCollection.Point(1)
                                    If Not lstAddedPoints.Contains(segmentPoint.X & ", " & segmentPoint.Y) Then
                                        inPointCollection.AddPoint(segmentPoint)
                                        lstAddedPoints.Add(segmentPoint.X & ", " & segmentPoint.Y)
                                    End If
                                    segmentPoint = pPointCollection.Point(pPointCollection.PointCount - 2)
                                    If Not lstAddedPoints.Contains(segmentPoint.X & ", " & segmentPoint.Y) Then
                                        inPointCollection.AddPoint(segmentPoint)
                                        lstAddedPoints.Add(segmentPoint.X & ", " & segmentPoint.Y)
                                    End If
                                Else
                                    segmentPoint = pPointCollection.Point(iVertex - 1)
                                    If Not lstAddedPoints.Contains(segmentPoint.X & ", " & segmentPoint.Y) Then
                                        inPointCollection.AddPoint(segmentPoint)
                                        lstAddedPoints.Add(segmentPoint.X & ", " & segmentPoint.Y)
                                    End If
                                    segmentPoint = pPointCollection.Point(iVertex + 1)
                                    If Not lstAddedPoints.Contains(segmentPoint.X & ", " & segmentPoint.Y) Then
                                        inPointCollection.AddPoint(segmentPoint)
                                        lstAddedPoints.Add(segmentPoint.X & ", " & segmentPoint.Y)
                                    End If
                                End If
                                ' Only the first hit per feature is kept, as text such as "0, 3"
                                ' for ring 0 and vertex 3. Later hits in the same feature still
                                ' add their neighbours but do not change refHitPoint.
                                If Not refDic_Shared.ContainsKey(pFeature.OID) Then
                                    refDic_Shared.Add(pFeature.OID, lngRing & ", " & lngVertex)
                                    ' Mark location of vertex (may more than one vertex for sharedNode?)
                                    refHitPoint = pHitPoint
                                End If
                            End If
                        Next
                    End If
                Next ringIndex
                pFeature = inUnsplitCursor.NextFeature
            End While
            If refDic_Shared.Count = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, Nothing)
            FilterUnsplitFeaturesPolygon = False
        End Try
    End Function
    ''' <summary>
    ''' Collects the polylines whose from or to point lies inside the search box and the vertex next
    ''' to each hit end. It returns True when at least one feature was recorded and False when none
    ''' was or an error occurred. Interior vertices are never tested, and refHitPoint is the hit end
    ''' of the last matching feature.
    ''' </summary>
    Private Function FilterUnsplitFeaturesLine(ByVal inUnsplitCursor As IFeatureCursor, ByVal inEnvelope As IEnvelope,
                                             ByRef refDic_Shared As Dictionary(Of Integer, String), ByVal inPointCollection As IPointCollection, ByRef refHitPoint As IPoint) As Boolean
        ''MODULE: 'ETrEditTools.clsSharedMultiPointFeature.EditingFeaturesJunctionCursor
        ''PURPOSE:   REMOVE FEATURES WITH BOTH ENDS OUTSIDE SEARCH ENVELOPE. 
        ''           IDENTIFY FEATURES WITH 1 OR 2 ENDS OUTSIDE SEARCH ENVELOPE.

        'CHECK PROCESSING TIME REQUIRED.  POSSIBLE TO USE SELECTIONSET OF FEATURES WITH A SHARED NODE REMOVES A SEARCH IN PROGRAM.
        ' THE SELECTIONSET WOULD BE A LIST OF OIDS USED FOR BUILDING THE INFORMATION DICTIONARY OF FEATURES TO BE MODIFIED.
        'OTHERWISE THE SELECTIONSET FROM THE FILTERING OF THE CURSOR COULD BE USED WITH THE UPDATESELECTIONSET


        Try

            Dim pRelOperator As IRelationalOperator
            pRelOperator = inEnvelope

            Dim pFromPoint As IPoint, pToPoint As IPoint, pHitPoint As IPoint
            Dim pFeature As IFeature
            pFeature = inUnsplitCursor.NextFeature

            Dim pPolyline As IPolyline, pPointCollection As IPointCollection
            While Not pFeature Is Nothing

                pPolyline = pFeature.ShapeCopy
                pPointCollection = pPolyline
                pFromPoint = pPolyline.FromPoint
                pToPoint = pPolyline.ToPoint
                Select Case pPointCollection.PointCount
                    ' For lines with more than two points, the neighbour of a hit end is the
                    ' adjacent interior vertex: Point(1) for the from end and Point(count - 2) for
                    ' the to end.
                    Case Is > 2 ' Interior vertices next to the shared node
                        ' "(F)" marks a line with both ends in the box and adds both inner
                        ' neighbours. For a line of four points this adds Point(1) and Point(2).
                        If pRelOperator.Contains(pFromPoint) And pRelOperator.Contains(pToPoint) Then
                            refDic_Shared.Add(pFeature.OID, "(F)")
                            pHitPoint = pPointCollection.Point(1)
                            inPointCollection.AddPoint(pHitPoint)
                            pHitPoint = pPointCollection.Point(pPointCollection.PointCount - 2)
                            inPointCollection.AddPoint(pHitPoint)
                            refHitPoint = pFromPoint
                        Else ' Test each end
                            ' When only one end is in the box, the from end is tested first; "(A)"
                            ' marks a from-end hit and "(B)" a to-end hit.
                            If pRelOperator.Contains(pFromPoint) Then
                                refDic_Shared.Add(pFeature.OID, "(A)")
                                pHitPoint = pPointCollection.Point(1)
                                inPointCollection.AddPoint(pHitPoint) ' New Point0
                                refHitPoint = pFromPoint
                                '
                            ElseIf pRelOperator.Contains(pToPoint) Then
                                refDic_Shared.Add(pFeature.OID, "(B)")
                                pHitPoint = pPointCollection.Point(pPointCollection.PointCount - 2)
                                inPointCollection.AddPoint(pHitPoint)
                                refHitPoint = pToPoint
                            End If
                        End If
                    ' Covers lines of two points or fewer, where the neighbour of a hit end is the
                    ' opposite end itself.
                    Case Else ' Single segment: the other end is the opposite point
                        ' When both ends of a single segment are inside the box, the feature is
                        ' recorded as "(F)" and no neighbour is added, so that line gets no rubber
                        ' band.
                        If pRelOperator.Contains(pFromPoint) And pRelOperator.Contains(pToPoint) Then
                            refDic_Shared.Add(pFeature.OID, "(F)")
                            MsgBox("Both ends are in selection envelope.")
                            refHitPoint = pFromPoint
                        ElseIf pRelOperator.Contains(pFromPoint) Then
                            refDic_Shared.Add(pFeature.OID, "(A)")
                            inPointCollection.AddPoint(pToPoint)
                            refHitPoint = pFromPoint
                        ElseIf pRelOperator.Contains(pToPoint) Then
                            refDic_Shared.Add(pFeature.OID, "(B)")
                            inPointCollection.AddPoint(pFromPoint)
                            refHitPoint = pToPoint
                        End If
                End Select

                pFeature = inUnsplitCursor.NextFeature

            End While

            ' False here means no line end fell inside the box, and OnMouseDown then resets the
            ' pick.
            If refDic_Shared.Count = 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            MsgBox(Err.Description & " when filtering unsplit features. Program Stopped", MsgBoxStyle.OkOnly, Nothing)
            FilterUnsplitFeaturesLine = False
        End Try
    End Function

#End Region


End Class
End Namespace
