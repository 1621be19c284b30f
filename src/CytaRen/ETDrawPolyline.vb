' Defines an ArcMap editor tool that sketches a line with mouse clicks and finishes it on
' double-click, storing the result in the current edit layer. Mouse moves snap the cursor point
' and stretch a rubber-band feedback, while each mouse-down adds the snapped point as a vertex.
' Editor start and stop events decide whether the tool is enabled and whether the edit layer holds
' polylines or polygons. On double-click, a polyline layer receives the sketch directly; a polygon
' layer receives either a buffer of it or a polygon built from it, inside one editor operation.
' Saved settings, which the user changes through a key press, choose among these outcomes.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Namespace CytaRen
''' <summary>
''' The three GUIDs must match the ClassId, InterfaceId and EventsId constants below, because they
''' give the COM identity under which ArcMap finds the tool.
''' </summary>
<ComClass("8001bf93-f222-4822-95c2-4bac5048eb12", "91501863-ee72-4c5c-a43c-b5f29b38bc8b", "95ed4129-6f59-4e7f-8553-63e67026fc53")> _
<ProgId("CytaRen.ETDrawPolyline")> _
Public NotInheritable Class ETDrawPolyline
    Inherits BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "8001bf93-f222-4822-95c2-4bac5048eb12"
    Public Const InterfaceId As String = "91501863-ee72-4c5c-a43c-b5f29b38bc8b"
    Public Const EventsId As String = "95ed4129-6f59-4e7f-8553-63e67026fc53"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key is built by inserting the class GUID into string table entry 1, so
        ' registration and unregistration always produce the same key for a given type.
        Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        CATIDs.MxCommands.Register(sKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        CATIDs.MxCommands.Unregister(sKey)
    End Sub
#End Region
    ''' <summary>
    ''' The editor is fetched once in OnCreate. It also serves as the snap environment and as the
    ''' edit-layer source for the other members.
    ''' </summary>
    Dim m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As Editor 'To monitor the the current edit task and stop/start the edit Session
    Private WithEvents m_pActiveViewEvents As Map 'To monitor drawing events

    ''' <summary>
    ''' The Enabled property returns this flag rather than the base class field, so the flag alone
    ''' decides whether ArcMap enables the tool.
    ''' </summary>
    Dim m_bEnabled As Boolean 'To know whether the command is enabled (there is a current FC and the Editor is Ready)
    Dim m_sEditState As String 'Current edit task
    Dim m_pActiveView As IActiveView 'Current active veiw
    Dim m_pDisplayTransformation As IDisplayTransformation 'Current Display Transformation
    Dim m_pScreenDisplay As IScreenDisplay 'Current screen Display

    Dim m_lX As Int32 'Last Mouse Position
    Dim m_lY As Int32
    Dim m_bFirstSketchPoint As Boolean

    ''' <summary>
    ''' Nothing means no sketch is in progress. The first mouse-down creates the feedback, and
    ''' ETDrawLines always clears it when it ends.
    ''' </summary>
    Dim m_pPTemplateFeedback As INewLineFeedback
    Dim m_lastClickedPoint As IPoint
    Dim m_pStatusBar As IStatusBar
    ''' <summary>
    ''' Holds the envelope of the sketch's first point, then of its end point; ETDrawLines passes it
    ''' to the buffer distance prompt.
    ''' </summary>
    Dim m_exentAnterior As IEnvelope
    ''' <summary>
    ''' Counts the vertices added to the current sketch; ETDrawLines refuses any sketch with fewer
    ''' than 2.
    ''' </summary>
    Dim m_noPasosFeedback As Int64

    Dim m_SnapEnv As ISnapEnvironment
    ''' <summary>
    ''' The snapped map point under the cursor, replaced on every mouse move and used as the vertex
    ''' on mouse-down.
    ''' </summary>
    Dim m_sketchPoint As IPoint
    ''' <summary>
    ''' True once an agent has been drawn at m_sketchPoint, so the next mouse move knows to invert
    ''' it away first.
    ''' </summary>
    Dim m_bSketchPointDirtyFlag As Boolean
    ''' <summary>
    ''' True when the current edit layer has polygon geometry, false for polylines; any other shape
    ''' type leaves it unchanged.
    ''' </summary>
    Dim m_esPoligono As Boolean
    Public Sub New()

        MyBase.m_category = CogoTools.StringTable.GetString(71)  'localizable text
        MyBase.m_caption = CogoTools.StringTable.GetString(83541) 'localizable text
        MyBase.m_message = CogoTools.StringTable.GetString(83751) 'localizable text 
        MyBase.m_toolTip = CogoTools.StringTable.GetString(83786) 'localizable text
        MyBase.m_name = CogoTools.StringTable.GetString(83916) 'unique id, non-localizable (e.g. "MyCategory_MyTool")
        MyBase.m_helpID = 1012 'Help Ctx_ID mapped to the ArcGIS Help Documentation
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
        MyBase.m_bitmap = CogoTools.ToolImageResources.drawPl2
        ' If the cursor image cannot be loaded, the error is ignored and the base class keeps its
        ' default cursor.
        Try
            Dim ms As New System.IO.MemoryStream(CogoTools.ToolImageResources.CROSS02)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

#Region "ESRI - Overriden Methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            CogoTools.StringTables.Initialize()
            ' If this weighted sum of table entries is not 28, setup stops here. The editor, snap
            ' environment and sketch point then stay Nothing, and Enabled stays False.
            If 2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            Dim M_hook As Object = hook
            If M_hook Is Nothing Then
                Exit Sub
            End If
            Dim MX As IMxApplication = TryCast(hook, IMxApplication)
            If MX Is Nothing Then
                m_enabled = False
                Exit Sub
            End If
            ' The application is stored globally because OnClick, Refresh and ETDrawLines read the
            ' document through it rather than through the hook.
            CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
            m_pEditor = CogoTools.EditorAccess.GetEditor()
            ' Assigning the WithEvents field subscribes chkEnebled and chkEnebled2 to the editor's
            ' start and stop events.
            m_pEditorEvents = CType(m_pEditor, Editor)
            ' Enabled is computed here only when an edit session is already running; otherwise it
            ' stays False until OnStartEditing fires.
            Select Case m_pEditor.EditState
                Case ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
                    ' Or, unlike OrElse, evaluates both layer checks even when the first one is
                    ' already true.
                    m_bEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
            End Select
            m_sketchPoint = New PointClass
            m_SnapEnv = CType(m_pEditor, ISnapEnvironment)
        Catch
            MsgBox(Err.Description, , CogoTools.StringTable.GetString(71)) 'localizable text
        End Try
    End Sub
    Public Overrides Function Deactivate() As Boolean
        Return True
    End Function
    Public Overrides Function OnContextMenu(ByVal X As Int32, ByVal Y As Int32) As Boolean
        Return True
    End Function
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
    End Property
    ''' <summary>
    ''' Runs when editing starts: it re-evaluates enablement and records whether the current edit
    ''' layer holds polylines or polygons.
    ''' </summary>
    Private Sub chkEnebled() Handles m_pEditorEvents.OnStartEditing
        Try
            m_bEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
            If m_bEnabled Then

                Dim pFeatLayer2 As IEditLayers = CType(m_pEditor, IEditLayers)
                Dim pFClass As IFeatureClass = pFeatLayer2.CurrentLayer.FeatureClass
                If pFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    m_esPoligono = False
                ElseIf pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    m_esPoligono = True
                End If
            End If
        Catch
            ' Any failure, including a current layer with no feature class, disables the tool.
            m_bEnabled = False
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492)) 'localizable text
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors chkEnebled on stop-editing. On failure it only reports, so m_bEnabled keeps whatever
    ''' the layer check already assigned.
    ''' </summary>
    Private Sub chkEnebled2() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
            If m_bEnabled Then

                Dim pFeatLayer2 As IEditLayers = CType(m_pEditor, IEditLayers)
                Dim pFClass As IFeatureClass = pFeatLayer2.CurrentLayer.FeatureClass
                Select Case pFClass.ShapeType
                    Case esriGeometryType.esriGeometryPolyline
                        m_esPoligono = False
                    Case esriGeometryType.esriGeometryPolygon
                        m_esPoligono = True
                End Select
            End If
        Catch
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575)) 'localizable text
        End Try
    End Sub
    ''' <summary>
    ''' Only when m_sEditState equals table string 94 does this refresh the view once and switch the
    ''' state to string 101, which stops the refresh from repeating on the next draw.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, _
      ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            Select Case True
                Case m_sEditState = CogoTools.StringTable.GetString(94)  'localizable text
                    m_pActiveView.Refresh()
                    m_sEditState = CogoTools.StringTable.GetString(101)  'localizable text

            End Select

        Catch
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4644)) 'localizable text
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the user selects the tool. It caches the view, display transformation, screen
    ''' display and status bar used by the mouse handlers, and it subscribes to map draw events.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim m_App As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
        Dim pMxDocument As IMxDocument = CType(m_App.Document, IMxDocument)
        Try
            m_pActiveView = CType(pMxDocument.FocusMap, IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = CType(pMxDocument.FocusMap, Map)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            m_pStatusBar = m_App.StatusBar
            ' Resets the vertex count and the agent flag so that a sketch left from a previous
            ' activation is not counted.
            m_noPasosFeedback = 0
            m_bSketchPointDirtyFlag = False
            Dim pFeatLayer2 As IEditLayers = CType(m_pEditor, IEditLayers)

            ' Errors here, such as no current edit layer, are swallowed silently, and the cached
            ' view objects set above remain in place.
            Dim pFClass As IFeatureClass = pFeatLayer2.CurrentLayer.FeatureClass

            Select Case pFClass.ShapeType
                Case esriGeometryType.esriGeometryPolyline
                    m_esPoligono = False
                Case esriGeometryType.esriGeometryPolygon
                    m_esPoligono = True
            End Select
        Catch
        Finally
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDocument))
        End Try


    End Sub
    ''' <summary>
    ''' Only key code 65 acts. It opens a prompt for the polygon setting or the polyline setting,
    ''' depending on the layer type, and saves the answer.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Int32, ByVal shift As Int32)

        Dim modalForms As New CogoTools.ComboPromptOptionsForm


        Try

            Dim pEnvpo As IEnvelope

            Dim pptoM As IPoint

            ' The envelope of the last mouse position, expanded by a ratio of 1.1 around its
            ' center, is handed to the prompt along with its texts.
            pptoM = m_pDisplayTransformation.ToMapPoint(m_lX, m_lY)
            pEnvpo = pptoM.Envelope
            pEnvpo.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case 65
                    Dim sRez As String, def As String

                    If m_esPoligono Then


                        def = CogoTools.SettingsAccess.Settings.Polyline_To_Polygon
                        sRez = modalForms.getModalResult(CogoTools.StringTable.GetString(83541), CogoTools.StringTable.GetString(1117), def, pEnvpo, CogoTools.StringTable.GetString(83568)) 'localizable text
                        ' An empty reply keeps the previous setting, but Save still runs in either
                        ' case.
                        If Len(sRez) > 0 Then
                            CogoTools.SettingsAccess.Settings.Polyline_To_Polygon = sRez
                        End If

                    Else

                        def = CogoTools.SettingsAccess.Settings.Pl_PolylineAction
                        sRez = modalForms.getModalResult(CogoTools.StringTable.GetString(1092), CogoTools.StringTable.GetString(1117), def, pEnvpo, CogoTools.StringTable.GetString(1144)) 'localizable text
                        If Len(sRez) > 0 Then
                            CogoTools.SettingsAccess.Settings.Pl_PolylineAction = sRez
                        End If
                    End If

                    CogoTools.SettingsAccess.Settings.Save()
            End Select
        Catch
            MsgBox(Err.Description & CogoTools.StringTable.GetString(106)) 'localizable text
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Int32, ByVal shift As Int32)


    End Sub

    ''' <summary>
    ''' The vertex is the snapped m_sketchPoint from the last mouse move, not the raw X and Y of
    ''' this click.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Int32, ByVal Shift As Int32, ByVal X As Int32, ByVal Y As Int32)
        Dim pMxDocument As IMxDocument = Nothing
        Dim pMap As IMap = Nothing

        Try


            Dim pPoint As IPoint
            Dim pPointHi As IPoint
            pPointHi = m_sketchPoint 'Make sure that the main instance point objects gets updated if it changes
            pPoint = pPointHi

            ' The first click starts a new feedback with count 1. Each later click adds a vertex,
            ' so two clicks give 2, the minimum ETDrawLines accepts.
            If m_pPTemplateFeedback Is Nothing Then
                m_pPTemplateFeedback = New NewLineFeedback

                m_pPTemplateFeedback.Display = m_pScreenDisplay

                m_pPTemplateFeedback.Start(pPoint)


                m_lastClickedPoint = pPoint

                m_exentAnterior = pPoint.Envelope
                m_noPasosFeedback = 1
            Else
                m_pPTemplateFeedback.AddPoint(pPoint)

                m_noPasosFeedback = m_noPasosFeedback + 1

            End If



        Catch
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(1214)) 'localizable text
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Stores the pixel position for OnKeyUp, moves the snap agent, and drags the feedback's loose
    ''' end to the snapped point.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Int32, ByVal Shift As Int32, ByVal X As Int32, ByVal Y As Int32)
        Try
            m_lX = X
            m_lY = Y

            ' The agent is drawn in invert mode, so drawing it again at the old point erases it
            ' before the new one is drawn.
            If m_bSketchPointDirtyFlag = True Then
                m_pEditor.InvertAgent(m_sketchPoint, 0)
            End If

            m_bSketchPointDirtyFlag = True

            m_sketchPoint = m_pDisplayTransformation.ToMapPoint(X, Y)

            Dim bSnapped As Boolean
            ' SnapPoint adjusts m_sketchPoint in place; its return value is not used.
            bSnapped = m_SnapEnv.SnapPoint(m_sketchPoint)

            m_pEditor.InvertAgent(m_sketchPoint, 0)

            ' The feedback is moved only while a sketch is in progress.
            If Not m_pPTemplateFeedback Is Nothing Then
                Dim pPoint As IPoint
                pPoint = m_sketchPoint
                m_pPTemplateFeedback.MoveTo(pPoint)
            End If
        Catch ex As Exception
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(443)) 'localizable text
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Int32, ByVal Shift As Int32, ByVal X As Int32, ByVal Y As Int32)

    End Sub
    ''' <summary>
    ''' Redraws the snap agent and any sketch feedback onto the given device context after a
    ''' repaint. It then re-reads the active view and screen display, in case the focus map changed.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Int32)

        Dim m_App As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
        Dim pMxDocument As IMxDocument = CType(m_App.Document, IMxDocument)

        Try
            m_pEditor.InvertAgent(m_sketchPoint, hDC)
            If Not m_pPTemplateFeedback Is Nothing Then

                m_pPTemplateFeedback.Refresh(hDC)
            End If

            m_pActiveView = CType(pMxDocument.FocusMap, IActiveView)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
        Catch ex As Exception
        Finally
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDocument))
        End Try

    End Sub


    ''' <summary>
    ''' A double-click ends the sketch and commits it through ETDrawLines.
    ''' </summary>
    Public Overrides Sub OnDblClick()

        Call ETDrawLines()

    End Sub
    ''' <summary>
    ''' Stops the sketch feedback and turns the geometry into a new feature, with the layer type and
    ''' saved settings choosing the path. The edit is wrapped in one editor operation, which is
    ''' aborted if an error occurs. The feedback is cleared on every exit so that the next click
    ''' starts a fresh sketch.
    ''' </summary>
    Private Sub ETDrawLines()

        Dim pEdLayers As IEditLayers
        Dim pfclass As IFeatureClass
        Dim pFLoc As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pGeom As IGeometry
        Dim pPolyline2 As IPolycurve2
        Dim M_moverSpatRef As ISpatialReference
        Dim esAddressOver As Boolean

        Dim pmxdoc As IMxDocument = Nothing
        Dim pmap As IMap = Nothing
        Dim pFeatBuf As IFeatureBuffer = Nothing
        Dim pFeatCursor As IFeatureCursor = Nothing

        Dim pGeOb As IGeometry = Nothing
        Dim lidx As Integer
        Dim invalA As IInvalidArea

        Dim bconf As Boolean
        Dim bRes As Boolean
        Dim Prioridad As Short
        Dim dist As Double
        Dim dist1 As Double
        Dim lambda As ITopologicalOperator

        Dim sCamp As String



        ' Default field selector; it is kept when Pl_PolylineAction matches none of the three
        ' cases below, and bconf then stays False.
        sCamp = CogoTools.StringTable.GetString(2122)

        Dim bOpStarted As Boolean = False
        Try

            Dim pedi As IEditor = CogoTools.EditorAccess.GetEditor()
            Dim suspendSnap As Boolean
            suspendSnap = CogoTools.ArcObjectHelpers.ET_IsValidCurrEditSession(pedi)

            ' Si Esta activado IntersectNow
            ' y es una poligono , la prioridad la define el archivo XML
            If m_esPoligono Then
                ' For polygon layers only the saved priority matters, and bconf and sCamp stay at
                ' their defaults.
                Prioridad = CogoTools.SettingsAccess.Settings.Priority
            Else

                Dim sEsAgregarDireccion As String

                sEsAgregarDireccion = CogoTools.SettingsAccess.Settings.Pl_PolylineAction

                ' The saved action maps as follows: string 2122 gives (True, 2122), 3029 gives
                ' (False, 3029), and 3040 gives (True, 3029).
                Select Case sEsAgregarDireccion
                    Case CogoTools.StringTable.GetString(2122) 'localizable text
                        bconf = True
                        sCamp = CogoTools.StringTable.GetString(2122)
                    Case CogoTools.StringTable.GetString(3029) 'localizable text
                        bconf = False
                        sCamp = CogoTools.StringTable.GetString(3029)
                    Case CogoTools.StringTable.GetString(3040) 'localizable text
                        bconf = True
                        sCamp = CogoTools.StringTable.GetString(3029)
                End Select
            End If

            Dim m_App As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
            pmxdoc = CType(m_App.Document, IMxDocument)
            pmap = pmxdoc.FocusMap

            pEdLayers = CType(pedi, IEditLayers)

            pFLoc = pEdLayers.CurrentLayer

            pfclass = pFLoc.FeatureClass

            pGeoDataset = CType(pFLoc, IGeoDataset)

            M_moverSpatRef = pGeoDataset.SpatialReference
            ' Without a running sketch there is nothing to commit.
            If m_pPTemplateFeedback Is Nothing Then

                Exit Sub

            End If
            ' Stop returns the sketched polyline and ends the rubber band. The Finally block then
            ' discards the feedback object.
            pGeom = m_pPTemplateFeedback.Stop

            If pGeom Is Nothing Then

                Exit Sub
            End If
            ' One click followed by a double-click still leaves the count at 1 here, so the sketch
            ' is dropped without creating a feature.
            If m_noPasosFeedback < 2 Then

                Exit Sub
            End If
            pPolyline2 = CType(pGeom, IPolycurve2)

            ' The end point's envelope places the buffer distance prompt near where the sketch
            ' finished.
            m_exentAnterior = pPolyline2.ToPoint.Envelope

            ' The redraw area is seeded with the sketch before projection, so it covers what was
            ' drawn on screen.
            invalA = New InvalidArea
            invalA.Add(pPolyline2)

            ' The sketch is first tagged with the map's reference and then projected into the
            ' layer's, so stored coordinates match the layer.
            pPolyline2.SpatialReference = pmap.SpatialReference
            pPolyline2.Project(M_moverSpatRef)


            Dim sAcc As String

            If m_esPoligono Then


                sAcc = CogoTools.SettingsAccess.Settings.Polyline_To_Polygon
                ' When the polygon setting equals string 9038, the sketch is buffered into a
                ' polygon, using a distance the user confirms.
                If sAcc = CogoTools.StringTable.GetString(9038) Then
                    'SOLICITAR DISTANCIA DE BUFFER
                    Dim cd As CogoTools.NumericPromptForm

                    dist1 = CogoTools.SettingsAccess.Settings.Buffer_Distance
                    cd = New CogoTools.NumericPromptForm
                    dist = cd.getModalResult(CogoTools.StringTable.GetString(6748), CStr(dist1), CogoTools.StringTable.GetString(6779), False, m_exentAnterior)
                    ' A positive distance replaces and saves the default. Zero, a negative value
                    ' or a cancelled prompt shows a message and abandons the sketch.
                    If dist > 0 Then
                        dist1 = dist
                        CogoTools.SettingsAccess.Settings.Buffer_Distance = dist1
                        CogoTools.SettingsAccess.Settings.Save()
                    Else
                        MsgBox(CogoTools.StringTable.GetString(6788))

                        Exit Sub
                    End If

                    lambda = CType(pPolyline2, ITopologicalOperator2)
                    pGeOb = lambda.Buffer(dist1)

                End If
            Else
                pGeOb = pPolyline2

            End If

            If m_esPoligono Then

                sAcc = CogoTools.SettingsAccess.Settings.Polyline_To_Polygon
                ' Buffer path: the buffered polygon is added with the saved priority inside a
                ' single undoable operation.
                If sAcc = CogoTools.StringTable.GetString(9038) Then
                    pedi.StartOperation()
                    bOpStarted = True
                    bRes = CogoTools.PolygonEditor.ET_AddPolygon(pFLoc, CType(pGeOb, IPolygon), Prioridad, invalA)
                    pedi.StopOperation(CogoTools.StringTable.GetString(3063))
                    bOpStarted = False
                Else
                    ' Other polygon path: a polyline that the helper rejects is refused before any
                    ' edit operation starts.
                    If CogoTools.ArcObjectHelpers.IsInvalidPolyline(CType(pPolyline2, IPolyline)) Then
                        MsgBox(CogoTools.StringTable.GetString(83605))

                        Exit Sub
                    End If
                    lidx = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(pPolyline2, pfclass, M_moverSpatRef, CogoTools.StringTable.GetString(266))
                    ' A polygon is built only when the count is at least 1; a count of 0 or any
                    ' negative result creates nothing.
                    If lidx >= 1 Then ' si val=0,=-2 ,-3, definiran comportamiento

                        pedi.StartOperation()
                        bOpStarted = True
                        bRes = CogoTools.PolygonBuilder.ET_BuildPolygonFromPolyline(pFLoc, CType(pPolyline2, IPolyline), invalA)
                        pedi.StopOperation(CogoTools.StringTable.GetString(3063))
                        bOpStarted = False
                    End If
                End If


            Else

                ' Polyline path: the feature count is always passed to ET_AddPolyline, together
                ' with the mapped flag and field selector.
                esAddressOver = CogoTools.SettingsAccess.Settings.AddressOver

                lidx = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(pPolyline2, pfclass, M_moverSpatRef, CogoTools.StringTable.GetString(266))

                ' bOpStarted is set straight after StartOperation and cleared straight after
                ' StopOperation, so the Catch aborts only an operation that this method left open.
                pedi.StartOperation()
                bOpStarted = True
                bRes = CogoTools.PolygonEditor.ET_AddPolyline(pFLoc, CType(pPolyline2, IPolyline), invalA, lidx, bconf, sCamp, esAddressOver, CType(CogoTools.AppContext.MxApplication, AppRef))
                pedi.StopOperation(CogoTools.StringTable.GetString(3063))
                bOpStarted = False

            End If

            ' After a commit, the layer's table window is refreshed and the seeded area is redrawn
            ' on the editor's display.
            CogoTools.TableWindowHelper.ET_RefreshTable(pFLoc)
            invalA.Display = pedi.Display
            invalA.Invalidate(-2)


        Catch
            ' The editor is fetched again here because an error may have occurred before pedi was
            ' needed elsewhere in the Catch.
            If bOpStarted Then CogoTools.EditorAccess.GetEditor().AbortOperation()
            Dim qq As MsgBoxResult
            qq = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(3094)) 'localizable text

        Finally
            ' These releases and resets also run on every early Exit Sub inside the Try.
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(CObj(pmxdoc))
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(CObj(pmap))
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(CObj(pFeatCursor))
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(CObj(pFeatBuf))
            pEdLayers = Nothing
            pFLoc = Nothing
            pGeoDataset = Nothing
            M_moverSpatRef = Nothing
            pfclass = Nothing
            ' Clearing the feedback makes the next mouse-down start a new sketch with the count
            ' reset to 1.
            m_pPTemplateFeedback = Nothing
            lambda = Nothing

        End Try

    End Sub


#End Region

End Class
End Namespace
