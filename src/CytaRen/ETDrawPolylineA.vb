' Provides an ArcMap editing tool that sketches a polyline with snapping and rubber-band feedback,
' then stores it as a feature in the current edit layer, with attributes taken from checked rows
' of an attribute form. OnCreate gets the editor and uses it as the snap environment, and OnClick
' caches the focus map's view, display transformation and status bar and opens the form; mouse
' events need these cached objects, so OnClick must run first. OnMouseMove snaps the cursor into
' m_point, and OnMouseDown either adds m_point as a vertex (left button) or copies the attributes
' of the feature under it into the form grid (other buttons). A double-click stops the sketch,
' projects it to the layer's spatial reference and hands it with the grid values to
' PolygonEditor.ET_AddPolylineA inside one edit operation. Editor events keep m_bEditing, the
' value behind Enabled, in step with the edit session and close the form when features are created
' or changed or editing stops.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports CogoTools

Namespace CytaRen
''' <summary>
''' Exposed to COM under the three GUID constants below and the ProgId, so that ArcMap can create it
''' as a tool.
''' </summary>
<ComClass(ETDrawPolylineA.ClassId, ETDrawPolylineA.InterfaceId, ETDrawPolylineA.EventsId), _
ProgId("CytaRen.ETDrawPolylineA")> _
Public NotInheritable Class ETDrawPolylineA
    Inherits BaseTool

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Called by COM registration, so the class is listed in the ArcMap commands category as well
    ''' as registered as a COM class.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is built by putting the class GUID into a template from the string table;
        ' unregistration builds the same key, so both methods must use the same entry.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' ComClass uses these GUIDs for the class, its interface and its events; changing any of them
    ''' makes COM see a different class than the one already registered.
    ''' </summary>
    Public Const ClassId As String = "21b8a576-fdf6-4b19-83d8-ac34f2d76231"
    Public Const InterfaceId As String = "029cb72b-fae5-46b9-a399-f0fc39533bbd"
    Public Const EventsId As String = "6a98e4f2-bf02-4f07-8d45-e0f5f3f315b2"

    ''' <summary>
    ''' The editor is also used as the snap environment and, cast to IEditLayers, as the source of
    ''' the current layer.
    ''' </summary>
    Private m_Editor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Typed as Map so that its AfterDraw event can be handled; OnClick points it at the focus map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Backs the Enabled property; it is set by the layer check in OnCreate and in the editor event
    ''' handlers.
    ''' </summary>
    Private m_bEditing As Boolean
    ''' <summary>
    ''' Checked in AfterDraw: when it equals one string-table entry, the view is refreshed once and
    ''' the value switches to another entry.
    ''' </summary>
    Private m_DrawState As String

    Private m_pActiveView As IActiveView
    Private m_pDisp As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last cursor position in screen pixels, stored by OnMouseMove and used by OnKeyUp to place
    ''' its prompt near the cursor.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    Private m_lastMouseClickIsPlus As Boolean
    ''' <summary>
    ''' Nothing means no sketch is in progress; the first left click creates it and doOnDblClick's
    ''' Finally clears it.
    ''' </summary>
    Private m_LineFeedback As INewLineFeedback
    Private m_pTrackPoint As IPoint
    Private m_pStatusBar As IStatusBar
    Private m_pLastEnv As IEnvelope
    ''' <summary>
    ''' Number of vertices clicked in the current sketch; doOnDblClick stores nothing when it is
    ''' below 2.
    ''' </summary>
    Private m_pLineCount As Long
    Private m_ESnapEnvr As ISnapEnvironment
    ''' <summary>
    ''' Latest snapped cursor location in map units; it is both where the snap agent is drawn and
    ''' the vertex that a click adds.
    ''' </summary>
    Private m_point As IPoint
    ''' <summary>
    ''' True while the snap agent is drawn at m_point, so the next InvertAgent call at that point
    ''' erases it before a new one is drawn.
    ''' </summary>
    Private bPointIsDrawn As Boolean

    ''' <summary>
    ''' Caption, category, message, tooltip and name come from the string table; if the cursor
    ''' resource cannot be loaded, the error is ignored and the default cursor stays.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(3141)
        MyBase.m_message = StringTable.GetString(3190)
        MyBase.m_toolTip = StringTable.GetString(3255)
        MyBase.m_name = StringTable.GetString(3943)
        MyBase.m_helpID = 1041
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.polyline_att

        ' Load resources
        Try
            Dim curStream As System.IO.MemoryStream
            curStream = New System.IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(curStream)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs once when ArcMap creates the tool, before OnClick or any mouse event.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' Initialize Library
            StringTables.Initialize()

            ' Check Extension
            Dim foutnummer As Integer = (2 * StringTables.IntTableA(5)) + (StringTables.IntTableA(2)) + (StringTables.IntTableA(9)) + (2 * StringTables.IntTableA(8))
            ' The tool stays enabled only when this weighted sum of four integer-table entries
            ' equals 28; any other result disables it and skips the rest of set-up.
            Select Case foutnummer
                Case 28
                Case Else
                    MyBase.m_enabled = False
                    Exit Sub
            End Select

            ' Check if we have a hook
            If Not hook Is Nothing Then

                ' Any other kind of host disables the tool, and a Nothing hook leaves the editor
                ' and snap environment unset.
                If TypeOf hook Is IMxApplication Then

                    ' Set ArcMap Object
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_Editor = EditorAccess.getEditor()

                    ' Set pEditorEvents
                    m_pEditorEvents = CType(m_Editor, ESRI.ArcGIS.Editor.Editor)

                    ' An edit session already under way raises no start event, so the layer check
                    ' is made here; in any other edit state m_bEditing keeps its default False.
                    Select Case m_Editor.EditState
                        Case ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
                            m_bEditing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    End Select

                    'Drawing var
                    '------------
                    m_point = New PointClass
                    ' Use the editor as snap environment
                    m_ESnapEnvr = m_Editor

                Else
                    ' Disable if it is not an ArcMap application
                    MyBase.m_enabled = False

                End If

            End If

        Catch ex As Exception
            ' Any set-up error is shown in a message box using the tool's category string as
            ' title, and set-up stops there.
            Dim reply As MsgBoxResult
            reply = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Returning True lets ArcMap switch to another tool; nothing is cleared here, so
    ''' m_LineFeedback keeps an unfinished sketch.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Returning True tells ArcMap the right click was handled, so no context menu appears and
    ''' OnMouseDown can use that button to pick up attributes.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get

            ' The tool is enabled only after a version check passes. This happens in OnCreate when
            ' editing is already running, and again when editing starts and on every feature create
            ' or change. Stopping the edit session disables it.
            Return m_bEditing

        End Get
    End Property

    ''' <summary>
    ''' A new feature re-runs the layer check and closes the attribute form; if the check throws,
    ''' the tool is disabled.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCreateFeature() Handles m_pEditorEvents.OnCreateFeature

        Try
            m_bEditing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

            If m_bEditing Then
                Dim tmpEdLayers As IEditLayers = m_Editor
                Dim tmpFclass As IFeatureClass = tmpEdLayers.CurrentLayer.FeatureClass
            End If

            'Display off
            If Not AppContext.ToolHost Is Nothing Then
                ' Setting ToolHost to Nothing makes OnClick or sendPointToGraphicTool create a
                ' fresh form next time.
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If

        Catch
            m_bEditing = False

        End Try


    End Sub

    ''' <summary>
    ''' Same as the create handler, except that an exception here leaves m_bEditing at whatever
    ''' value it had.
    ''' </summary>
    Private Sub m_pEditorEvents_OnChangeFeature() Handles m_pEditorEvents.OnChangeFeature

        Try

            m_bEditing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

            If m_bEditing Then
                Dim tmpEdLayers As IEditLayers = m_Editor
                Dim tmpFclass As IFeatureClass = tmpEdLayers.CurrentLayer.FeatureClass
            End If

            'Table off
            If Not AppContext.ToolHost Is Nothing Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If

        Catch

        End Try

    End Sub

    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing

        Try
            m_bEditing = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

        Catch
            m_bEditing = False

        End Try

    End Sub

    ''' <summary>
    ''' Stopping editing always disables the tool and closes the attribute form.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing

        Try
            m_bEditing = False

            'Display off
            If Not AppContext.ToolHost Is Nothing Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' AfterDraw fires for each draw phase, so the refresh is guarded by m_DrawState to run once
    ''' instead of on every phase.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            If m_DrawState = StringTable.GetString(94) Then
                m_pActiveView.Refresh()
                m_DrawState = StringTable.GetString(101)

            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Runs when the tool is selected and caches the objects the mouse handlers use; the vertex
    ''' count and agent flag are reset.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = CType(AppContext.MxApplication, IApplication)
        pMxDoc = CType(pApp.Document, IMxDocument)

        Try
            m_pActiveView = pMxDoc.FocusMap
            m_pDisp = m_pActiveView.ScreenDisplay.DisplayTransformation

            m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            m_pStatusBar = pApp.StatusBar

            m_pLineCount = 0
            bPointIsDrawn = False

            ' An existing form is kept, so values already in its grid carry over between uses of
            ' the tool.
            If AppContext.ToolHost Is Nothing Then
                AppContext.ToolHost = New AttributeEditorForm2
                With AppContext.ToolHost
                    .AppDisplay = AppContext.MxApplication.Display
                    .MxDocument = pMxDoc
                    .Show()
                End With
            End If

        Catch

        Finally
            ' Only the local document reference is released; m_pActiveView still holds the focus
            ' map.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)

        End Try

    End Sub

    ''' <summary>
    ''' Builds a small envelope around the last cursor position to place the prompt; only one key
    ''' code starts the prompt.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim ETfi As New ComboPromptOptionsForm
        Dim PolylineModalResults As String

        Try
            Dim tmpPoint As IPoint
            Dim tmpEnv As IEnvelope

            tmpPoint = m_pDisp.ToMapPoint(m_X, m_Y)
            tmpEnv = tmpPoint.Envelope

            ' With asRatio True the envelope is scaled by the factor 1.1 around its centre rather
            ' than widened by a fixed amount.
            tmpEnv.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case 65 ' a = Feature Input
                    PolylineModalResults = SettingsAccess.Settings.Pl_PolylineAction

                    PolylineModalResults = ETfi.getModalResult(StringTable.GetString(1092), StringTable.GetString(1117), PolylineModalResults, tmpEnv, StringTable.GetString(1144))

                    ' An empty result leaves the stored action unchanged; the settings are saved
                    ' either way.
                    If Len(PolylineModalResults) > 0 Then
                        SettingsAccess.Settings.Pl_PolylineAction = PolylineModalResults
                    End If

                    SettingsAccess.Settings.Save()
            End Select

        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(106))

        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

        Exit Sub

    End Sub

    ''' <summary>
    ''' The vertex is the snapped m_point from the last mouse move, not the raw X and Y passed in,
    ''' so clicks follow the snap agent.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing

        Try

            'Drawing code
            '------------
            Dim StartPoint As IPoint

            StartPoint = m_point
            StartPoint = m_point

            ' The attribute form is shown and anchored at the point before the button is checked,
            ' so this happens for every button.
            sendPointToGraphicTool(StartPoint)


            ' Button 1 is the left button: the first left click starts the sketch at the point and
            ' later ones append vertices.
            If Button = 1 Then

                If m_LineFeedback Is Nothing Then

                    'Start new sketch
                    m_LineFeedback = New NewLineFeedback
                    m_LineFeedback.Display = m_pScreenDisplay
                    m_LineFeedback.Start(StartPoint)
                    m_pTrackPoint = StartPoint
                    m_pLastEnv = StartPoint.Envelope

                    ' Counting restarts at 1 because the start point is the first vertex.
                    m_pLineCount = 1

                Else

                    'Continue with new point
                    m_LineFeedback.AddPoint(StartPoint)
                    m_pLineCount = m_pLineCount + 1

                End If

            Else
                'Take the attributes of the feature under the mouse cursor
                Dim tmpTolerance As Double
                Dim tmpEnv As IEnvelope

                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)

                pMxDoc = pApp.Document
                tmpTolerance = pMxDoc.SearchTolerance

                'Search envelope around the point
                tmpEnv = StartPoint.Envelope

                ' With asRatio False the tolerance, in map units, is taken from the minimums and
                ' added to the maximums; a tolerance of 2 turns the point (10,10) into the box
                ' from (8,8) to (12,12).
                tmpEnv.Expand(tmpTolerance, tmpTolerance, False)

                Dim pEdLayers As IEditLayers = m_Editor
                Dim pFeatLayer As IFeatureLayer = pEdLayers.CurrentLayer
                Dim pFClass As IFeatureClass = pFeatLayer.FeatureClass

                Dim CurLayerPropertySpatRef As ISpatialReference = CType(pFClass, IGeoDataset).SpatialReference

                ' The search uses the current edit layer's class in its own spatial reference.
                getSelectedFeatures(tmpEnv, pFClass, CurLayerPropertySpatRef, pFClass)

            End If

        Catch ex As Exception
            Dim reply As MsgBoxResult
            ' The error number, description and source are joined with string-table separators
            ' into one message.
            Dim message As String = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214)
            reply = MsgBox(message, MsgBoxStyle.OkOnly, Nothing)

        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)

        End Try

    End Sub

    ''' <summary>
    ''' Order matters: the old agent is erased at the previous m_point before m_point is replaced,
    ''' otherwise a stale agent would stay on screen.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim oldpoint As IPoint

        Try

            m_X = X
            m_Y = Y

            If bPointIsDrawn Then
                m_Editor.InvertAgent(m_point, 0)
            End If

            bPointIsDrawn = True

            'get the point from the given X Y location
            m_point = m_pDisp.ToMapPoint(X, Y)

            'tell the snap agent to snap the point; m_ESnapEnvr is set in OnCreate
            m_ESnapEnvr.SnapPoint(m_point)

            ' The agent is drawn at the snapped location, which can differ from the raw cursor
            ' point.
            m_Editor.InvertAgent(m_point, 0)

            'draw "rubber line"
            If Not m_LineFeedback Is Nothing Then
                ' Moves the free end of the rubber band to the snapped point while a sketch is in
                ' progress.
                oldpoint = m_point

                m_LineFeedback.MoveTo(oldpoint)

            End If

        Catch ex As Exception
            Dim message As String = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443)
            MsgBox(message, MsgBoxStyle.OkOnly, Nothing)
            Exit Sub

        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    ''' <summary>
    ''' Called when the window repaints; the agent and sketch are redrawn on the given device
    ''' context, and the view is fetched again so later drawing uses the current focus map.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)

        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = CType(AppContext.MxApplication, IApplication)
        pMxDoc = CType(pApp.Document, IMxDocument)

        Try
            m_Editor.InvertAgent(m_point, hDC)

            If Not m_LineFeedback Is Nothing Then
                m_LineFeedback.Refresh(hDC)

            End If

            'Get new objects
            m_pActiveView = pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay

        Catch ex As Exception

        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)

        End Try

    End Sub

    ''' <summary>
    ''' A double-click finishes the sketch; all work is in doOnDblClick.
    ''' </summary>
    Public Overrides Sub OnDblClick()

        doOnDblClick()

    End Sub

#Region "Sender funtions"

    ''' <summary>
    ''' Stops the sketch, projects it to the edit layer's spatial reference and stores it with the
    ''' grid attributes in one edit operation, then redraws the area of the new line.
    ''' </summary>
    Private Sub doOnDblClick()

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFClass As IFeatureClass
        Dim pEdLayers As IEditLayers
        Dim pFeatLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpatRef As ISpatialReference

        Dim boolOverwiteAddresEntries As Boolean

        Dim pGeometry As IGeometry
        Dim pGeometry2 As IGeometry = Nothing
        Dim pFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFeatureCursor As IFeatureCursor = Nothing

        Dim pPolyCurve As IPolycurve2
        ' Default message, kept when the stored polyline action matches none of the three cases
        ' below.
        Dim strrecordfound As String = StringTable.GetString(2122)
        Dim boolselform As Boolean
        Dim intreturn As Integer
        Dim topooperator As ITopologicalOperator


        Try
            Dim tmpEditor As IEditor
            Dim bEditing As Boolean

            Dim POLYVLAG As String
            tmpEditor = EditorAccess.getEditor()
            bEditing = ArcObjectHelpers.ET_IsValidCurrEditSession(tmpEditor)

            POLYVLAG = SettingsAccess.Settings.Pl_PolylineAction
            ' The stored action chooses whether the selection form is used and which message is
            ' passed on; an unmatched value leaves boolselform False.
            Select Case POLYVLAG
                Case StringTable.GetString(2122)
                    boolselform = True
                    'Message
                    strrecordfound = StringTable.GetString(2122)

                Case StringTable.GetString(3029)
                    boolselform = False
                    'Message
                    strrecordfound = StringTable.GetString(3029)

                Case StringTable.GetString(3040)
                    boolselform = True
                    'Message
                    strrecordfound = StringTable.GetString(3029)
            End Select

            Dim pApp As IApplication
            pApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)

            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap


            pEdLayers = CType(tmpEditor, IEditLayers)
            pFeatLayer = pEdLayers.CurrentLayer

            pFClass = pFeatLayer.FeatureClass

            pGeoDataset = CType(pFeatLayer, IGeoDataset)
            pSpatRef = pGeoDataset.SpatialReference

            'Drawing code
            '------------
            If m_LineFeedback Is Nothing Then Exit Sub

            ' Stopping the feedback returns the sketched polyline; every Exit Sub below still runs
            ' Finally, which clears m_LineFeedback, so a short or failed sketch is discarded.
            pGeometry = m_LineFeedback.Stop

            If pGeometry Is Nothing Then Exit Sub

            If m_pLineCount < 2 Then Exit Sub

            'Polyline
            '--------
            pPolyCurve = CType(pGeometry, IPolycurve2)

            Dim InvalidArea As IInvalidArea
            InvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
            ' The invalid area is filled before projection, while the geometry is still in the
            ' map's coordinates used for redrawing.
            InvalidArea.Add(CType(pPolyCurve, IGeometry))
            With pPolyCurve
                ' The sketch is tagged with the map's spatial reference first, so Project knows
                ' its source system when converting to the layer's.
                .SpatialReference = pMap.SpatialReference
                .Project(pSpatRef)
            End With

            pGeometry2 = pPolyCurve


            boolOverwiteAddresEntries = SettingsAccess.Settings.AddressOver


            ' Uses the projected line as the search geometry against the edit layer's class, and
            ' passes the result to ET_AddPolylineA.
            intreturn = LayerUtilities.ET_GetFeatureCountByGeometry(pPolyCurve, pFClass, pSpatRef, StringTable.GetString(266))

            'Read value datagridview
            Dim dictAdmin As Dictionary(Of String, String)
            ' Field values come from checked grid rows only; this is Nothing if reading the grid
            ' failed.
            dictAdmin = getField_name_value_DGV()

            ' Everything between StartOperation and StopOperation becomes one undoable edit
            ' operation named from the string table.
            tmpEditor.StartOperation()

            Dim bshowmessage As Boolean

            bshowmessage = PolygonEditor.ET_AddPolylineA(pFeatLayer, _
                                        CType(pPolyCurve, IPolyline), InvalidArea, _
                                        intreturn, _
                                        boolselform, _
                                        strrecordfound, _
                                        boolOverwiteAddresEntries, _
                                        dictAdmin, True, CType(AppContext.MxApplication, AppRef))

            'stop operation
            tmpEditor.StopOperation(StringTable.GetString(3063))

            ' Refreshes any open attribute table of the layer so it shows the new feature.
            TableWindowHelper.ET_RefreshTable(pFeatLayer)

            'Draw
            '-----
            InvalidArea.Display = tmpEditor.Display
            ' Redraws the area recorded before projection, so the new line appears without a full
            ' refresh.
            InvalidArea.Invalidate(CShort(-2))


        Catch ex As Exception
            Dim reply As MsgBoxResult
            Dim message As String = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(3094)
            reply = MsgBox(message, MsgBoxStyle.OkOnly, Nothing)

        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureBuffer)
            pEdLayers = Nothing
            pFeatLayer = Nothing
            pGeoDataset = Nothing
            pSpatRef = Nothing
            pFClass = Nothing


            ' Clearing the feedback here means the next left click always starts a new sketch,
            ' whatever path led out of the Try.
            m_LineFeedback = Nothing
            topooperator = Nothing

        End Try


    End Sub

    ''' <summary>
    ''' Shows the attribute form anchored at the given point only when there is no form or it is
    ''' hidden; a visible form keeps its place and values.
    ''' </summary>
    Private Sub sendPointToGraphicTool(ByVal pPoint As IPoint)

        Dim bwritevalues As Boolean
        Dim pApp As IApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        Dim pMxDocument As IMxDocument = CType(pApp.Document, IMxDocument)

        Try
            If AppContext.ToolHost Is Nothing Then
                AppContext.ToolHost = New AttributeEditorForm2
                bwritevalues = True
            Else
                If AppContext.ToolHost.Visible = False Then
                    bwritevalues = True
                Else
                    bwritevalues = False
                End If
            End If

            If bwritevalues = True Then
                With AppContext.ToolHost
                    .MxDocument = pMxDocument
                    .AppDisplay = AppContext.MxApplication.Display
                    .AnchorPoint = pPoint
                    .Show()
                End With
            End If
        Catch
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
        End Try

    End Sub

    ''' <summary>
    ''' Uses only the first feature found near the point and copies its values into column 2 of the
    ''' grid, for rows whose column 0 names a field of that feature; no feature leaves the grid
    ''' untouched and errors are ignored.
    ''' </summary>
    Private Sub getSelectedFeatures(ByVal env As IEnvelope, ByVal pFClass As IFeatureClass, ByVal ProjectedSpatRef As ISpatialReference, ByVal pPolyCurveClass As IFeatureClass)

        Dim pFeatureCursor As IFeatureCursor = Nothing

        Try

            Dim pFeature As IFeature

            Dim booldgv_checkbox_edit_value As Boolean
            Dim dgvcheckboxcell As DataGridViewCheckBoxCell
            Dim nrfield As Integer
            Dim strfield As String, strvalue As String

            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(env, pFClass, ProjectedSpatRef, StringTable.GetString(266), StringTable.GetString(474))

            pFeature = pFeatureCursor.NextFeature()


            If pFeature Is Nothing Then Exit Sub

            'Check datagrid
            Dim boolrefresh As Boolean
            ' RefreshEdit reloads the cell in edit mode from its stored value, so an unfinished
            ' edit in the grid is dropped before values are written.
            boolrefresh = AppContext.ToolHost.AttributeGrid.RefreshEdit()

            For intdgvrow As Integer = 0 To AppContext.ToolHost.AttributeGrid.RowCount - 1

                'Check for changed values==>no need to check selection but direct value
                strfield = AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(0).Value.ToString()
                nrfield = pFeature.Fields.FindField(strfield)
                ' Rows naming a field the feature lacks keep their current value.
                If nrfield <> -1 Then
                    dgvcheckboxcell = CType(AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(1), DataGridViewCheckBoxCell)
                    booldgv_checkbox_edit_value = CBool(dgvcheckboxcell.Value)
                    ' Checked rows get the feature value, with a null shown as a string-table
                    ' placeholder; unchecked rows are emptied.
                    If booldgv_checkbox_edit_value = True Then

                        strvalue = pFeature.Value(nrfield).ToString()
                        If IsDBNull(pFeature.Value(nrfield)) Then
                            AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(2).Value = StringTable.GetString(487)
                        Else
                            ' Values are trimmed of leading and trailing spaces before going into
                            ' the grid.
                            AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(2).Value = Trim(strvalue)
                        End If
                    Else
                        AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(2).Value = ""
                    End If
                End If

            Next
            boolrefresh = AppContext.ToolHost.AttributeGrid.RefreshEdit()

        Catch

        Finally
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)

        End Try

    End Sub

    ' Reads the checked field names and values from the datagridview into a dictionary
    'For use to fill the attributes when adding new polylines
    Private Function getField_name_value_DGV() As Dictionary(Of String, String)

        ' Key is the field name from column 0, value is column 2 as text, for checked rows whose
        ' value is not Nothing.
        Dim dictAdmin As New Dictionary(Of String, String)()
        Dim dgvcheckboxcell As DataGridViewCheckBoxCell

        Try
            'Check datagrid
            Dim boolrefresh As Boolean
            boolrefresh = AppContext.ToolHost.AttributeGrid.RefreshEdit()

            For intdgvrow As Integer = 0 To AppContext.ToolHost.AttributeGrid.RowCount - 1

                dgvcheckboxcell = CType(AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(1), DataGridViewCheckBoxCell)


                If CBool(dgvcheckboxcell.Value) = True Then
                    If Not AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(2).Value Is Nothing Then
                        Dim strkey As String = AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(0).Value.ToString()
                        Dim strvalue As String = AppContext.ToolHost.AttributeGrid.Rows(intdgvrow).Cells(2).Value.ToString()

                        ' With duplicate field names the first checked row wins; for rows (NAME,
                        ' checked, "Main") and (NAME, checked, "Other") the result is NAME =
                        ' "Main".
                        If Not dictAdmin.ContainsKey(strkey) Then
                            dictAdmin.Add(strkey, strvalue)
                        End If
                    End If
                End If

            Next
            Return dictAdmin

        Catch
            MsgBox(Err.Description)
            ' On any error the message is shown and Nothing is returned in place of a partial
            ' dictionary.
            Return Nothing

        End Try

    End Function

#End Region


End Class
End Namespace
