' Implements an ArcMap editing tool that previews a pie-shaped polygon under the snapped cursor
' and, on click, writes it into the current edit layer. Radius, opening angle and direction come
' from SettingsAccess.Settings; the S key edits them and the A key edits a per-layer-type option.
' OnClick must run before the mouse and key handlers because it caches the active view, display
' transformation and screen display that they use. OnMouseMove keeps m_Point, the snapped map
' point, current and moves a MoveGeometryFeedback preview. OnMouseDown then builds the final
' polygon at m_Point and hands it to ConstructArcWork. ConstructArcWork stores it inside an editor
' operation, either as a polygon or through the polyline path.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports CogoTools

Namespace CytaRen
<ComClass("88d00384-f312-4b27-829c-ace2d25fb36f", "1184109e-acca-4b3b-a889-18fa2d246fcc", "04851058-ca39-45ac-8b35-d1fda95501f0")> _
<ProgId("CytaRen.ETDrawPieSegment")> _
Public NotInheritable Class ETDrawPieSegment
	Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    ''' <summary>
    ''' The three constants repeat the GUIDs in the ComClass attribute and must stay identical to
    ''' them.
    ''' </summary>
    Public Const ClassId As String = "88d00384-f312-4b27-829c-ace2d25fb36f"
    Public Const InterfaceId As String = "1184109e-acca-4b3b-a889-18fa2d246fcc"
    Public Const EventsId As String = "04851058-ca39-45ac-8b35-d1fda95501f0"

    Private pEditor As IEditor
    ''' <summary>
    ''' Raises OnStartEditing and OnCurrentLayerChanged, which re-evaluate whether the tool is
    ''' enabled and what the layer's geometry type is.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned to the focus map in OnClick so that AfterDraw reaches RefreshAfterDraw.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Backing value for the Enabled override; it stays False unless a valid edit layer was found
    ''' in OnCreate or in an editor event.
    ''' </summary>
    Private m_boolean_Enabled As Boolean
    Private sOpName As String
    Private pActiveView As IActiveView
    Private pDisplayTransform As IDisplayTransformation
    Private pDisplay As IScreenDisplay
    ''' <summary>
    ''' Last cursor position in screen pixels, written by OnMouseMove and turned back into a map
    ''' point by OnKeyUp.
    ''' </summary>
    Private mX, mY As Integer
    ''' <summary>
    ''' True while a preview feedback exists and is following the cursor; set back to False whenever
    ''' the preview is dropped so the next move rebuilds it.
    ''' </summary>
    Private bDrawing As Boolean
    Private pFirstPoint As IPoint
    Private pStatusBar As IStatusBar
    Private pSelEnv As IEnvelope
    Private pSelCount As Long
    Private pSnapEnv As ISnapEnvironment
    ''' <summary>
    ''' Snapped map location of the cursor; it is both where the snap agent is drawn and the center
    ''' used for the stored pie.
    ''' </summary>
    Private m_Point As IPoint
    ''' <summary>
    ''' False until the first agent is drawn, so the first mouse move does not invert an agent that
    ''' was never drawn.
    ''' </summary>
    Private bInitDone As Boolean
    ''' <summary>
    ''' True when the current edit layer holds polygons and False when it holds polylines; it
    ''' chooses between ET_AddPolygon and ET_PolygonAsPolyline.
    ''' </summary>
    Private bMultiSegment As Boolean
    Private boolOver As Boolean
    Private dScale As Double
    Private bComesWithArcs As Boolean
    Private pAnchor As IPoint
    Private pMovPnt As IPoint
    Private pCurPnt As IPoint
	Private pMoveGeometryFeedback As IMoveGeometryFeedback
    ''' <summary>
    ''' Map scale at the moment the preview was created; Refresh compares it with the current scale
    ''' to detect zooming.
    ''' </summary>
    Private mdMapScale As Double


    Public Sub New()
        MyBase.New()

        ' A descriptive category for the command.
        m_category = StringTable.GetString(71)
        ' The descriptive name for the command.  Usually this is shown on buttons or as a menuitem name.
        m_caption = StringTable.GetString(82899)
        'The help message appears in the status bar...
        m_message = StringTable.GetString(82932)
        'The tool tip appears as a tooltip for an icon and should be short.
        m_toolTip = StringTable.GetString(83045)
        'A unique name for this command
        m_name = StringTable.GetString(83323)
        'Used for the help system.
        m_helpID = 1090
        m_helpFile = AppContext.HelpFilePath
        ' The bitmap associated with the command.
        m_bitmap = ToolImageResources.circ_segment
        ' If the cursor resource cannot be loaded, the exception is swallowed and the tool keeps
        ' the default cursor.
        Try
            Dim stream As New System.IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New Cursor(stream)
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' COM registration hook; on regasm it adds the class to the ArcMap commands category so the
    ''' tool can be found in the customize dialogs.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The registry key name comes from a format string in the string table, filled with the
        ' type's GUID; the same key is used for unregistration.
        Dim sKeyName As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKeyName)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim sKeyName As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKeyName)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Call StringTables.Initialize()
            ' When the weighted sum of these four table entries is not 28, the method returns
            ' before any editor wiring, so m_boolean_Enabled stays False and the tool reports
            ' itself disabled.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    ' Get the IEditor interface.
                    pEditor = EditorAccess.GetEditor()
                    ' Keeping the editor in a WithEvents field is what subscribes the
                    ' start-editing and layer-change handlers.
                    m_pEditorEvents = CType(pEditor, Editor)
                    If pEditor.EditState = esriEditState.esriStateEditing Then
                        ' The tool is enabled when either of the two layer checks passes; if
                        ' editing has not started yet, UpdateOnStartEditing sets this later.
                        m_boolean_Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                    End If
                    m_Point = New PointClass
                    ' The snap environment is the editor itself; OnMouseMove uses it to snap each
                    ' cursor point.
                    pSnapEnv = CType(pEditor, ISnapEnvironment)
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub

    Public Overrides Function Deactivate() As Boolean
        ' InvertAgent draws by inversion, so calling it again at the same point erases the agent
        ' left by the last mouse move.
        pEditor.InvertAgent(m_Point, 0)
        If (Not pMoveGeometryFeedback Is Nothing) Then
            pMoveGeometryFeedback.ClearGeometry()
            ' After the preview is cleared, the view is redrawn to remove any leftover feedback
            ' before the tool is switched away.
            pActiveView.Refresh()
            bDrawing = False
            pMoveGeometryFeedback = Nothing
        End If
        Return True
    End Function

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_boolean_Enabled
        End Get
    End Property

    ''' <summary>
    ''' Runs when an edit session starts; it re-runs the enable test and sets bMultiSegment from the
    ''' current layer. Shape types other than polyline and polygon leave the previous flag value in
    ''' place.
    ''' </summary>
    Private Sub UpdateOnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            m_boolean_Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
            If m_boolean_Enabled Then
                Dim pEditLayer As IEditLayers = CType(pEditor, IEditLayers)
                Dim pFeatureClass As IFeatureClass = pEditLayer.CurrentLayer.FeatureClass
                If pFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
                    bMultiSegment = False
                ElseIf pFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                    bMultiSegment = True
                End If
            End If
        Catch ex As Exception
            ' Any failure, for example a missing current layer, disables the tool before the error
            ' is shown.
            m_boolean_Enabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Same logic as UpdateOnStartEditing, run when the user picks another target layer, so the
    ''' polygon or polyline path follows the new layer.
    ''' </summary>
    Private Sub UpdateOnCurrentLayerChanged() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try
            m_boolean_Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
            If m_boolean_Enabled Then
                Dim pEditLayer As IEditLayers = CType(pEditor, IEditLayers)
                Dim pFeatureClass As IFeatureClass = pEditLayer.CurrentLayer.FeatureClass
                If pFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
                    bMultiSegment = False
                ElseIf pFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                    bMultiSegment = True
                End If
            End If
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub RefreshAfterDraw(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refreshing inside AfterDraw starts another draw, so sOpName is switched to a
            ' different table string to make the refresh happen only once.
            If sOpName = StringTable.GetString(94) Then
                pActiveView.Refresh()
                sOpName = StringTable.GetString(101)
            End If
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Caches the view objects that the other handlers use; the Catch with no body means a missing
    ''' current layer fails silently and only skips the shape-type update.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing

        pApp = CType(AppContext.MxApplication, IApplication)
        pMxDoc = CType(pApp.Document, IMxDocument)
        Try
            pActiveView = CType(pMxDoc.FocusMap, IActiveView)
            pDisplayTransform = pActiveView.ScreenDisplay.DisplayTransformation
            ' Hooks the focus map's draw events for RefreshAfterDraw.
            m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
            pDisplay = pActiveView.ScreenDisplay
            pStatusBar = pApp.StatusBar
            pSelCount = 0
            ' A newly activated tool has drawn no agent yet, so OnMouseMove must not erase one on
            ' its first call.
            bInitDone = False
            Dim pEditLayer As IEditLayers = CType(pEditor, IEditLayers)
            Dim pFeatureClass As IFeatureClass = pEditLayer.CurrentLayer.FeatureClass
            If pFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then
                bMultiSegment = False
            ElseIf pFeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon Then
                bMultiSegment = True
            End If
        Catch
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim sValueRequired As String
        sValueRequired = String.Empty
        Dim pModalString As New ComboPromptOptionsForm
        Dim pETModalForm As New CogoInputForm
        Dim pSelEnvNew As IEnvelope
        Dim pSelCenter As IPoint
        Try
            Dim dPieR As Double
            Dim dPieA As Double
            Dim dPieDir As Double
            ' The last cursor pixel position becomes a map point, and its envelope is given to the
            ' input forms.
            pSelCenter = pDisplayTransform.ToMapPoint(mX, mY)
            pSelEnvNew = pSelCenter.Envelope
            pSelEnvNew.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case Is = System.Windows.Forms.Keys.S
	                ' The old preview was built with the old parameters; clearing it and setting
	                ' bDrawing to False makes the next mouse move build a new one.
	                If Not pMoveGeometryFeedback Is Nothing Then
                        pMoveGeometryFeedback.ClearGeometry()
                        pActiveView.Refresh()
                        bDrawing = False
                    End If

                    dPieR = SettingsAccess.Settings.PieRadius
                    dPieA = SettingsAccess.Settings.PieAngle
                    dPieDir = SettingsAccess.Settings.PieDir
                    ' The form shows the stored radius, angle and direction and returns them as
                    ' one string; the three fields are read by splitting on the string-table
                    ' separator. If it returns fewer than three fields, the index throws and the
                    ' Catch reports it.
                    sValueRequired = pETModalForm.getModalResult(StringTable.GetString(82047), dPieR, dPieA, dPieDir, StringTable.GetString(16785), StringTable.GetString(82082), StringTable.GetString(15508), StringTable.GetString(6779), StringTable.GetString(6779), StringTable.GetString(6779), False, False, False, pSelEnvNew)
                    ' Field 0 is the radius; a non-numeric value stops the handler before anything
                    ' is saved.
                    If IsNumeric(Split(sValueRequired, StringTable.GetString(12021))(0)) Then
                        dPieR = CDbl(Split(sValueRequired, StringTable.GetString(12021))(0))
                    Else
                        MsgBox(StringTable.GetString(25775), MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    If IsNumeric(Split(sValueRequired, StringTable.GetString(12021))(1)) Then
                        Dim dAngleValue As Double = CDbl(Split(sValueRequired, StringTable.GetString(12021))(1))
                        ' An angle of 0 or less, or of 360 or more, only shows a warning; dPieA
                        ' keeps its stored value and the other fields are still saved. For
                        ' example, entering 360 leaves a stored 90 unchanged.
                        If dAngleValue <= 0 Or dAngleValue >= 360 Then
                            MsgBox(StringTable.GetString(82101), MsgBoxStyle.OkOnly)
                        Else
                            dPieA = dAngleValue
                        End If
                    Else
                        MsgBox(StringTable.GetString(25775), MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    If IsNumeric(Split(sValueRequired, StringTable.GetString(12021))(2)) Then
                        dPieDir = CDbl(Split(sValueRequired, StringTable.GetString(12021))(2))
                    Else
                        MsgBox(StringTable.GetString(25775), MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    ' Last range check before saving: radius must be positive, and angle and
                    ' direction must not be negative.
                    If dPieR <= 0 Or dPieA < 0 Or dPieDir < 0 Then
                        MsgBox(StringTable.GetString(82293), MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If

                    SettingsAccess.Settings.PieRadius = dPieR
                    SettingsAccess.Settings.PieAngle = dPieA
                    SettingsAccess.Settings.PieDir = dPieDir
                    ' Save persists the new values; OnMouseMove and OnMouseDown read them back
                    ' from Settings on every event.
                    SettingsAccess.Settings.Save()
                Case Is = System.Windows.Forms.Keys.A
                    ' For polygon layers the A key edits the priority passed to ET_AddPolygon; for
                    ' polyline layers it edits the action string that ConstructArcWork maps to an
                    ' operation.
                    If bMultiSegment = True Then
                        'Priority...
                        Dim iPriority As Short = SettingsAccess.Settings.Priority
                        ' The stored Short priority is shown through FormatPriority, and the reply
                        ' is turned back with ParsePriority.
                        Dim svalue As String = ArcObjectHelpers.FormatPriority(CStr(CInt(iPriority)))
                        sValueRequired = pModalString.getModalResult(StringTable.GetString(1997), StringTable.GetString(2020), svalue, pSelEnvNew, StringTable.GetString(2051))
                        ' An empty reply, such as a cancelled prompt, leaves the stored priority
                        ' unchanged, though Save still runs.
                        If Strings.Len(sValueRequired) > 0 Then
                            iPriority = CShort(ArcObjectHelpers.ParsePriority(sValueRequired))
                            SettingsAccess.Settings.Priority = iPriority
                        End If
                    Else
                        Dim svalue As String = SettingsAccess.Settings.Pl_PolygonAction
                        sValueRequired = pModalString.getModalResult(StringTable.GetString(79309), StringTable.GetString(1117), svalue, pSelEnvNew, StringTable.GetString(79348))
                        If Strings.Len(sValueRequired) > 0 Then SettingsAccess.Settings.Pl_PolygonAction = sValueRequired
                    End If
                    SettingsAccess.Settings.Save()
            End Select
        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(106), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim lCurrID As Long
        Dim bTrue_Arcs As Boolean
        Dim bWithArcs As Boolean
        Dim dPieA As Double
        Dim dPieDir As Double
        Dim dPieR As Double
        Dim pMxDoc As IMxDocument = Nothing

        Try
            dPieR = SettingsAccess.Settings.PieRadius
            dPieA = SettingsAccess.Settings.PieAngle
            dPieDir = SettingsAccess.Settings.PieDir
            ' Settings are checked on every click because they may have been edited outside the
            ' S-key prompt; here an angle of exactly 360 and a direction of 0 through 360 are
            ' accepted.
            If dPieR <= 0 Then
                MsgBox(StringTable.GetString(82382), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If dPieA <= 0 Or dPieA > 360 Then
                MsgBox(StringTable.GetString(82101), MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            If dPieDir < 0 Or dPieDir > 360 Then
                MsgBox(StringTable.GetString(82532), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            bWithArcs = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)
            Dim pPolygon As IPolygon
            ' The pie is centered on the snapped point left by the last OnMouseMove, not on the
            ' click's own X and Y.
            Dim pCenter As IPoint = m_Point
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            Dim pEditLayers As IEditLayers
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pMap As IMap = pMxDoc.FocusMap
            pEditLayers = CType(pEditor, IEditLayers)
            pFeatureLayer = pEditLayers.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            'Pie Segment...
            pPolygon = PolygonBuilder.ETCreatePieSegmentForFeatureClass(pFeatureClass, pCenter, dPieR, dPieA, dPieDir)

            ' A null polygon from the builder skips the edit without any message.
            If Not pPolygon Is Nothing Then bTrue_Arcs = ConstructArcWork(pPolygon)

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(82716) & lCurrID, MsgBoxStyle.OkOnly)
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the snap agent and the pie preview with the cursor; it is also where the preview is
    ''' created the first time, or again after it was dropped.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim dPieR As Double
        Dim dPieA As Double
        Dim dPieDir As Double

        Try

            mX = X : mY = Y
            ' Erases the agent drawn at the previous m_Point before drawing it at the new snapped
            ' point, so exactly one agent stays on screen.
            If bInitDone = True Then pEditor.InvertAgent(m_Point, 0)
            bInitDone = True
            m_Point = pDisplayTransform.ToMapPoint(X, Y)
            Call pSnapEnv.SnapPoint(m_Point)
            pEditor.InvertAgent(m_Point, 0)

            dPieR = SettingsAccess.Settings.PieRadius
            dPieA = SettingsAccess.Settings.PieAngle
            dPieDir = SettingsAccess.Settings.PieDir

            If bDrawing = False Then
                Dim pEnv As IEnvelope
                pEnv = pActiveView.Extent
                Dim pOriPnt As IPoint
                ' The preview pie is built around the upper-left corner of the visible extent, or
                ' around the cursor if no corner is returned, and that point becomes the feedback
                ' anchor.
                pOriPnt = GeometryTools.ETGetLeftUpperCornerFromEnvelop(pEnv)
                Dim pLeftPnt As IPoint
                pLeftPnt = pOriPnt
                If pLeftPnt Is Nothing Then pLeftPnt = m_Point

                'Pie Segment...
                Dim pPolygon As IPolygon
                pPolygon = PolygonBuilder.ETCreatePieSegmentAngleDir(pLeftPnt, dPieR, dPieA, dPieDir)
                If Not pPolygon Is Nothing Then
                    pMoveGeometryFeedback = New MoveGeometryFeedback
                    With pMoveGeometryFeedback
                        .Display = pDisplay
                        .AddGeometry(CType(pPolygon, IGeometry))
                        ' Start anchors the move at the pie's center; each later MoveTo(m_Point)
                        ' shifts the geometry by the offset from that anchor, which places the
                        ' preview center under the cursor.
                        .Start(pLeftPnt)
                        bDrawing = True
                        ' pActiveView was taken from FocusMap, so the cast to IMap succeeds; the
                        ' stored scale lets Refresh notice a zoom.
                        mdMapScale = CType(pActiveView, IMap).MapScale
                    End With
                End If
            Else
                If Not pMoveGeometryFeedback Is Nothing Then
                    ' On later moves the existing preview is only translated, so changes to
                    ' settings show only after the preview is rebuilt.
                    pMoveGeometryFeedback.MoveTo(m_Point)
                End If
            End If
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(82797), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    ''' <summary>
    ''' Redraws the agent and preview when ArcMap repaints; after a scale change the preview is
    ''' discarded instead, because its shape was sized at the old scale, and the next mouse move
    ''' rebuilds it.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        pEditor.InvertAgent(m_Point, hDC)
        If (Not pMoveGeometryFeedback Is Nothing) Then
            If mdMapScale <> CType(pActiveView, IMap).MapScale Then
                pMoveGeometryFeedback.ClearGeometry()
                pActiveView.Refresh()
                bDrawing = False
                pMoveGeometryFeedback = Nothing
            Else
                pMoveGeometryFeedback.Refresh(hDC)
            End If
        End If
    End Sub

    Public Overrides Sub OnDblClick()

    End Sub

    ''' <summary>
    ''' Stores the pie in the current edit layer inside one editor operation and returns the
    ''' helper's result, or False on any error.
    ''' </summary>
    Private Function ConstructArcWork(ByVal pPathLine As ICurve) As Boolean
        Dim bMultiSegmentByUser As Boolean
        Dim iPriority As Short
        Dim CurrID As Long
        Dim fillGapSize As Double
        Dim minSegmentLength As Double
        Dim meBoolOver As Boolean
        Dim lRet As Integer
        Dim pEditLayers As IEditLayers
        Dim pTargetFeatureClass As IFeatureClass
        Dim pTargetLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pTargetSpatialReference As ISpatialReference
        Dim pInvalidArea As IInvalidArea
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument = Nothing
        pMap = Nothing
        ' This default operation name stays in effect when the action string matches none of the
        ' cases.
        Dim sOperationName As String = StringTable.GetString(2122)

        Dim bOpStarted As Boolean = False
        Try
            Dim eAction As String
            Dim enableToChangeGeometryByArc As Boolean = SettingsAccess.Settings.True_Arcs
            If bMultiSegment = True Then
                iPriority = SettingsAccess.Settings.Priority
            Else
                eAction = SettingsAccess.Settings.Pl_PolygonAction
                ' Maps the polyline action setting to a multi-segment flag and an operation name;
                ' two cases reuse another case's name with the flag set to True, and with no match
                ' the flag stays False.
                Select Case eAction
                    Case StringTable.GetString(2122)
                        bMultiSegmentByUser = True
                        sOperationName = StringTable.GetString(2122)
                    Case StringTable.GetString(3029)
                        bMultiSegmentByUser = False
                        sOperationName = StringTable.GetString(3029)
                    Case StringTable.GetString(3040)
                        bMultiSegmentByUser = True
                        sOperationName = StringTable.GetString(3029)
                    Case StringTable.GetString(8948)
                        bMultiSegmentByUser = False
                        sOperationName = StringTable.GetString(8948)
                    Case StringTable.GetString(8959)
                        bMultiSegmentByUser = True
                        sOperationName = StringTable.GetString(8948)
                End Select
            End If
            fillGapSize = SettingsAccess.Settings.DenTol1
            minSegmentLength = SettingsAccess.Settings.DenTol2
            If (minSegmentLength = 0) And (fillGapSize = 0) Then
                minSegmentLength = 0.1 '1 dm
                fillGapSize = 0.1 '1 dm
            End If

            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pEditLayers = CType(pEditor, IEditLayers)
            pTargetLayer = pEditLayers.CurrentLayer
            pTargetFeatureClass = pTargetLayer.FeatureClass
            pGeoDataset = CType(pTargetLayer, IGeoDataset)
            pTargetSpatialReference = pGeoDataset.SpatialReference
            pInvalidArea = New InvalidArea

            ' The pie was built in map coordinates, so it is tagged with the map's spatial
            ' reference before being projected into the layer's.
            pPathLine.SpatialReference = pMap.SpatialReference
            pPathLine.Project(pTargetSpatialReference)
            Dim m_pTopologicalOperator As ITopologicalOperator2
            m_pTopologicalOperator = CType(pPathLine, ITopologicalOperator2)
            ' Clearing IsKnownSimple makes Simplify actually run rather than trust a flag on the
            ' geometry.
            m_pTopologicalOperator.IsKnownSimple = False
            m_pTopologicalOperator.Simplify()

            ' The count of target features found for the pie is passed on only to the polyline
            ' path.
            lRet = LayerUtilities.ET_GetFeatureCountByGeometry(pPathLine, pTargetFeatureClass, pTargetSpatialReference, StringTable.GetString(266))

            pEditor.StartOperation()
            ' bOpStarted makes sure the Catch aborts only an operation that was really started; a
            ' failure before StartOperation leaves the edit stack untouched.
            bOpStarted = True
            Dim bAddressOver As Boolean = SettingsAccess.Settings.AddressOver
            If bMultiSegment Then
                meBoolOver = PolygonEditor.ET_AddPolygon(pTargetLayer, CType(pPathLine, IPolygon), iPriority, pInvalidArea)
            Else
                meBoolOver = PolygonEditor.ET_PolygonAsPolyline(pTargetLayer, CType(pPathLine, IPolygon), pInvalidArea, lRet, bMultiSegmentByUser, sOperationName, bAddressOver)
            End If
            ' The whole store is one undoable step named from the string table.
            pEditor.StopOperation(StringTable.GetString(82860))
            bOpStarted = False

            TableWindowHelper.ET_RefreshTable(pTargetLayer)
            ' The editing helpers record the touched area in pInvalidArea; invalidating it redraws
            ' that area on the editor's display.
            pInvalidArea.Display = pEditor.Display
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriNoScreenCache))
        Catch ex As System.Exception
            If bOpStarted Then pEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(79746) & CurrID, MsgBoxStyle.OkOnly)
            meBoolOver = False
        Finally
            ' The document and map references are released in Finally so they are freed on both
            ' success and failure.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            pEditLayers = Nothing
            pTargetLayer = Nothing
            pGeoDataset = Nothing
            pTargetSpatialReference = Nothing
            pTargetFeatureClass = Nothing
            pInvalidArea = Nothing
        End Try
        Return meBoolOver
    End Function

End Class
End Namespace
