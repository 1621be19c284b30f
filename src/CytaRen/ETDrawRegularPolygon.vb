' Implements an ArcMap editor tool that previews a regular polygon under the cursor and, on a
' click, stores it in the current edit layer. The polygon parameters (side count, size, rotation
' angle, parameter type) live in shared settings: the S key edits them through a form, and
' OnMouseMove and OnMouseDown read them back on every call. OnCreate supplies the editor and snap
' environment, and OnClick must run before any mouse move because it caches the view, display
' transformation and screen display those handlers use. Each mouse move keeps a snapped map point
' and a move feedback. A mouse-down builds the final polygon at that point, and CopyPolygon writes
' it inside one edit operation, either as a polygon feature or as polylines depending on the
' layer's shape type.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry


Namespace CytaRen
<ComClass(ETDrawRegularPolygon.ClassId, ETDrawRegularPolygon.InterfaceId, ETDrawRegularPolygon.EventsId), _
 ProgId("CytaRen.ETDrawRegularPolygon")> _
Public NotInheritable Class ETDrawRegularPolygon
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "GUID and registration"
    Public Const ClassId As String = "a52d1c32-d908-493c-b42a-60c96dea6394"
    Public Const InterfaceId As String = "0e94e8ea-847e-46d0-b934-f6fe09b0763a"
    Public Const EventsId As String = "4c814052-956b-4e96-8cd0-9d2474f23b99"

    ''' <summary>
    ''' Runs during COM registration of the assembly, so the tool's GUID is added to the ArcMap
    ''' command category and the tool can be placed on toolbars.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        RegisterCategory(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        UnregisterCategory(registerType)
    End Sub

    ''' <summary>
    ''' Builds the category key by formatting a table string with the type's GUID.
    ''' UnregisterCategory uses the same format, so both calls address the same entry.
    ''' </summary>
    Private Shared Sub RegisterCategory(ByVal registerType As System.Type)
        Dim sCatID As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sCatID)
    End Sub

    Private Shared Sub UnregisterCategory(ByVal registerType As System.Type)
        Dim sCatID As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sCatID)
    End Sub

#End Region


    ''' <summary>
    ''' Editor taken from the application in OnCreate; it also serves as the edit-layer source and,
    ''' through a cast, as the snap environment.
    ''' </summary>
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Declared WithEvents so that assigning the editor in OnCreate wires up the start-editing and
    ''' sketch-finished handlers.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned the focus map in OnClick, which wires AfterDraw; before the first click no draw
    ''' events reach this tool.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Backs the Enabled property and is recomputed when editing starts and when a sketch finishes.
    ''' </summary>
    Private m_bEditing As Boolean
    ''' <summary>
    ''' Command state read by AfterDraw; when it matches one table value, it triggers one refresh
    ''' and is then switched to another value.
    ''' </summary>
    Private pCommand As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private mouse_X As Integer
    Private mouse_Y As Integer
    ''' <summary>
    ''' True once a preview feedback exists, so later mouse moves only move it instead of rebuilding
    ''' it.
    ''' </summary>
    Private m_bFeedbackStarted As Boolean
    ''' <summary>
    ''' This field and the point fields after it are not used by the code shown here.
    ''' </summary>
    Private m_pSnapPoint As IPoint
    Private m_pStatusBar As IStatusBar
    Private m_pClipEnvelope As IEnvelope
    Private m_lSelCount As Long
    Private m_pSnapEnvironment As ISnapEnvironment
    ''' <summary>
    ''' Last snapped map position of the cursor. It is the centre used by OnMouseDown and the point
    ''' drawn and erased with InvertAgent.
    ''' </summary>
    Private m_pMouseLocation As IPoint
    ''' <summary>
    ''' True when a snap agent is currently drawn at m_pMouseLocation and must be erased before a
    ''' new one is drawn.
    ''' </summary>
    Private preserveSnapPoint As Boolean
    ''' <summary>
    ''' True for polygon edit layers and False for polyline layers. Any other shape type leaves the
    ''' previous value, and that value decides between the two save paths in CopyPolygon.
    ''' </summary>
    Private m_bIsPolygonLayer As Boolean
    Private m_bIsGeodatabase As Boolean
    Private m_dTolerance As Double
    Private m_bIsSDE As Boolean
    Private m_pPoint0 As IPoint
    Private m_pPoint1 As IPoint
    Private m_pPoint2 As IPoint
    Private m_pMoveGeomFeedback As IMoveGeometryFeedback
    ''' <summary>
    ''' Map scale recorded when the preview was created; Refresh compares it with the current scale
    ''' to decide whether the preview is still valid.
    ''' </summary>
    Private m_XYScale As Double

    Public Sub New()
        MyBase.m_category = CogoTools.StringTable.GetString(71)
        MyBase.m_caption = CogoTools.StringTable.GetString(85670)
        MyBase.m_message = CogoTools.StringTable.GetString(85713)
        MyBase.m_toolTip = CogoTools.StringTable.GetString(85843)
        MyBase.m_name = CogoTools.StringTable.GetString(86037)
        MyBase.m_helpID = 1130
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
        ' Button image and the texts above all come from the shared resource and string tables.
        MyBase.m_bitmap = CogoTools.ToolImageResources.hex3

        'connect the cursor to a resource file
        Try
            ' The cursor is read from an embedded resource. If loading fails, the exception is
            ' swallowed and the base tool's default cursor stays in place.
            Dim filestr As New System.IO.MemoryStream(CogoTools.ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(filestr)
        Catch ex As System.Exception
        End Try
    End Sub

#Region "overridden class methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Call CogoTools.StringTables.Initialize()
            ' When this sum of table values is not 28, the tool disables itself and returns before
            ' it gets the editor or creates the mouse point.
            If (2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8) <> 28) Then
                m_enabled = False
                Exit Sub
            End If
            ' A Nothing hook skips all setup without disabling the tool; a hook that is not the
            ' ArcMap application disables it.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    CogoTools.AppContext.MxApplication = hook

                    'get a reference to the editor in order to test for edit mode later
                    m_pEditor = CogoTools.EditorAccess.GetEditor()
                    m_pEditorEvents = m_pEditor
                    ' Editing can already be under way when the tool is created, so the edit state
                    ' is checked here, because the start-editing event will not fire for that
                    ' session.
                    If m_pEditor.EditState = esriEditState.esriStateEditing Then
                        m_bEditing = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
                    End If

                    ' An initial point exists so that InvertAgent in Deactivate and Refresh has a
                    ' geometry before the first mouse move.
                    m_pMouseLocation = New ESRI.ArcGIS.Geometry.PointClass
                    m_pSnapEnvironment = m_pEditor

                Else
                    m_enabled = False
                End If
            End If
        Catch ex As System.Exception
            Dim resultMsgBox As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, CogoTools.StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Erases the snap agent and any preview so that nothing stays on screen after the user
    ''' switches tools. Clearing the flag and the feedback makes the next move build a fresh
    ''' preview.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        m_pEditor.InvertAgent(m_pMouseLocation, 0)

        If Not m_pMoveGeomFeedback Is Nothing Then
            m_pMoveGeomFeedback.ClearGeometry()
            m_pActiveView.Refresh()
            m_bFeedbackStarted = False
            m_pMoveGeomFeedback = Nothing

        End If

        Return True
    End Function

    ''' <summary>
    ''' Returning True marks the right click as handled, so ArcMap shows no context menu while this
    ''' tool is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEditing
        End Get
    End Property

    ''' <summary>
    ''' After each finished sketch, the tool re-checks whether the current edit layer is still valid
    ''' and refreshes the layer-type flag. Any failure disables the tool before the error message is
    ''' shown.
    ''' </summary>
    Private Sub m_pEditorEvents_OnSketchFinished() Handles m_pEditorEvents.OnSketchFinished
        Try
            m_bEditing = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
            If m_bEditing = True Then
                Dim pEditLayers As IEditLayers
                Dim pFeatLayer As IFeatureLayer
                Dim pFeatClass As IFeatureClass
                pEditLayers = m_pEditor
                pFeatClass = pEditLayers.CurrentLayer.FeatureClass
                ' Only the polyline and polygon cases change the flag; layers of other shape types
                ' leave it unchanged.
                Select Case pFeatClass.ShapeType
                    Case esriGeometryType.esriGeometryPolyline
                        m_bIsPolygonLayer = False
                    Case esriGeometryType.esriGeometryPolygon
                        m_bIsPolygonLayer = True
                End Select
            End If
        Catch ex As System.Exception
            m_bEditing = False
            Dim resultMsgBox As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492))
        End Try
    End Sub

    ''' <summary>
    ''' Same checks as after a sketch, run when an edit session opens. A failure here reports the
    ''' error but leaves m_bEditing as it was.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try

            m_bEditing = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)

            If m_bEditing = True Then
                Dim pEditLayers As IEditLayers
                Dim pFeatLayer As IFeatureLayer
                Dim pFeatClass As IFeatureClass
                pEditLayers = m_pEditor
                pFeatClass = pEditLayers.CurrentLayer.FeatureClass
                Select Case pFeatClass.ShapeType
                    Case esriGeometryType.esriGeometryPolyline
                        m_bIsPolygonLayer = False
                    Case esriGeometryType.esriGeometryPolygon
                        m_bIsPolygonLayer = True
                End Select
            End If

        Catch ex As System.Exception
            Dim resultMsgBox As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575))
        End Try

    End Sub

    ''' <summary>
    ''' Refreshing the view raises AfterDraw again, so switching pCommand right after the refresh
    ''' keeps the refresh from repeating on every draw.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As IDisplay, ByVal Phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            'clear sketch
            Select Case pCommand
                Case CogoTools.StringTable.GetString(94)
                    m_pActiveView.Refresh()
                    pCommand = CogoTools.StringTable.GetString(101)
            End Select

        Catch ex As System.Exception
            Dim resultMsgBox As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4644))
        End Try

    End Sub

    ''' <summary>
    ''' Caches the view objects that the mouse and key handlers depend on and subscribes to the
    ''' map's draw events. Errors are swallowed without a message, which can leave those fields
    ''' Nothing.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim m_pApp As IApplication = CogoTools.AppContext.MxApplication
        Dim m_pMxDoc As IMxDocument = m_pApp.Document
        Try
            m_pActiveView = m_pMxDoc.FocusMap
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = m_pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            m_pStatusBar = m_pApp.StatusBar

            ' A new activation starts with no drawn snap agent, so the first mouse move draws one
            ' without first erasing.
            m_lSelCount = 0
            preserveSnapPoint = False

            Dim pEditLayers As IEditLayers
            Dim pFeatLayer As IFeatureLayer
            Dim pFeatClass As IFeatureClass
            pEditLayers = m_pEditor
            pFeatClass = pEditLayers.CurrentLayer.FeatureClass
            Select Case pFeatClass.ShapeType
                Case esriGeometryType.esriGeometryPolyline
                    m_bIsPolygonLayer = False
                Case esriGeometryType.esriGeometryPolygon
                    m_bIsPolygonLayer = True
            End Select
        Catch
        Finally
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(m_pMxDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Both key actions show modal forms placed using the cursor position: S edits and saves the
    ''' polygon parameters, and A edits either the polygon priority or the polyline action,
    ''' depending on the layer type.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim cmdResult As String = String.Empty
        Dim m_pApp As New CogoTools.ComboPromptOptionsForm
        Dim frmET_POLYGON As New CogoTools.InputForm
        Try
            Dim refPt As IPoint
            Dim CalcExt As IEnvelope
            ' The envelope of the map point under the cursor, scaled by 1.1 about its centre, is
            ' passed to each prompt form.
            refPt = m_pDisplayTransformation.ToMapPoint(mouse_X, mouse_Y)
            CalcExt = refPt.Envelope

            CalcExt.Expand(1.1, 1.1, True)
            Select Case keyCode
                'S key: clear the preview and set the polygon parameters
                Case System.Windows.Forms.Keys.S
                    ' The current preview is cleared so that the next mouse move builds one from
                    ' the new settings. The feedback object itself is kept, but m_bFeedbackStarted
                    ' is reset.
                    If Not m_pMoveGeomFeedback Is Nothing Then
                        m_pMoveGeomFeedback.ClearGeometry()
                        m_pActiveView.Refresh()
                        m_bFeedbackStarted = False
                    End If
                    'PARAMETER VALUES
                    Dim sInput As String
                    Dim polySide As Integer
                    Dim polyAngle, polyRadius As Double
                    Dim myAngle As Double

                    polyRadius = CogoTools.SettingsAccess.Settings.regPgSize
                    polyAngle = CogoTools.SettingsAccess.Settings.regPgAngle
                    polySide = CogoTools.SettingsAccess.Settings.regPgSides
                    Dim partype As String
                    partype = CogoTools.SettingsAccess.Settings.regPgParType

                    With frmET_POLYGON
                        .Option1.Text = CogoTools.StringTable.GetString(85120)
                        .Option2.Text = CogoTools.StringTable.GetString(16832)
                        .Option3.Text = CogoTools.StringTable.GetString(85139)
                        .Option5.Visible = False
                        .Option4.Visible = False

                        .OptionGroup.Text = CogoTools.StringTable.GetString(85160)
                        ' Pre-selects the option button that matches the stored parameter type; an
                        ' unrecognised stored type selects Option2.
                        Select Case LCase(partype)
                            Case CogoTools.StringTable.GetString(17764)
                                .Option2.Checked = True
                            Case CogoTools.StringTable.GetString(17773)
                                .Option1.Checked = True
                            Case CogoTools.StringTable.GetString(17792)
                                .Option3.Checked = True
                            Case Else
                                .Option2.Checked = True
                        End Select
                    End With

                    ' The form returns its answers as one string; the fields are split on a table
                    ' separator, with sides, radius, angle and the chosen option at indexes 0 to
                    ' 3.
                    cmdResult = frmET_POLYGON.getModalResult(CogoTools.StringTable.GetString(82047), polySide, polyRadius, polyAngle, CogoTools.StringTable.GetString(85193), CogoTools.StringTable.GetString(85204), CogoTools.StringTable.GetString(15461), CogoTools.StringTable.GetString(9946), CogoTools.StringTable.GetString(6779), CogoTools.StringTable.GetString(6779), False, False, False, CalcExt)

                    ' A non-numeric side count aborts without saving, and so does a count below 3.
                    ' For example, 2 shows a message and leaves the settings unchanged.
                    If IsNumeric(Split(cmdResult, CogoTools.StringTable.GetString(12021))(0)) Then
                        polySide = CType(Split(cmdResult, CogoTools.StringTable.GetString(12021))(0), Integer)
                        Select Case polySide
                            Case Is >= 3
                            Case Else : MsgBox(CogoTools.StringTable.GetString(85213)) : Exit Sub
                        End Select
                    Else : MsgBox(CogoTools.StringTable.GetString(25775)) : Exit Sub
                    End If
                    If IsNumeric(Split(cmdResult, CogoTools.StringTable.GetString(12021))(1)) Then
                        polyRadius = CDbl(Split(cmdResult, CogoTools.StringTable.GetString(12021))(1))
                    Else : MsgBox(CogoTools.StringTable.GetString(25775)) : Exit Sub
                    End If
                    If IsNumeric(Split(cmdResult, CogoTools.StringTable.GetString(12021))(2)) Then
                        myAngle = CDbl(Split(cmdResult, CogoTools.StringTable.GetString(12021))(2))
                        ' An angle outside 0 to 360 only shows a message, and saving continues
                        ' with the previously stored angle. For example, entering 400 keeps the
                        ' stored 45.
                        If myAngle < 0 Or myAngle > 360 Then
                            MsgBox(CogoTools.StringTable.GetString(84015))
                        Else
                            polyAngle = myAngle
                        End If
                    Else : MsgBox(CogoTools.StringTable.GetString(25775)) : Exit Sub
                    End If
                    ' Rejects a zero or negative radius before anything is saved, so the settings
                    ' never hold a size that OnMouseDown would refuse.
                    If polyRadius <= 0 Or polyAngle < 0 Then
                        MsgBox(CogoTools.StringTable.GetString(82293))
                        Exit Sub
                    End If

                    sInput = Split(cmdResult, CogoTools.StringTable.GetString(12021))(3)
                    If Not LCase(partype) = CogoTools.StringTable.GetString(17764) And Not LCase(partype) = CogoTools.StringTable.GetString(17773) And Not LCase(partype) = CogoTools.StringTable.GetString(17792) Then
                        partype = CogoTools.StringTable.GetString(16832)
                    End If

                    ' The option chosen on the form decides the saved parameter type, and an
                    ' unmatched choice saves the same value as the second case. This replaces the
                    ' result of the normalisation just above.
                    Select Case sInput
                        Case CogoTools.StringTable.GetString(34314)
                            partype = CogoTools.StringTable.GetString(17773)
                        Case CogoTools.StringTable.GetString(34317)
                            partype = CogoTools.StringTable.GetString(17764)
                        Case CogoTools.StringTable.GetString(70160)
                            partype = CogoTools.StringTable.GetString(17792)
                        Case Else
                            partype = CogoTools.StringTable.GetString(17764)
                    End Select

                    ' All four values are written together and persisted at once, so OnMouseMove
                    ' and OnMouseDown pick them up on their next call.
                    CogoTools.SettingsAccess.Settings.regPgSize = polyRadius
                    CogoTools.SettingsAccess.Settings.regPgAngle = polyAngle
                    CogoTools.SettingsAccess.Settings.regPgSides = polySide
                    CogoTools.SettingsAccess.Settings.regPgParType = partype
                    CogoTools.SettingsAccess.Settings.Save()

                Case System.Windows.Forms.Keys.A

                    If m_bIsPolygonLayer Then
                        Dim numPriority As Short
                        Dim msgText As String
                        numPriority = CogoTools.SettingsAccess.Settings.Priority
                        msgText = CogoTools.ArcObjectHelpers.FormatPriority(numPriority)
                        ' The priority is shown formatted, and the returned text is parsed back
                        ' into a number; an empty answer leaves the stored priority unchanged.
                        cmdResult = m_pApp.getModalResult(CogoTools.StringTable.GetString(1997), CogoTools.StringTable.GetString(2020), msgText, CalcExt, CogoTools.StringTable.GetString(2051))
                        If Len(cmdResult) > 0 Then
                            numPriority = CType(CogoTools.ArcObjectHelpers.ParsePriority(cmdResult), Short)
                            CogoTools.SettingsAccess.Settings.Priority = numPriority
                        End If

                    Else
                        Dim msgText As String = CogoTools.SettingsAccess.Settings.Pl_PolygonAction
                        cmdResult = m_pApp.getModalResult(CogoTools.StringTable.GetString(79309), CogoTools.StringTable.GetString(1117), msgText, CalcExt, CogoTools.StringTable.GetString(79348))
                        ' An empty answer keeps the current polyline action; any other text is
                        ' stored as typed, and CopyPolygon matches it later.
                        If Len(cmdResult) <= 0 Then
                        Else
                            CogoTools.SettingsAccess.Settings.Pl_PolygonAction = cmdResult
                        End If
                    End If

                    CogoTools.SettingsAccess.Settings.Save()

            End Select

        Catch ex As System.Exception
            Dim resultMsgBox As MsgBoxResult = MsgBox(Err.Description & CogoTools.StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Validates the stored parameters again, because they may have been saved by other code. It
    ''' then builds the polygon for the current layer's feature class at the last snapped cursor
    ''' point and hands it to CopyPolygon.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim m_lSelCount As Long
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Try
            Dim vbInput As Boolean
            Dim blMessage As String
            Dim ptCenter As IPoint

            Dim polyRadius As Double = CogoTools.SettingsAccess.Settings.regPgSize
            Dim polyAngle As Double = CogoTools.SettingsAccess.Settings.regPgAngle
            Dim polySide As Integer = CogoTools.SettingsAccess.Settings.regPgSides
            Dim myMessage As String
            Dim partype As String
            partype = CogoTools.SettingsAccess.Settings.regPgParType

            ' Side counts below 3, a radius of zero or less, or an angle outside 0 to 360 each
            ' abort with a message before any geometry is made.
            Select Case polySide
                Case Is >= 3
                Case Else : MsgBox(CogoTools.StringTable.GetString(85260)) : Exit Sub
            End Select
            Select Case polyRadius
                Case Is <= 0 : MsgBox(CogoTools.StringTable.GetString(85414)) : Exit Sub
            End Select
            Select Case polyAngle
                Case Is < 0, Is > 360 : MsgBox(CogoTools.StringTable.GetString(84507)) : Exit Sub
            End Select

            vbInput = CogoTools.ArcObjectHelpers.ET_IsValidCurrEditSession(m_pEditor)
            ' Uses the point snapped in the last OnMouseMove, not the raw click coordinates, so
            ' the polygon centre follows snapping.
            ptCenter = m_pMouseLocation
            Dim pApp As IApplication = CogoTools.AppContext.MxApplication
            pMxDoc = pApp.Document
            Dim pMap As IMap = pMxDoc.FocusMap
            Dim pEditLayers As IEditLayers
            Dim pFeatLayer As IFeatureLayer
            Dim pFeatClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatRef As ISpatialReference

            pEditLayers = m_pEditor
            pFeatLayer = pEditLayers.CurrentLayer
            pFeatClass = pFeatLayer.FeatureClass

            'create the polygon using the library
            Dim pPolygon As IPolygon = CogoTools.PolygonBuilder.ETCreateRegularPolygonForFeatureClass(pFeatClass, ptCenter, polySide, polyRadius, partype, polyAngle)
            ' A Nothing result from the builder ends the click quietly, without an edit operation
            ' or a message.
            If pPolygon Is Nothing Then Exit Sub
            Call CopyPolygon(pPolygon)
        Catch
            Dim resultMsgBox As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(82716) & m_lSelCount)
        Finally
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the snap agent and the polygon preview in step with the cursor. Because InvertAgent
    ''' draws by inversion, drawing at the same point a second time erases it, which is why the old
    ''' agent is inverted before the new point is computed.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            mouse_X = X
            mouse_Y = Y
            If preserveSnapPoint = True Then
                m_pEditor.InvertAgent(m_pMouseLocation, 0)
            End If
            preserveSnapPoint = True

            m_pMouseLocation = m_pDisplayTransformation.ToMapPoint(X, Y)

            Dim snappedPoint As Boolean
            ' Snapping may move m_pMouseLocation onto nearby geometry; the returned flag is not
            ' used further here.
            snappedPoint = m_pSnapEnvironment.SnapPoint(m_pMouseLocation)
            m_pEditor.InvertAgent(m_pMouseLocation, 0)

            'PARAMETER VALUES
            Dim polyRadius As Double = CogoTools.SettingsAccess.Settings.regPgSize
            Dim polyAngle As Double = CogoTools.SettingsAccess.Settings.regPgAngle
            Dim polySide As Integer = CogoTools.SettingsAccess.Settings.regPgSides
            Dim partype As String
            partype = CogoTools.SettingsAccess.Settings.regPgParType
            ' The first move after a reset builds the preview around the centre of the visible
            ' extent, or around the cursor if no centre is returned. Later moves only translate
            ' it.
            If Not m_bFeedbackStarted Then

                Dim mapExtent As IEnvelope
                mapExtent = m_pActiveView.Extent
                Dim refPt As IPoint = CogoTools.GeometryTools.getCenterPoint(mapExtent)
                If Not refPt Is Nothing Then
                Else
                    'change to user selected pt 
                    refPt = m_pMouseLocation
                End If

                Dim returnPolygon As IPolygon = CogoTools.GeometryTools.ETCreateRegularPolygon(refPt, polySide, polyRadius, partype, polyAngle)
                If Not returnPolygon Is Nothing Then

                    m_pMoveGeomFeedback = New MoveGeometryFeedback
                    Dim m_pDisplayFeedback As IDisplayFeedback
                    m_pDisplayFeedback = m_pMoveGeomFeedback
                    m_pDisplayFeedback.Display = m_pScreenDisplay

                    m_pMoveGeomFeedback.AddGeometry(CType(returnPolygon, IGeometry))
                    ' Starting at refPt and later moving to the cursor shifts the preview by the
                    ' cursor's offset from refPt, so its centre follows the cursor.
                    m_pMoveGeomFeedback.Start(refPt)
                    m_bFeedbackStarted = True

                    ' The scale is recorded so that Refresh can tell when the view was zoomed
                    ' after the preview was built.
                    m_XYScale = CType(m_pActiveView, IMap).MapScale

                End If
            Else
                If Not m_pMoveGeomFeedback Is Nothing Then
                    m_pMoveGeomFeedback.MoveTo(m_pMouseLocation)
                End If
            End If

        Catch ex As System.Exception
            Dim resultMsgBox As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(82797))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

    ''' <summary>
    ''' Called on screen redraws. It redraws the snap agent and, while the scale is unchanged, the
    ''' preview; after a zoom the preview is discarded so that the next mouse move rebuilds it at
    ''' the current view.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        'Refresh the snap point marker
        m_pEditor.InvertAgent(m_pMouseLocation, hDC)

        'refresh polygon
        If Not m_pMoveGeomFeedback Is Nothing Then
            If m_XYScale = CType(m_pActiveView, IMap).MapScale Then
                m_pMoveGeomFeedback.Refresh(hDC)
            Else
                m_pMoveGeomFeedback.ClearGeometry()
                m_pActiveView.Refresh()
                m_bFeedbackStarted = False
                m_pMoveGeomFeedback = Nothing
            End If
        End If

    End Sub
#End Region

    Public Overrides Sub OnDblClick()

    End Sub

#Region "Nested methods"
    'add the regular polygon to the current edit layer
    Private Function CopyPolygon(ByVal pPolygon As IPolygon) As Boolean

        Dim m_lSelCount As Long
        Dim vbPriority As Short
        Dim vbArcs As Boolean
        Dim pDensify As IPolygon4
        Dim pPolyline As IPolyline
        Dim nzTolerance As Double
        Dim nzDistance As Double
        Dim pMsg As String
        Dim pEditLayers As IEditLayers
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim vbOpt As String
        Dim vbAddress As Boolean
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim pSpatRef As ISpatialReference
        Dim IsKnownSimple As ITopologicalOperator2
        Dim ID As Integer
        Dim bIsPolygon As Boolean
        Dim pnCoincident As Boolean


        pMsg = CogoTools.StringTable.GetString(2122)
        Dim bOpStarted As Boolean = False
        Try
            vbArcs = CogoTools.SettingsAccess.Settings.True_Arcs
            If m_bIsPolygonLayer Then
                vbPriority = CogoTools.SettingsAccess.Settings.Priority
            Else
                vbOpt = CogoTools.SettingsAccess.Settings.Pl_PolygonAction
                ' For polyline layers, the stored action selects the message text and an address
                ' flag. For example, the third and fifth cases keep the message of the case before
                ' them but set the flag to True. An unmatched action leaves the flag False and the
                ' default message.
                Select Case vbOpt
                    Case CogoTools.StringTable.GetString(2122)
                        vbAddress = True
                        pMsg = CogoTools.StringTable.GetString(2122)
                    Case CogoTools.StringTable.GetString(3029)
                        vbAddress = False
                        pMsg = CogoTools.StringTable.GetString(3029)
                    Case CogoTools.StringTable.GetString(3040)
                        vbAddress = True
                        pMsg = CogoTools.StringTable.GetString(3029)
                    Case CogoTools.StringTable.GetString(8948)
                        vbAddress = False
                        pMsg = CogoTools.StringTable.GetString(8948)
                    Case CogoTools.StringTable.GetString(8959)
                        vbAddress = True
                        pMsg = CogoTools.StringTable.GetString(8948)
                End Select
            End If
            nzTolerance = CogoTools.SettingsAccess.Settings.DenTol1
            nzDistance = CogoTools.SettingsAccess.Settings.DenTol2
            ' When both density settings are zero, both are replaced by 0.1.
            If nzDistance = 0 And nzTolerance = 0 Then
                nzDistance = 0.1 : nzTolerance = 0.1
            Else

            End If
            Dim pApp As IApplication = CogoTools.AppContext.MxApplication

            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            pEditLayers = m_pEditor
            pFeatLayer = pEditLayers.CurrentLayer
            pFeatClass = pFeatLayer.FeatureClass
            pGeoDataset = pFeatLayer
            pSpatRef = pGeoDataset.SpatialReference
            pInvalidArea = New InvalidArea
            ' The builder's polygon is tagged with the map's spatial reference before projecting,
            ' so Project has a source to convert from into the layer's reference.
            pPolygon.SpatialReference = pMap.SpatialReference
            pPolygon.Project(pSpatRef)

            IsKnownSimple = pPolygon
            ' Marking the geometry as not known simple forces Simplify to actually run before the
            ' polygon is counted and stored.
            IsKnownSimple.IsKnownSimple = False
            IsKnownSimple.Simplify()
            ' The feature count for this geometry is passed to the polyline path.
            ID = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(pPolygon, pFeatClass, pSpatRef, CogoTools.StringTable.GetString(266))

            ' bOpStarted is set only after StartOperation succeeds, so the Catch block aborts only
            ' an operation that is really open.
            Call m_pEditor.StartOperation()
            bOpStarted = True
            bIsPolygon = CogoTools.SettingsAccess.Settings.AddressOver
            If m_bIsPolygonLayer Then
                ' Polygon layers store one polygon using the stored priority, while polyline
                ' layers receive the outline through the polyline helper, together with the action
                ' flag, message and AddressOver setting.
                CopyPolygon = CogoTools.PolygonEditor.ET_AddPolygon(pFeatLayer, pPolygon, vbPriority, pInvalidArea)
            Else
                CopyPolygon = CogoTools.PolygonEditor.ET_PolygonAsPolyline(pFeatLayer, pPolygon, pInvalidArea, ID, vbAddress, pMsg, bIsPolygon)
            End If
            Call m_pEditor.StopOperation(CogoTools.StringTable.GetString(85560))
            bOpStarted = False
            Call CogoTools.TableWindowHelper.ET_RefreshTable(pFeatLayer)
            pInvalidArea.Display = m_pEditor.Display
            ' The invalid area collected by the helpers is redrawn on the editor's display; -2 is
            ' the library value for all screen caches.
            pInvalidArea.Invalidate(CShort(-2))

        Catch
            If bOpStarted Then m_pEditor.AbortOperation()
            Dim resultMsgBox As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(85607) & m_lSelCount)
            CopyPolygon = False
        Finally
            ' Releases the document and map on every path, success or failure; the local interface
            ' variables are cleared in the same block.
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)
            pEditLayers = Nothing
            pFeatLayer = Nothing
            pGeoDataset = Nothing
            pSpatRef = Nothing
            pFeatClass = Nothing
            pInvalidArea = Nothing

        End Try
    End Function
#End Region


End Class
End Namespace
