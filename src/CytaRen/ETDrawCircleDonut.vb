Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports CogoTools
Imports CytaRen.GlobalFunctions

Namespace CytaRen
''' <summary>
''' Editing tool that stores a ring-shaped polygon (an outer circle and an inner circle DonutWidth
''' smaller) in the current edit layer, either as a polygon feature or as boundary lines on a
''' polyline layer.
''' </summary>
<ComClass(ETDrawCircleDonut.ClassId, ETDrawCircleDonut.InterfaceId, ETDrawCircleDonut.EventsId)> _
<ProgId("CytaRen.ETDrawCircleDonut")> _
Public NotInheritable Class ETDrawCircleDonut
    Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "a39cbde7-16b8-4b7d-a298-deda57b7c55f"
    Public Const InterfaceId As String = "2dd5fb0a-e195-4586-b6d2-7237f8adde65"
    Public Const EventsId As String = "670da0dd-0688-4bdd-a1c3-b5e907443df8"
#End Region

    Private pEditor As ESRI.ArcGIS.Editor.IEditor

    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    Private m_CurrentLayerSelected As Boolean
    Private m_LayerChanged As String

    Private m_pActiveView As IActiveView
    Private m_DisplayTransform As IDisplayTransformation
    Private m_screendisplay As IScreenDisplay
    ''' <summary>
    ''' Last cursor position in pixels; the key prompts use it to find the map point under the
    ''' cursor.
    ''' </summary>
    Private mX, mY As Int32
    Private mEditing As Boolean
    Private m_pCircleFeedback As INewCircleFeedback
    Private m_StartPoint As IPoint
    Private m_statusBar As IStatusBar
    Private m_pEnv As IEnvelope
    Private m_Insert As Long
    Private snapenv As ISnapEnvironment
    Private m_Point As IPoint
    Private m_AgentDrawn As Boolean
    Private IsPolygonLayer As Boolean
    Private DonutSelected As Boolean
    Private DefinedRadius As Double
    Private DefineDonutSize As Boolean
    Private DonutCenterPoint As IPoint
    Private m_pMovePoint As IPoint
    Private DonutWidth As Double
    Private m_moveselection As IMoveGeometryFeedback
    Private moveselectionscale As Double

#Region "Class Constructor"
    Public Sub New()
        MyBase.New()

        m_category = glApp
        m_caption = glETDrawCircle
        m_message = glETDrawCircleMessage
        m_toolTip = glETDrawCircleToolTip
        m_name = glEDPrefix & "GTLinearDonut"
        m_helpID = 1016
        m_helpFile = AppContext.HelpFilePath
        ' Get the bitmap displayed on the button.
        m_bitmap = ToolImageResources.circle_donut1
        ' A cursor that fails to load is ignored, and the tool runs with the default cursor.
        Try
            Dim oStream As New IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New Cursor(oStream)

        Catch
            'If there were problems with the cursor, an exception will
            '   be thrown, but ArcMap can handle the error.
        End Try
    End Sub
#End Region

#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(glKeyFormat, registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(glKeyFormat, registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

#Region "Overridden Class Methods"

    Private ReadOnly Property m_Editor() As ESRI.ArcGIS.Editor.Editor
        Get
            Return m_pEditorEvents
        End Get
    End Property

    Private ReadOnly Property m_Map() As ESRI.ArcGIS.Carto.Map
        Get
            Return m_pActiveViewEvents
        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Call StringTables.Initialize()

            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = hook

                    pEditor = EditorAccess.getEditor()
                    m_pEditorEvents = pEditor

                    If pEditor.EditState = esriEditState.esriStateEditing Then
                        m_CurrentLayerSelected = LayerUtilities.IsValidEditLayer(GT_LAYERS) Or LayerUtilities.IsValidEditLayer(glAnno_point, False, False)
                    End If

                    m_Point = New Point
                    snapenv = pEditor

                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception

            Dim Response As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, glApp)

        End Try

    End Sub

    Public Overrides Function Deactivate() As Boolean

        ' Erases the XOR snap marker left by the last mouse move so it does not remain on screen
        ' after the tool is switched.
        pEditor.InvertAgent(m_Point, 0)

        If Not m_moveselection Is Nothing Then
            m_moveselection.ClearGeometry()
            m_pActiveView.Refresh()
            mEditing = False
            m_moveselection = Nothing
        End If

        Deactivate = True

    End Function

    ''' <summary>
    ''' Returning True marks the right-click as handled, so no context menu appears while the tool
    ''' is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Int32, ByVal Y As Int32) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' The tool is enabled only while a supported edit layer was found selected.
            Return m_CurrentLayerSelected
        End Get
    End Property

    Private Sub checkEditEnvironment() Handles m_pEditorEvents.OnStartEditing
        Try

            m_CurrentLayerSelected = LayerUtilities.IsValidEditLayer(GT_LAYERS) Or LayerUtilities.IsValidEditLayer(glAnno_point, False, False)

            If m_CurrentLayerSelected Then
                Dim pEditlayers As IEditLayers = pEditor
                Dim pFeatureClass As IFeatureClass
                pFeatureClass = pEditlayers.CurrentLayer.FeatureClass

                ' Any shape type other than polyline or polygon leaves IsPolygonLayer at its
                ' previous value.
                If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    IsPolygonLayer = False
                ElseIf pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    IsPolygonLayer = True
                End If
            End If

        Catch
            m_CurrentLayerSelected = False
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
                                                    Err.Description & ControlChars.NewLine & _
                                                    "Module:" & Err.Source & ControlChars.NewLine & _
                                                    "Procedure: ETDrawCircleDonut.checkEditEnvironment")
        End Try
    End Sub

    Private Sub updateEditEnvironment() Handles m_pEditorEvents.OnStopEditing
        Try

            m_CurrentLayerSelected = LayerUtilities.IsValidEditLayer(GT_LAYERS) Or LayerUtilities.IsValidEditLayer(glAnno_point, False, False)

            If m_CurrentLayerSelected Then
                Dim pEditlayers As IEditLayers = pEditor
                Dim pFeatureClass As IFeatureClass
                pFeatureClass = pEditlayers.CurrentLayer.FeatureClass

                If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    IsPolygonLayer = False
                ElseIf pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    IsPolygonLayer = True
                End If
            End If

        Catch
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
                                                    Err.Description & ControlChars.NewLine & _
                                                    "Module:" & Err.Source & ControlChars.NewLine & _
                                                    "Procedure: ETDrawCircleDonut.updateEditEnvironment")
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' The refresh raises another draw, so the flag is cleared to stop it from refreshing
            ' again and again.
            If m_LayerChanged = "Changed" Then
                m_pActiveView.Refresh()
                m_LayerChanged = ""
            End If

        Catch
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
            Err.Description & ControlChars.NewLine & _
            "Module:" & Err.Source & ControlChars.NewLine & _
            "Procedure: ETDrawCircleDonut.m_pActiveViewEvents_AfterDraw")
        End Try
    End Sub

    Public Overrides Sub OnClick()

        Dim pApplication As IApplication = AppContext.MxApplication
        Dim pMxDocument As IMxDocument = pApplication.Document

        Try
            m_pActiveView = pMxDocument.FocusMap
            m_DisplayTransform = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = pMxDocument.FocusMap
            m_screendisplay = m_pActiveView.ScreenDisplay
            m_statusBar = pApplication.StatusBar
            m_Insert = 0
            m_AgentDrawn = False

            Dim pEditlayers As IEditLayers = pEditor
            Dim pFeatureClass As IFeatureClass
            pFeatureClass = pEditlayers.CurrentLayer.FeatureClass

            If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                IsPolygonLayer = False
            ElseIf pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                IsPolygonLayer = True
            End If

        Catch
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)

        End Try

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Int32, ByVal shift As Int32)
        Dim Msg As String = String.Empty

        Dim GetOption As New ComboPromptOptionsForm
        Dim GetNumVar As New NumericPromptForm
        Dim GetDM As New InputDialog2 ' This is a form with two textboxes to enter two values
        Dim pPoint As IPoint
        Dim pEnv As IEnvelope

        Try
            ' Any key release first removes the moving preview, so the modal prompts below do not
            ' leave XOR graphics behind.
            If Not m_moveselection Is Nothing Then
                m_moveselection.ClearGeometry()
                m_pActiveView.Refresh()
                mEditing = False
                m_moveselection = Nothing
            End If

            pPoint = m_DisplayTransform.ToMapPoint(mX, mY)
            pEnv = pPoint.Envelope
            pEnv.Expand(1.1, 1.1, True)

            Select Case keyCode

                Case Keys.S

                    Dim density1 As Double = SettingsAccess.Settings.DenTol1
                    Dim density2 As Double = SettingsAccess.Settings.DenTol2

                    Msg = GetDM.getModalResult("Enter Densification Distance 1 / 2, e.g. 3/2.5", _
                                               CStr(density1), CStr(density2), "/", _
                                               "Densify Influence Radius Points", _
                                               glNull, glNull, False, False, pEnv)

                    ' The dialog result is read as two values separated by "/". If it holds no
                    ' "/", the index 1 lookup throws and the outer Catch reports it.
                    If IsNumeric(Split(Msg, "/")(0)) Then
                        density1 = CDbl(Split(Msg, "/")(0))
                    Else
                        Dim Response As MsgBoxResult = MsgBox(glInvalidNumChar)
                        Exit Sub
                    End If

                    If IsNumeric(Split(Msg, "/")(1)) Then
                        density2 = CDbl(Split(Msg, "/")(1))
                    Else
                        Dim Response As MsgBoxResult = MsgBox(glInvalidNumChar)
                        Exit Sub
                    End If

                    ' The first tolerance must be positive; the second may be zero.
                    If density1 <= 0.0 Or density2 < 0.0 Then
                        Dim Response As MsgBoxResult = MsgBox(glComplexEnviromentError)
                        Exit Sub
                    End If

                    SettingsAccess.Settings.DenTol1 = density1
                    SettingsAccess.Settings.DenTol2 = density2

                    SettingsAccess.Settings.Save()

                Case Keys.R
                    DonutSelected = True

                    m_statusBar.Message(0) = "Select Center of Donuts as the will have same center"

                    ' The entered value is stored before it is checked. A value of zero or less
                    ' stays in DefinedRadius, and mouse clicks in R mode then do nothing until a
                    ' positive radius is set.
                    DefinedRadius = GetNumVar.getModalResult("Enter the Radius for all new circles ", _
                                                         FormatNumber(DefinedRadius, 3), glNull, False, pEnv)
                    If DefinedRadius <= 0 Then
                        Dim Response As MsgBoxResult = MsgBox(GTEERadiusNeedamt)
                        Exit Sub
                    End If
                    ' When a centre was already typed with C, the ring is drawn right away with
                    ' the new radius.
                    If DefineDonutSize = True Then

                        Dim oConstructArc As IConstructCircularArc = New CircularArc
                        oConstructArc.ConstructCircle(DonutCenterPoint, DefinedRadius, False)
                        Dim pArc As ICircularArc = oConstructArc
                        Dim bDrawn As Boolean = DrawDonuts(pArc)
                        DefineDonutSize = False
                    End If

                Case Keys.D
                    DonutSelected = False

                    m_statusBar.Message(0) = "Fixed donut radius cleared"

                Case Keys.A

                    Dim MsgStr As String
                    If IsPolygonLayer = True Then

                        Dim z As Short = SettingsAccess.Settings.Priority
                        MsgStr = ArcObjectHelpers.FormatPriority(CStr(z))
                        Msg = GetOption.getModalResult("ETGeoWizards can be used to set a common priority for multiple features.", _
                        "Please choose the PRIORITY setting carefully as this ranking will be used instead of the ranking " & _
                        "that may be assigned to each feature in the attribute data when running the different generalization operations. ", _
                        MsgStr, pEnv, "Set Priorities for Features.")
                        If Len(Msg) > 0 Then
                            ' CShort throws for values outside -32768 to 32767; the outer Catch
                            ' reports it, and the stored priority is left unchanged.
                            z = CShort(ArcObjectHelpers.ParsePriority(Msg))
                            SettingsAccess.Settings.Priority = z

                        End If
                    Else

                        MsgStr = SettingsAccess.Settings.Pl_PolygonAction
                        Msg = GetOption.getModalResult("Active Tool will be applied ", _
                                    "The following action should take place when drawing or editing db features ", _
                                    MsgStr, pEnv, "Perform with this polygon type.")
                        If Len(Msg) > 0 Then
                            SettingsAccess.Settings.Pl_PolygonAction = Msg
                        End If

                    End If

                    SettingsAccess.Settings.Save()

                Case Keys.C

                    pPoint = AppContext.MxApplication.Display.DisplayTransformation.ToMapPoint(mX, mY)
                    pEnv = pPoint.Envelope
                    pEnv.Expand(1.1, 1.1, True)

                    Msg = GetDM.getModalResult("Type new coordinates for radius center", _
                                        FormatNumber(pPoint.X, 5), FormatNumber(pPoint.Y, 5), _
                                        "X", "Y", glNull, glNull, True, True, pEnv)

                    If Len(Msg) > 0 Then
                        Dim X As Double
                        Dim Y As Double
                        ' Both parts must be numeric before any is converted. On failure the typed
                        ' centre is dropped, so the next click uses the cursor.
                        If Not IsNumeric(Split(Msg, "/")(0)) Or Not IsNumeric(Split(Msg, "/")(1)) Then
                            Dim Response As MsgBoxResult = MsgBox(glInvalidNumChar)
                            DefineDonutSize = False
                            Exit Sub
                        End If
                        X = CDbl(Split(Msg, "/")(0))
                        Y = CDbl(Split(Msg, "/")(1))
                        pPoint = New Point
                        pPoint.PutCoords(X, Y)
                        DonutCenterPoint = pPoint
                        GraphicsDrawing.drawPnt(pPoint, System.Drawing.Color.Red)
                        DefineDonutSize = True
                    Else
                        Dim Response As MsgBoxResult = MsgBox(GTEECordiantesNeed)
                        DefineDonutSize = False
                        Exit Sub
                    End If

                    If DefineDonutSize = True Then
                        If DonutSelected = True Then
                            If DefinedRadius > 0 Then
                                Dim oConstructArc As IConstructCircularArc = New CircularArc
                                oConstructArc.ConstructCircle(DonutCenterPoint, DefinedRadius, False)
                                Dim pArc As ICircularArc = oConstructArc
                                Dim bDrawn As Boolean = DrawDonuts(pArc)
                                ' A typed centre is used for one ring only.
                                DefineDonutSize = False
                                Exit Sub
                            End If
                        End If
                    End If

                Case Keys.W

                    ' DonutWidth is later subtracted from the outer radius, so it acts as the ring
                    ' width.
                    Dim n As Double = GetNumVar.getModalResult("Setting Donut Inside Radius", _
                        FormatNumber(DonutWidth, 10), glNull, False, pEnv)

                    If n <= 0 Then
                        Dim Response As MsgBoxResult = MsgBox(GTEERadiusNeedamt)
                        ' Zero width makes DrawDonuts warn and keep only the outer circle.
                        DonutWidth = 0
                        Exit Sub
                    Else
                        DonutWidth = n

                    End If


            End Select
        Catch ex As Exception
            Dim Response As MsgBoxResult = MsgBox(Err.Description & glError)
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Int32, ByVal shift As Int32)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Int32, ByVal Shift As Int32, ByVal X As Int32, ByVal Y As Int32)

        Dim OID As Long
        Dim EditState As Boolean
        Dim pPoint As IPoint
        Dim pEnvelope As IEnvelope

        Try

            EditState = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            m_pCircleFeedback = New NewCircleFeedback
            m_pCircleFeedback.Display = pEditor.Display
            m_pMovePoint = m_Point
            ' A centre typed with C replaces the cursor point for this click.
            If DefineDonutSize = True Then
                m_pMovePoint = DonutCenterPoint
            End If
            ' With a fixed radius the ring is stored on the click itself and no rubber-band circle
            ' is started; clearing the feedback keeps mouse move and mouse up from acting on it.
            If DonutSelected Then
                If DefinedRadius > 0 Then
                    ' OID values mark how far the click got and are shown in the error message.
                    OID = 1
                    Dim pCircleFeedback As IConstructCircularArc
                    pCircleFeedback = New CircularArc
                    pCircleFeedback.ConstructCircle(m_pMovePoint, DefinedRadius, False)
                    OID = 2
                    Dim pArc As ICircularArc = pCircleFeedback
                    Dim InsertArc As Boolean = DrawDonuts(pArc)
                    OID = 3
                    m_pCircleFeedback = Nothing
                    OID = 4
                End If

            Else
                ' Otherwise the rubber-band circle starts here; mouse move stretches it and mouse
                ' up stores it.
                m_pCircleFeedback.Start(m_pMovePoint)
            End If

            OID = 5

        Catch
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
                                            Err.Description & ControlChars.NewLine & _
                                            "Module:" & Err.Source & ControlChars.NewLine & _
                                            "Procedure: ETDrawCircleDonut.OnMouseDown, OID:" & OID)
        Finally
            pPoint = Nothing
            pEnvelope = Nothing

        End Try


    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Int32, ByVal Shift As Int32, ByVal X As Int32, ByVal Y As Int32)

        Dim pLine As ILine

        Try

            mX = X
            mY = Y

            ' InvertAgent draws with XOR, so drawing again at the previous point erases the old
            ' marker before the new one is drawn.
            If m_AgentDrawn Then
                pEditor.InvertAgent(m_Point, 0)
            End If

            m_AgentDrawn = True

            m_Point = m_DisplayTransform.ToMapPoint(X, Y)

            ' SnapPoint moves m_Point in place when a snap target is found; the returned flag is
            ' not needed.
            Dim pSnapped As Boolean = snapenv.SnapPoint(m_Point)

            pEditor.InvertAgent(m_Point, 0)

            If Not m_pCircleFeedback Is Nothing Then
                m_pCircleFeedback.MoveTo(m_Point)

                If Not m_statusBar Is Nothing Then

                    pLine = New Line
                    pLine.PutCoords(m_pMovePoint, m_Point)

                    m_statusBar.Message(0) = "Draw Object expanded: " & FormatNumber(pLine.Length, 10)

                    ' The dragged distance also overwrites DefinedRadius, so the last rubber-band
                    ' radius becomes the fixed radius once R mode is on.
                    DefinedRadius = pLine.Length

                End If
            End If

            ' In fixed-radius mode a preview ring is built once, at the centre of the visible
            ' extent (or the cursor if none), and then only moved with the cursor until mEditing
            ' is cleared.
            If DonutSelected = True Then
                If Not mEditing Then
                    Dim pEnv As IEnvelope = m_pActiveView.Extent

                    Dim ShowDensifyCenterPoint As IPoint = GeometryTools.getCenterPoint(pEnv)
                    If ShowDensifyCenterPoint Is Nothing Then
                        ShowDensifyCenterPoint = m_Point
                    End If

                    Dim newPoly As IPolygon = GeometryBuilder.drawCircle(ShowDensifyCenterPoint, DefinedRadius, DonutWidth)
                    If newPoly IsNot Nothing Then
                        m_moveselection = New MoveGeometryFeedback
                        With m_moveselection
                            .Display = m_screendisplay
                            .AddGeometry(newPoly)
                            .Start(ShowDensifyCenterPoint)
                            mEditing = True
                            ' The scale is recorded so Refresh can drop the preview after a zoom;
                            ' the next mouse move rebuilds it.
                            moveselectionscale = CType(m_pActiveView, IMap).MapScale
                        End With
                    End If
                Else
                    If Not m_moveselection Is Nothing Then
                        m_moveselection.MoveTo(m_Point)
                    End If
                End If

            End If


        Catch
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
                                            Err.Description & ControlChars.NewLine & _
                                            "Module:" & Err.Source & ControlChars.NewLine & _
                                            "Procedure: ETDrawCircleDonut.OnMouseMove")
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Int32, ByVal Shift As Int32, ByVal X As Int32, ByVal Y As Int32)

        Dim OID As Long
        Dim pCircleFeedbackArc As ICircularArc
        Dim boolInsertArc As Boolean

        Try

            If Not m_pCircleFeedback Is Nothing Then

                m_pCircleFeedback.MoveTo(m_Point)
                ' Stop may return no arc, in which case nothing is stored.
                pCircleFeedbackArc = m_pCircleFeedback.Stop
                If Not pCircleFeedbackArc Is Nothing Then
                    boolInsertArc = DrawDonuts(pCircleFeedbackArc)
                End If
                m_pCircleFeedback = Nothing
            End If
            ' Cleared after every release so a typed centre never carries over to the next drag.
            DefineDonutSize = False

        Catch
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
                                            Err.Description & ControlChars.NewLine & _
                                            "Module:" & Err.Source & ControlChars.NewLine & _
                                            "Procedure: ETDrawCircleDonut.OnMouseUp, OID:" & OID)
        Finally
            m_pCircleFeedback = Nothing
            pCircleFeedbackArc = Nothing

        End Try


    End Sub

    Public Overrides Sub Refresh(ByVal hDC As Int32)

        ' Redraws the snap marker into the repainted device context so the XOR pair stays
        ' balanced.
        pEditor.InvertAgent(m_Point, hDC)
        If Not m_moveselection Is Nothing Then
            ' Any scale change discards the preview and forces a full redraw instead of repainting
            ' it.
            If moveselectionscale <> CType(m_pActiveView, IMap).MapScale Then
                m_moveselection.ClearGeometry()
                m_pActiveView.Refresh()
                mEditing = False
                m_moveselection = Nothing
                Exit Sub
            End If
            m_moveselection.Refresh(hDC)
        End If

    End Sub

    Public Overrides Sub OnDblClick()

    End Sub

#End Region

    Private Function DrawDonuts(ByVal pArc As ICircularArc) As Boolean

        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim idx As Integer
        Dim pSRef As ISpatialReference
        Dim pGeom As IGeometryCollection
        Dim pRingSegs As ISegmentCollection
        Dim pPolyCurve As IPolycurve2
        Dim pPolygon As IPolygon
        Dim pSegColl As ISegmentCollection
        Dim pSeg As ISegment
        Dim pFClass As IFeatureClass
        Dim OID As Long
        Dim pFeatureLayer As IFeatureLayer
        Dim pEditLayers As IEditLayers
        Dim pGeoDataset As IGeoDataset

        Dim TrueArcs As Boolean

        Dim DensPts As Boolean

        Dim bAddPolygonState As Boolean
        Dim dblPriority As Short
        Dim strActionMessage As String = glPl_PolygonBoundary
        Dim strPolygonAction As String

        Dim bOpStarted As Boolean = False
        Try

            TrueArcs = SettingsAccess.Settings.True_Arcs

            If IsPolygonLayer = True Then
                dblPriority = SettingsAccess.Settings.Priority
            Else
                strPolygonAction = SettingsAccess.Settings.Pl_PolygonAction
                ' A PolygonAction value that matches no case leaves bAddPolygonState False and the
                ' message at the boundary default. 1to1 reports the area message and 2to1 reports
                ' the 2to2 message.
                Select Case strPolygonAction

                    Case glPl_PolygonBoundary
                        bAddPolygonState = True
                        strActionMessage = glPl_PolygonBoundary
                    Case glPl_PolygonArea
                        bAddPolygonState = False
                        strActionMessage = glPl_PolygonArea
                    Case glPl_Polygon_1to1
                        bAddPolygonState = True
                        strActionMessage = glPl_PolygonArea
                    Case glPl_Polygon_2to2
                        bAddPolygonState = False
                        strActionMessage = glPl_Polygon_2to2
                    Case glPl_Polygon_2to1
                        bAddPolygonState = True
                        strActionMessage = glPl_Polygon_2to2
                End Select
            End If

            Dim density1, density2 As Double

            density1 = SettingsAccess.Settings.DenTol1
            density2 = SettingsAccess.Settings.DenTol2

            ' Both tolerances at zero would leave Densify without a usable limit, so 0.1 is used
            ' for each; the stored settings are not changed.
            If density2 = 0.0 And density1 = 0.0 Then
                density2 = 0.1
                density1 = 0.1
            End If

            OID = 2
            Dim DonutCenter As IPoint = pArc.CenterPoint
            Dim RadDonut As Double = pArc.Radius
            OID = 21


            Dim pApplication As IApplication = AppContext.MxApplication
            pMxDoc = CType(pApplication.Document, IMxDocument)
            pMap = pMxDoc.FocusMap

            pEditLayers = pEditor
            pFeatureLayer = pEditLayers.CurrentLayer

            OID = 24
            pFClass = pFeatureLayer.FeatureClass

            pGeoDataset = pFeatureLayer
            OID = 25
            pSRef = pGeoDataset.SpatialReference

            pSeg = pArc
            OID = 3
            ' The first ring is the outer circle; the inner ring is added after it only when the
            ' width checks pass.
            pGeom = New Polygon
            pRingSegs = New Ring
            pRingSegs.AddSegment(pSeg)
            pGeom.AddGeometry(pRingSegs)

            DensPts = True
            If DonutWidth = 0 Then
                MsgBox("Need to set both Outside radius and Donut Inside radius value, first set Outside Radius" & vbNewLine & vbNewLine & _
                  "This will have a zero(0) area and will NOT be drawn ")
                DensPts = False
            End If
            ' An inner radius of zero or less cannot form a hole, so only the outer ring is kept.
            ' Both this warning and the one above can appear for the same click.
            If RadDonut <= DonutWidth Then
                MsgBox("Donut Inside radius need to be smaller than Outside radius")
                DensPts = False

            End If

            If DensPts = True Then
                Dim pCircleOff As IConstructCircularArc
                pCircleOff = New CircularArc
                ' The inner ring is the outer radius minus DonutWidth. Example: outer 10, width 3
                ' gives an inner ring of radius 7.
                pCircleOff.ConstructCircle(DonutCenter, RadDonut - DonutWidth, False)
                pSeg = pCircleOff
                pRingSegs = New Ring
                pRingSegs.AddSegment(pSeg)
                pGeom.AddGeometry(pRingSegs)
            End If

            pPolyCurve = pGeom


            pInvalidArea = New InvalidArea
            ' True arcs are kept only when the layer type reads as point and True_Arcs is set; in
            ' every other case the curves are densified into straight segments.
            If LayerUtilities.GetGeometryTypeName(pFClass) = "esriGeometryPoint" Then
                If TrueArcs = True Then
                    DensPts = False
                Else
                    DensPts = True
                End If
            Else
                DensPts = True
            End If

            If DensPts = True Then
                ' Densify takes a maximum segment length (density1) and a maximum deviation
                ' (density2). Example: a ring of outer radius 10 with density1 = 3 has a
                ' circumference of about 62.8, giving at least 21 straight segments on that ring.
                pPolyCurve.Densify(density1, density2)
                If pPolyCurve Is Nothing Then
                    Return False
                End If
            End If

            ' The arc was built in map coordinates, so the map's spatial reference is assigned
            ' first; Project needs a known source reference to convert into the layer's one.
            pPolyCurve.SpatialReference = pMap.SpatialReference
            pPolyCurve.Project(pSRef)

            pPolygon = pPolyCurve

            Dim pTopoOp As ITopologicalOperator2
            pTopoOp = pPolygon
            ' Resetting IsKnownSimple makes Simplify really process the projected two-ring shape
            ' instead of trusting a cached simple flag.
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()

            ' The field index is looked up before the operation starts, using the shape already in
            ' the layer's spatial reference.
            idx = LayerUtilities.ET_GetFeatureCountByGeometry(pPolygon, pFClass, pSRef, glCartoICat)
            ' The add routine and the table refresh run inside one edit operation, so a ring is
            ' undone in one step.
            pEditor.StartOperation()
            bOpStarted = True
            Dim changeOptions As Boolean = SettingsAccess.Settings.AddressOver

            If IsPolygonLayer = True Then
                DrawDonuts = PolygonEditor.ET_AddPolygon(pFeatureLayer, pPolygon, dblPriority, pInvalidArea)
            Else
                DrawDonuts = PolygonEditor.ET_PolygonAsPolyline(pFeatureLayer, pPolygon, pInvalidArea, idx, bAddPolygonState, strActionMessage, changeOptions)
            End If

            pEditor.StopOperation(glETDrawCircleMessage)
            bOpStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatureLayer)

            pInvalidArea.Display = pEditor.Display
            ' -2 is esriAllScreenCaches, so every screen cache is redrawn over the area collected
            ' by the add routines.
            pInvalidArea.Invalidate(-2)

        Catch
            If bOpStarted Then pEditor.AbortOperation()
            Dim Response As MsgBoxResult = MsgBox("Error Number:" & Err.Number & ControlChars.NewLine & _
                                            Err.Description & ControlChars.NewLine & _
                                            "Module:" & Err.Source & ControlChars.NewLine & _
                                            "Procedure: ETDrawCircleDonut.DrawDonuts, OID:" & OID)
            DrawDonuts = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)


            pEditLayers = Nothing
            pFeatureLayer = Nothing
            pGeoDataset = Nothing
            pSRef = Nothing
            pFClass = Nothing
            pInvalidArea = Nothing
            pSeg = Nothing
            pSegColl = Nothing
            pPolyCurve = Nothing
        End Try

    End Function


End Class

End Namespace
