' An ArcMap editing tool that lets the user sketch a polygon with snapped mouse clicks and, on
' double-click, writes it into the editor's current layer. OnCreate binds the tool to the editor
' and its snapping environment, and the editor's start and stop events keep the enabled flag and
' eT_IsLine in step with the current layer. OnClick caches the focus map's view, screen display
' and display transformation that the mouse and key handlers rely on, so it must run before any
' sketching. Mouse moves snap the cursor into pMovePoint, and mouse downs add that point as a
' vertex to one shared polygon feedback. The double-click hands the finished polygon to
' PolygonEditor inside a single edit operation, while releasing key code 65 opens a prompt to
' change the saved priority or polygon action that the double-click later reads.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports System.IO
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
''' <summary>
''' Exposed to COM so ArcMap can create the tool by its ProgId; the three GUIDs here are the same
''' values held by the constants below.
''' </summary>
<ComClass("6d299a7d-21a6-4f10-8c39-f4ed0cf78429", "a6bbaeaf-0a53-41d7-a268-99acf8f09463", "c8cee717-b6b5-49b6-b13e-0298d4d11a8d"), ProgId("CytaRen.ETDrawPolygon")> _
Public NotInheritable Class ETDrawPolygon
    Inherits BaseTool


#Region "COM GUIDs"
    Public Const ClassId As String = "6d299a7d-21a6-4f10-8c39-f4ed0cf78429"
    Public Const InterfaceId As String = "a6bbaeaf-0a53-41d7-a268-99acf8f09463"
    Public Const EventsId As String = "c8cee717-b6b5-49b6-b13e-0298d4d11a8d"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, adding the class to the ArcMap command
    ''' category.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub


    <ComUnregisterFunction(), ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' The category key is built by formatting string-table entry 1 with the class GUID before it
    ''' is passed to MxCommands.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sCat As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sCat)
    End Sub

    ''' <summary>
    ''' Builds the same formatted key as registration, so unregistration removes exactly the entry
    ''' that was added.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sCat As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sCat)
    End Sub
#End Region

    ''' <summary>
    ''' Editor extension fetched in OnCreate; it is also cast to the snapping environment and to
    ''' IEditLayers elsewhere.
    ''' </summary>
    Private eT_editor As IEditor
    ''' <summary>
    ''' Held WithEvents so the editor's OnStartEditing and OnStopEditing events reach the two
    ''' edit-state handlers below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick to the focus map, which starts delivery of AfterDraw to this class.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Backing value for Enabled, set in OnCreate and in the two editor event handlers.
    ''' </summary>
    Private eT_Is_Editing As Boolean
    ''' <summary>
    ''' Compared in AfterDraw to decide whether to refresh the view.
    ''' </summary>
    Private eT_sCL As String

    ''' <summary>
    ''' The view, transformation and screen display are cached by OnClick; Refresh re-reads the view
    ''' and screen display.
    ''' </summary>
    Private eT_activeView As IActiveView
    Private eT_displayTransformation As IDisplayTransformation
    Private eT_activeScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last mouse pixel position, stored on every move so OnKeyUp can place its prompt near the
    ''' cursor.
    ''' </summary>
    Private eT_MosueX As Integer
    Private eT_MosueY As Integer
    ''' <summary>
    ''' True once an agent has been drawn, so the next move inverts it again to erase it before
    ''' drawing a new one.
    ''' </summary>
    Private started As Boolean
    ''' <summary>
    ''' Nothing between sketches; created by the first mouse down and cleared in ET_CreatePolygon's
    ''' Finally block.
    ''' </summary>
    Private pPolygonFeedback As INewPolygonFeedback
    Private pLastClickPoint As IPoint
    Private pStatusBar As IStatusBar
    Private pEnv As IEnvelope
    ''' <summary>
    ''' Number of vertices in the current sketch: 1 after the first mouse down, plus 1 for each
    ''' later one.
    ''' </summary>
    Private pointCount As Long
    Private snapEnvironment As ISnapEnvironment
    ''' <summary>
    ''' Last snapped map point; mouse downs use this rather than the click's own coordinates.
    ''' </summary>
    Private pMovePoint As IPoint
    Private FirstMove As Boolean
    ''' <summary>
    ''' Set True when the current layer holds polygons and False when it holds polylines; it picks
    ''' both the OnKeyUp prompt and the PolygonEditor routine.
    ''' </summary>
    Private eT_IsLine As Boolean
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71) 'localizable text
        MyBase.m_caption = StringTable.GetString(83356)  'localizable text 
        MyBase.m_message = StringTable.GetString(83381)  'localizable text
        MyBase.m_toolTip = StringTable.GetString(83414)  'localizable text 
        MyBase.m_name = StringTable.GetString(80243)   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        MyBase.m_helpID = 1013
        MyBase.m_helpFile = AppContext.HelpFilePath

        ''Loads bitmap from resource 
        MyBase.m_bitmap = ToolImageResources.draw_polygon1

        ' If the cursor resource cannot be read, the exception is swallowed and m_cursor is left
        ' unset.
        Try
            ''Loads cursor from resource
            Dim s As New IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(s)
        Catch ex As Exception
        End Try


    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The tool is disabled unless this weighted sum of four integer-table entries equals
            ' 28, and the check runs before the hook is even examined.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            ' A null hook, or one that is not an IMxApplication, leaves the tool disabled.
            If Not hook Is Nothing Then
                Dim eT_application As IMxApplication
                eT_application = TryCast(hook, IMxApplication)
                If eT_application Is Nothing Then
                    m_enabled = False    'disable if not IMxApplication
                    Exit Sub
                End If

                'get the hook
                AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                'get the editor
                eT_editor = EditorAccess.GetEditor()
                m_pEditorEvents = CType(eT_editor, Editor)

                ' The edit state is only evaluated here when editing is already running as the
                ' tool is created; otherwise it waits for OnStartEditing. Either of the two layer
                ' checks passing is enough.
                If eT_editor.EditState = esriEditState.esriStateEditing Then
                    eT_Is_Editing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                End If
                ' Seeds pMovePoint with an empty point so Refresh and a mouse down before any move
                ' still have an object.
                pMovePoint = New Point
                snapEnvironment = CType(eT_editor, ISnapEnvironment)
            Else
                m_enabled = False
            End If
        Catch ex As Exception
            ' A failure here only shows a message; m_enabled keeps whatever value it already had.
            Dim result As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Always lets ArcMap switch away; the feedback is not cleared, so an unfinished sketch
    ''' survives to the next activation.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning True reports the right-click as handled by the tool.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean

        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return eT_Is_Editing

        End Get
    End Property

    ''' <summary>
    ''' On start of editing, re-evaluates whether the tool may be used and which geometry branch
    ''' applies; its catch forces the tool disabled.
    ''' </summary>
    Private Sub ET_GetEditState() Handles m_pEditorEvents.OnStartEditing
        Try
            eT_Is_Editing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
            If Not eT_Is_Editing Then Exit Sub
            Dim pEdit As IEditLayers
            pEdit = CType(eT_editor, IEditLayers)
            Dim fc As IFeatureClass
            fc = pEdit.CurrentLayer.FeatureClass
            ' Shape types other than polyline and polygon leave eT_IsLine at its previous value.
            Select Case fc.ShapeType
                Case esriGeometryType.esriGeometryPolyline
                    eT_IsLine = False
                Case esriGeometryType.esriGeometryPolygon
                    eT_IsLine = True
            End Select
        Catch ex As Exception
            eT_Is_Editing = False
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
                 & StringTable.GetString(352) & Err.Description _
                 & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the start-of-editing evaluation when editing stops; unlike that handler, its catch
    ''' leaves eT_Is_Editing at the last value assigned.
    ''' </summary>
    Private Sub ET_GetEditState_Event() Handles m_pEditorEvents.OnStopEditing
        Try
            eT_Is_Editing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
            If Not eT_Is_Editing Then Exit Sub
            Dim pEdit As IEditLayers
            pEdit = CType(eT_editor, IEditLayers)
            Dim fc As IFeatureClass
            fc = pEdit.CurrentLayer.FeatureClass
            Select Case fc.ShapeType
                Case esriGeometryType.esriGeometryPolyline
                    eT_IsLine = False
                Case esriGeometryType.esriGeometryPolygon
                    eT_IsLine = True
            End Select
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
                 & StringTable.GetString(352) & Err.Description _
                 & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub


    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As IDisplay, _
                ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refreshes the view once eT_sCL matches entry 94, then sets it to entry 101, so the
            ' refresh is tied to that value rather than to every draw.
            If eT_sCL = StringTable.GetString(94) Then
                eT_activeView.Refresh()
                eT_sCL = StringTable.GetString(101)
            End If
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number _
                 & StringTable.GetString(352) & Err.Description _
                 & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub

    ''' <summary>
    ''' Must run before mouse and key events, because they use the transformation and screen display
    ''' cached here, and it resets the sketch counters.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pDoc As IMxDocument = CType(pApp.Document, IMxDocument)

        Try
            eT_activeView = pDoc.FocusMap
            eT_displayTransformation = eT_activeView.ScreenDisplay.DisplayTransformation

            m_pActiveViewEvents = pDoc.FocusMap
            eT_activeScreenDisplay = eT_activeView.ScreenDisplay
            pStatusBar = pApp.StatusBar
            pointCount = 0
            started = False
            Dim pEdit As IEditLayers
            pEdit = CType(eT_editor, IEditLayers)
            Dim fc As IFeatureClass
            ' If there is no current layer, the exception is swallowed silently and eT_IsLine
            ' keeps its previous value.
            fc = pEdit.CurrentLayer.FeatureClass
            Select Case fc.ShapeType
                Case esriGeometryType.esriGeometryPolyline
                    eT_IsLine = False
                Case esriGeometryType.esriGeometryPolygon
                    eT_IsLine = True
            End Select
        Catch
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Only key code 65 is acted on; any other key just converts the mouse position and returns.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim promptForm As New ComboPromptOptionsForm
        Try
            Dim sReply As String
            Dim vLegend As String
            Dim env As IEnvelope
            Dim eT_point As IPoint
            ' The last mouse pixel is converted to a map point, and its envelope is scaled by a
            ' ratio of 1.1 about its centre to give the prompt's location.
            eT_point = eT_displayTransformation.ToMapPoint(eT_MosueX, eT_MosueY)
            env = eT_point.Envelope
            env.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case 65
                    ' For a polygon layer the priority is edited: the current value is formatted
                    ' for display, and a non-empty reply is parsed back. An empty reply keeps the
                    ' old value.
                    If eT_IsLine Then
                        vLegend = ArcObjectHelpers.FormatPriority(SettingsAccess.Settings.Priority)
                        sReply = promptForm.getModalResult(StringTable.GetString(1997), StringTable.GetString(2020), _
                                                        vLegend, _
                                                        env, StringTable.GetString(2051))
                        If Len(sReply) > 0 Then
                            SettingsAccess.Settings.Priority = ArcObjectHelpers.ParsePriority(sReply)
                        End If

                    Else
                        ' Otherwise the polygon action text is stored exactly as typed;
                        ' ET_CreatePolygon later matches it against five string-table entries.
                        vLegend = SettingsAccess.Settings.Pl_PolygonAction
                        sReply = promptForm.getModalResult(StringTable.GetString(79309), _
                                                        StringTable.GetString(1117), _
                                                        vLegend, _
                                                        env, StringTable.GetString(79348))
                        If Len(sReply) > 0 Then
                            SettingsAccess.Settings.Pl_PolygonAction = sReply
                        End If
                    End If
                    ' Settings are saved even when the reply was empty and nothing changed.
                    SettingsAccess.Settings.Save()
            End Select
        Catch ex As Exception
            MsgBox(Err.Description + StringTable.GetString(106))
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Try
            Dim pPoint As IPoint
            ' The vertex is the snapped point from the last mouse move, not the click's X and Y,
            ' so a click with no move before it uses the empty point seeded in OnCreate.
            pPoint = pMovePoint
            pPoint = pMovePoint
            pPoint = pMovePoint
            If pPolygonFeedback Is Nothing Then

                ' The first click creates the feedback on the cached screen display and starts it
                ' at this point; later clicks add vertices.
                pPolygonFeedback = New NewPolygonFeedbackClass

                pPolygonFeedback.Display = eT_activeScreenDisplay
                pPolygonFeedback.Start(pPoint)
                pointCount = 1
            Else
                pPolygonFeedback.AddPoint(pPoint)
                pointCount = pointCount + 1
            End If

            Exit Sub
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
            & StringTable.GetString(352) & Err.Description _
            & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Calling InvertAgent draws the snapping agent, and calling it again at the same point erases
    ''' it, so the previous agent is erased before the new one is drawn.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            eT_MosueX = X
            eT_MosueY = Y
            If started Then
                ' Remove the Last Line
                eT_editor.InvertAgent(pMovePoint, 0)
            End If
            started = True
            pMovePoint = eT_displayTransformation.ToMapPoint(X, Y)

            ' SnapPoint may move pMovePoint in place to a snap target; its return value is
            ' ignored.
            Call snapEnvironment.SnapPoint(pMovePoint)

            eT_editor.InvertAgent(pMovePoint, 0)

            ' The rubber-band edge of the sketch follows the snapped point, not the raw cursor.
            If Not pPolygonFeedback Is Nothing Then
                pPolygonFeedback.MoveTo(pMovePoint)
            End If
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
           & StringTable.GetString(352) & Err.Description _
           & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub


    ''' <summary>
    ''' Redraws the agent and the sketch onto the supplied device context after a repaint, then
    ''' re-caches the view and screen display; the display transformation is not re-read here.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        Try
            eT_editor.InvertAgent(pMovePoint, hDC)
            If Not pPolygonFeedback Is Nothing Then
                pPolygonFeedback.Refresh(hDC)
            End If
            eT_activeView = pDoc.FocusMap
            eT_activeScreenDisplay = eT_activeView.ScreenDisplay
        Catch
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
        End Try
    End Sub

    Public Overrides Sub OnDblClick()
        ET_CreatePolygon()
    End Sub

    ''' <summary>
    ''' Turns the sketch into a feature edit: it reads settings, fetches the current layer, cleans
    ''' the geometry, performs one undoable operation, then redraws.
    ''' </summary>
    Private Sub ET_CreatePolygon()
        Dim pApp As IApplication
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pEdit As IEditLayers
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpRef As ISpatialReference
        ' Default legend used when the polygon action matches none of the cases below.
        Dim ls_legend As String = StringTable.GetString(2122)
        Dim lb_InOperation As Boolean = False
        Try

            Dim lb_IsCutter As Boolean
            Dim li_Priority As Short
            Dim lo_Editor As IEditor
            Dim isCut As Boolean
            Dim ls_action As String
            lo_Editor = EditorAccess.GetEditor()
            lb_IsCutter = ArcObjectHelpers.ET_IsValidCurrEditSession(lo_Editor)
            If eT_IsLine Then
                li_Priority = SettingsAccess.Settings.Priority
            Else
                ls_action = SettingsAccess.Settings.Pl_PolygonAction
                ' Each action picks a cut flag and a legend. For example, an action equal to entry
                ' 3040 gives isCut True with the legend from entry 3029. An unmatched action
                ' leaves isCut False and the legend at entry 2122.
                Select Case ls_action
                    Case StringTable.GetString(2122)
                        isCut = True
                        ls_legend = StringTable.GetString(2122)
                    Case StringTable.GetString(3029)
                        isCut = False
                        ls_legend = StringTable.GetString(3029)
                    Case StringTable.GetString(3040)
                        isCut = True
                        ls_legend = StringTable.GetString(3029)
                    Case StringTable.GetString(8948)
                        isCut = False
                        ls_legend = StringTable.GetString(8948)
                    Case StringTable.GetString(8959)
                        isCut = True
                        ls_legend = StringTable.GetString(8948)
                End Select

            End If
            pApp = AppContext.MxApplication
            pDoc = CType(pApp.Document, IMxDocument)
            pMap = pDoc.FocusMap
            pEdit = CType(lo_Editor, IEditLayers)
            pFeatureLayer = pEdit.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = CType(pFeatureLayer, IGeoDataset)
            pSpRef = pGeoDataset.SpatialReference

            Dim retcode As Boolean
            ' A double-click before any mouse down returns here, before an operation is started.
            If pPolygonFeedback Is Nothing Then
                Exit Sub
            End If
            Dim pPolygon As IPolygon
            ' Stop ends the sketch; if it returns Nothing the routine exits, and Finally still
            ' clears the feedback.
            pPolygon = pPolygonFeedback.Stop()
            If pPolygon Is Nothing Then Exit Sub
            Dim pInvalidArea As IInvalidArea
            ' The invalid area takes the sketch before projection, so the region redrawn later is
            ' in map coordinates.
            pInvalidArea = New InvalidArea
            pInvalidArea.Add(pPolygon)
            ' Sketch coordinates come from the map's display transformation, so they are tagged
            ' with the map's spatial reference before being projected into the layer's own.
            pPolygon.SpatialReference = pMap.SpatialReference
            ' Project the Geometry if the Spatial Reference is different
            pPolygon.Project(pSpRef)
            Dim pTopologicalOperator2 As ITopologicalOperator2
            pTopologicalOperator2 = CType(pPolygon, ITopologicalOperator2)
            ' Clearing IsKnownSimple makes Simplify actually run, correcting ring orientation and
            ' self-intersections in a hand-drawn ring.
            pTopologicalOperator2.IsKnownSimple = False
            pTopologicalOperator2.Simplify()
            Dim li_SelectCount = 0
            ' Counted before the edit operation starts, so the new feature is not included; only
            ' the polyline-layer routine receives this count.
            li_SelectCount = LayerUtilities.ET_GetFeatureCountByGeometry(pPolygon, pFeatureClass, _
                                         pSpRef, _
                                         StringTable.GetString(266))
            ' lb_InOperation is raised right after StartOperation so the catch aborts only an
            ' operation that really began.
            lo_Editor.StartOperation()
            lb_InOperation = True
            Dim isAddressOver As Boolean
            isAddressOver = SettingsAccess.Settings.AddressOver
            If eT_IsLine Then
                retcode = PolygonEditor.ET_AddPolygon(pFeatureLayer, pPolygon, _
                    li_Priority, pInvalidArea)  'add polygon
            Else
                retcode = PolygonEditor.ET_PolygonAsPolyline(pFeatureLayer, pPolygon, pInvalidArea, _
                                                li_SelectCount, _
                                                 isCut, ls_legend, isAddressOver)
            End If
            ' Closing the operation with a label makes the whole add a single undo step in the
            ' editor.
            lo_Editor.StopOperation(StringTable.GetString(2129))
            lb_InOperation = False

            ' 'Refresh the table if it is opened.
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)
            ' The redraw runs only after the operation succeeds, over the area of the original
            ' sketch.
            pInvalidArea.Display = lo_Editor.Display
            ' All screen caches are invalidated, so the area is redrawn fully and the new features appear.
            pInvalidArea.Invalidate(CType(esriScreenCache.esriAllScreenCaches, Short))

        Catch ex As Exception
            ' Rolls back a half-finished edit so a failure leaves no partial features behind.
            If lb_InOperation Then
                EditorAccess.GetEditor().AbortOperation()
                lb_InOperation = False
            End If
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number _
                                                       & StringTable.GetString(352) & Err.Description _
                                                       & StringTable.GetString(357) & Err.Source & StringTable.GetString(2158))
        Finally
            ' Runs on every path; clearing pPolygonFeedback makes the next mouse down start a
            ' fresh sketch even after an error.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            pEdit = Nothing
            pFeatureLayer = Nothing
            pGeoDataset = Nothing
            pSpRef = Nothing
            pFeatureClass = Nothing
            pPolygonFeedback = Nothing
        End Try
    End Sub
End Class
End Namespace
