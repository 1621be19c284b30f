' Places a rectangle of the width, height, insertion mode and angle stored in the shared settings
' as a new feature in the current ArcMap edit layer, at the snapped cursor position, after showing
' a moving preview of it. OnCreate binds the editor and its snap environment, OnClick caches the
' focus map's display objects, OnMouseMove snaps the cursor and drags a MoveGeometryFeedback
' preview, and OnMouseDown builds the polygon and hands it to ET_AddPolygon, which projects it and
' writes it inside one edit operation. The settings are edited through key presses in OnKeyUp and
' read again on every move and click. Editor events keep the enabled state and the
' polygon-versus-polyline choice in step with the current edit layer.
Imports System.Runtime.InteropServices

Namespace CytaRen
''' <summary>
''' Summary description for ETDrawRectangle.
''' </summary>
<ComClass(ETDrawRectangle.ClassId, ETDrawRectangle.InterfaceId, ETDrawRectangle.EventsId), _
 ProgId("CytaRen.ETDrawRectangle")> _
Public NotInheritable Class ETDrawRectangle
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These GUIDs provide the COM identity for this class
    ' and its COM interfaces.
    Public Const ClassId As String = "29a6001f-5593-4dd3-ab4f-615c5f2aa05b"
    Public Const InterfaceId As String = "aeb0d1b8-ca9a-4576-a499-f8f04e9aef51"
    Public Const EventsId As String = "f8498c53-e650-4847-a646-fdc75f3b6bd3"
#End Region

#Region "COM Registration Function(s)"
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

    ''' <summary>
    ''' Builds the category key by formatting string-table entry 1 with the class GUID and registers
    ''' it under the ArcMap commands category; ArcGISCategoryUnregistration must build the identical
    ''' key so that removal matches.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim MxCommandCATID As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(MxCommandCATID)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim MxCommandCATID As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(MxCommandCATID)
    End Sub
#End Region

#Region "Private objects"
    ''' <summary>
    ''' Nothing until OnCreate sees an IMxApplication hook, so every handler that uses the editor
    ''' depends on OnCreate having run with one. It is also cast to IEditLayers and ISnapEnvironment
    ''' elsewhere.
    ''' </summary>
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Set in OnClick from the focus map so that AfterDraw events are received; until the tool is
    ''' clicked no draw events arrive here.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Backs the Enabled property; it stays False until an edit session is running at creation or
    ''' an editor event finds a valid edit layer.
    ''' </summary>
    Private m_EnableID As Boolean
    Private m_SnapHot As String
    Private m_pActiveView As ESRI.ArcGIS.Carto.IActiveView
    Private m_pDisplayTransformation As ESRI.ArcGIS.Display.IDisplayTransformation
    Private m_pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Last mouse position in window pixels, recorded by OnMouseMove; OnKeyUp converts it back to a
    ''' map point to place its dialogs.
    ''' </summary>
    Private m_windowx As Integer, m_windowy As Integer
    ''' <summary>
    ''' False means the next OnMouseMove must build a new preview; True means it only moves the
    ''' existing one. Deactivate, OnKeyUp and a scale change in Refresh set it back to False.
    ''' </summary>
    Private m_redraw As Boolean
    Private m_mapPoint As ESRI.ArcGIS.Geometry.IPoint
    Private m_StatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
    Private m_rectEnv As ESRI.ArcGIS.Geometry.IEnvelope
    Private m_DblClkHook As Long
    Private m_snapEnvironment As ESRI.ArcGIS.Editor.ISnapEnvironment
    Private m_snapPoint As ESRI.ArcGIS.Geometry.IPoint 'The snapped or digitized point
    ''' <summary>
    ''' True once an agent has been drawn at m_snapPoint, so OnMouseMove knows to invert it away
    ''' before drawing the next one.
    ''' </summary>
    Private m_snapped As Boolean
    ''' <summary>
    ''' True when the current layer holds polygons and False for polylines; it picks the prompt in
    ''' OnKeyUp and the write path in ET_AddPolygon. Other shape types leave the previous value in
    ''' place.
    ''' </summary>
    Private m_bCreateTrueArc As Boolean
    Private m_bIsCircle As Boolean
    Private m_PauschBogenMultiplikator As Double
    Private m_bSquare As Boolean
    Private m_pStartPoint As ESRI.ArcGIS.Geometry.IPoint
    Private m_pEndPoint As ESRI.ArcGIS.Geometry.IPoint
    Private m_pInPoint As ESRI.ArcGIS.Geometry.IPoint
    Private m_pMoveGeometryFeedback As ESRI.ArcGIS.Display.IMoveGeometryFeedback
    ''' <summary>
    ''' Map scale at the moment the preview was built; Refresh compares it with the current scale
    ''' and drops the preview when they differ, so the next move rebuilds it.
    ''' </summary>
    Dim dtstored As Double
#End Region

#Region "Class constructor"
    Public Sub New()
        MyBase.New()

        MyBase.m_category = CogoTools.StringTable.GetString(71)       'localizable text
        MyBase.m_caption = CogoTools.StringTable.GetString(30937)     'localizable text
        MyBase.m_message = CogoTools.StringTable.GetString(84771)
        MyBase.m_toolTip = CogoTools.StringTable.GetString(84907)     'localizable text
        MyBase.m_name = CogoTools.StringTable.GetString(85089)        'unique id, non-localizable
        MyBase.m_helpID = 1140
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
        MyBase.m_bitmap = CogoTools.ToolImageResources.rect1

        ' The cursor is read from an embedded resource; if the bytes cannot be turned into a
        ' cursor the error is only traced and m_cursor stays unset.
        Try
            Dim ms As New System.IO.MemoryStream(CogoTools.ToolImageResources.CROSS02)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            CogoTools.StringTables.Initialize()

            ' If this sum of IntTableA entries is not 28 the tool disables itself and returns
            ' before binding the editor, leaving m_pEditor and the snap objects Nothing.
            If 2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            ' A Nothing hook skips all setup without disabling the tool.
            If Not hook Is Nothing Then

                'Verify hook is a valid Application object so that calling
                'code need not litter the code by checking itself.
                If (TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication) Then
                    CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    Me.m_pEditor = CogoTools.EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    ' The layer check runs here only if editing is already under way; otherwise
                    ' m_EnableID stays False until an editor event recomputes it.
                    If m_pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then

                        ' VB's Or evaluates both layer checks even when the first already passes.
                        m_EnableID = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)

                    End If

                    ' Gives Deactivate and Refresh a point to invert the agent at even before the
                    ' first mouse move.
                    m_snapPoint = New ESRI.ArcGIS.Geometry.Point

                    m_snapEnvironment = CType(Me.m_pEditor, ESRI.ArcGIS.Editor.ISnapEnvironment)

                Else
                    m_enabled = False
                End If
            End If
        Catch ex As System.Exception
            ' Any setup failure shows the error text titled with the category string; fields keep
            ' whatever setup had assigned before the failure.
            Dim X As MsgBoxResult = MsgBox(Err.Description, , CogoTools.StringTable.GetString(71))
        End Try

    End Sub

    ''' <summary>
    ''' Erases the agent drawn by the last OnMouseMove by inverting it once more, then clears the
    ''' preview and forces a redraw so no outline stays on the map.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Me.m_pEditor.InvertAgent(Me.m_snapPoint, CInt(0))

        'delete the rubberband in the map
        If Not m_pMoveGeometryFeedback Is Nothing Then

            m_pMoveGeometryFeedback.ClearGeometry()
            m_pActiveView.Refresh()
            m_redraw = False
            m_pMoveGeometryFeedback = Nothing

        End If

        Return True

    End Function

    ''' <summary>
    ''' Returning True tells ArcMap the tool handled the right click, so no context menu appears.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Reports m_EnableID, so only the layer checks in OnCreate and the two editor event handlers
    ''' decide whether the tool is enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return Me.m_EnableID
        End Get
    End Property

    ''' <summary>
    ''' Runs when the edit task changes: rechecks the edit layer and, for polyline or polygon
    ''' layers, refreshes m_bCreateTrueArc. A failure disables the tool before showing the error.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCurrentTaskChanged() Handles m_pEditorEvents.OnCurrentTaskChanged

        Try
            m_EnableID = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
            If m_EnableID Then

                Dim FeatureLayer As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
                With FeatureLayer.CurrentLayer.FeatureClass
                    Select Case .ShapeType
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                            m_bCreateTrueArc = False
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                            m_bCreateTrueArc = True
                    End Select
                End With

            End If

        Catch ex As System.Exception
            m_EnableID = False
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492))
        End Try

    End Sub
    ''' <summary>
    ''' Same recheck as OnCurrentTaskChanged after a layer switch, except that an error leaves
    ''' m_EnableID as it stood before the failing step.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCurrentLayerChanged() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try
            m_EnableID = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024)) Or CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1992), False, False)
            If m_EnableID Then

                Dim FeatureLayer As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
                With FeatureLayer.CurrentLayer.FeatureClass
                    Select Case .ShapeType
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                            m_bCreateTrueArc = False
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                            m_bCreateTrueArc = True
                    End Select
                End With

            End If

        Catch ex As System.Exception
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575))

        End Try

    End Sub
    ''' <summary>
    ''' Refreshes the view once when m_SnapHot holds string-table entry 94 and then switches it to
    ''' entry 101, so the draw that Refresh causes does not refresh yet again.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal pDisplay As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try

            If m_SnapHot = CogoTools.StringTable.GetString(94) Then
                Me.m_pActiveView.Refresh()
                m_SnapHot = CogoTools.StringTable.GetString(101)
            End If
        Catch ex As System.Exception
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4644))
        End Try
    End Sub

    ''' <summary>
    ''' Caches the focus map as the active view, its display transformation and screen display, and
    ''' subscribes to its draw events; OnMouseMove, OnKeyUp and Refresh use these, so the tool must
    ''' be clicked before they run.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)

        ' Errors are swallowed silently, so a missing current layer leaves the view fields set but
        ' m_bCreateTrueArc unchanged.
        Try

            m_pActiveView = pMxDoc.FocusMap

            Me.m_pDisplayTransformation = Me.m_pActiveView.ScreenDisplay.DisplayTransformation
            Me.m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)

            Me.m_pScreenDisplay = Me.m_pActiveView.ScreenDisplay
            m_StatusBar = pApp.StatusBar
            m_DblClkHook = 0

            m_snapped = False

            Dim p_FeatureLayer As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
            With p_FeatureLayer.CurrentLayer.FeatureClass
                Select Case .ShapeType
                    Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                        m_bCreateTrueArc = False
                    Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                        m_bCreateTrueArc = True
                End Select
            End With
        Catch

        Finally
            ' Only the document reference is released; the map it handed out stays held in
            ' m_pActiveView and m_pActiveViewEvents.
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try


    End Sub

    ''' <summary>
    ''' Handles two key codes: 83 opens the rectangle dialog for width, height, angle and insertion
    ''' mode, and 65 opens a single-choice prompt whose subject depends on m_bCreateTrueArc. Both
    ''' dialogs are placed using the map point under the last mouse position, and accepted values go
    ''' into the shared settings and are saved, so the next OnMouseMove and OnMouseDown use them.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pOptionsForm As CogoTools.ComboPromptOptionsForm
        Dim pInputForm As CogoTools.InputForm
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim strResult As String = String.Empty
        pOptionsForm = New CogoTools.ComboPromptOptionsForm
        pInputForm = New CogoTools.InputForm

        Try
            ' m_windowx and m_windowy come from OnMouseMove; before any move both are 0, the
            ' window's top-left pixel.
            pPoint = m_pDisplayTransformation.ToMapPoint(m_windowx, m_windowy)
            pEnvelope = pPoint.Envelope
            pEnvelope.Expand(1.1, 1.1, True)

            Dim strValue As String
            Dim dblArc As Double, dblAngle As Double, dblHeight As Double, dblWidth As Double
            Dim strInsertion As String, strAction As String
            Dim iPriority As Short

            If keyCode = 83 Then
                ' The preview was built for the old size, so it is cleared and m_redraw reset; the
                ' next mouse move rebuilds it from the new settings.
                If Not m_pMoveGeometryFeedback Is Nothing Then
                    m_pMoveGeometryFeedback.ClearGeometry()
                    m_pActiveView.Refresh()
                    m_redraw = False
                End If

                dblWidth = CogoTools.SettingsAccess.Settings.rectWidth
                dblHeight = CogoTools.SettingsAccess.Settings.rectHeight
                strAction = CogoTools.SettingsAccess.Settings.rectInsertion
                dblArc = CogoTools.SettingsAccess.Settings.rectAngle

                pInputForm.Option1.Text = CogoTools.StringTable.GetString(17914)
                pInputForm.Option2.Text = CogoTools.StringTable.GetString(17919)
                pInputForm.Option3.Text = CogoTools.StringTable.GetString(83945)
                pInputForm.Option5.Text = CogoTools.StringTable.GetString(17924)
                pInputForm.Option4.Text = CogoTools.StringTable.GetString(17909)
                pInputForm.OptionGroup.Text = CogoTools.StringTable.GetString(83958)

                ' Preselects the radio button whose label matches the stored insertion code in
                ' upper case; any other stored value selects Option3.
                Select Case UCase(strAction)
                    Case CogoTools.StringTable.GetString(17914)
                        pInputForm.Option1.Checked = True
                    Case CogoTools.StringTable.GetString(17919)
                        pInputForm.Option2.Checked = True
                    Case CogoTools.StringTable.GetString(17909)
                        pInputForm.Option4.Checked = True
                    Case CogoTools.StringTable.GetString(17924)
                        pInputForm.Option5.Checked = True
                    Case Else
                        pInputForm.Option3.Checked = True
                End Select

                ' The result is one string whose fields are joined by separator entry 12021:
                ' width, height, angle and the chosen insertion label, in that order.
                strResult = pInputForm.getModalResult(CogoTools.StringTable.GetString(82047), CStr(dblWidth), CStr(dblHeight), CStr(dblArc), CogoTools.StringTable.GetString(83991), CogoTools.StringTable.GetString(84002), CogoTools.StringTable.GetString(15461), CogoTools.StringTable.GetString(6779), CogoTools.StringTable.GetString(6779), CogoTools.StringTable.GetString(6779), False, False, False, pEnvelope)

                ' A cancelled or empty result splits into a single empty field, which IsNumeric
                ' rejects, so the method exits here without saving. A result with fewer fields
                ' than are read raises an index error that the Catch reports.
                If IsNumeric(Split(strResult, CogoTools.StringTable.GetString(12021))(0)) Then
                    dblWidth = CDbl(Split(strResult, CogoTools.StringTable.GetString(12021))(0))
                Else
                    MsgBox(CogoTools.StringTable.GetString(25775))
                    Exit Sub
                End If

                If IsNumeric(Split(strResult, CogoTools.StringTable.GetString(12021))(1)) Then
                    dblHeight = CDbl(Split(strResult, CogoTools.StringTable.GetString(12021))(1))
                Else
                    MsgBox(CogoTools.StringTable.GetString(25775))
                    Exit Sub
                End If

                If IsNumeric(Split(strResult, CogoTools.StringTable.GetString(12021))(2)) Then
                    dblAngle = CDbl(Split(strResult, CogoTools.StringTable.GetString(12021))(2))
                    ' An angle outside 0 to 360 only warns: the stored angle is kept and the other
                    ' values are still saved. Entering 400, for example, shows the message and
                    ' dblArc keeps its previous setting.
                    If dblAngle < 0 Or dblAngle > 360 Then
                        MsgBox(CogoTools.StringTable.GetString(84015))
                    Else
                        dblArc = dblAngle
                    End If
                Else
                    MsgBox(CogoTools.StringTable.GetString(25775))
                    Exit Sub
                End If

                ' Width must be positive but height may be 0 here; OnMouseDown refuses to place a
                ' rectangle whose stored height is 0 or less.
                If dblWidth <= 0 Or dblHeight < 0 Then
                    MsgBox(CogoTools.StringTable.GetString(82293))
                    Exit Sub
                End If

                strInsertion = Split(strResult, CogoTools.StringTable.GetString(12021))(3)
                ' Maps the label returned by the dialog back to the insertion code kept in
                ' settings; an unknown label stores the same code as Option3, the default
                ' preselection.
                Select Case strInsertion
                    Case CogoTools.StringTable.GetString(34314)
                        strAction = CogoTools.StringTable.GetString(17914)
                    Case CogoTools.StringTable.GetString(34317)
                        strAction = CogoTools.StringTable.GetString(17919)
                    Case CogoTools.StringTable.GetString(70160)
                        strAction = CogoTools.StringTable.GetString(83945)
                    Case CogoTools.StringTable.GetString(70175)
                        strAction = CogoTools.StringTable.GetString(17909)
                    Case CogoTools.StringTable.GetString(70154)
                        strAction = CogoTools.StringTable.GetString(17924)
                    Case Else
                        strAction = CogoTools.StringTable.GetString(83945)
                End Select

                ' Settings are written only after every check above has passed, and Save persists
                ' them at once.
                CogoTools.SettingsAccess.Settings.rectWidth = dblWidth
                CogoTools.SettingsAccess.Settings.rectHeight = dblHeight
                CogoTools.SettingsAccess.Settings.rectInsertion = strAction
                CogoTools.SettingsAccess.Settings.rectAngle = dblArc
                CogoTools.SettingsAccess.Settings.Save()

            ElseIf keyCode = 65 Then
                ' Polygon layers are prompted for the priority, formatted for display and parsed
                ' back to a Short; polyline layers are prompted for Pl_PolygonAction, which
                ' ET_AddPolygon later turns into its write options.
                If m_bCreateTrueArc Then
                    iPriority = CogoTools.SettingsAccess.Settings.Priority
                    strValue = CogoTools.ArcObjectHelpers.FormatPriority(CStr(iPriority))
                    strResult = pOptionsForm.getModalResult(CogoTools.StringTable.GetString(1997), CogoTools.StringTable.GetString(2020), strValue, pEnvelope, CogoTools.StringTable.GetString(2051))
                    ' An empty answer leaves the stored value as it was, though Save still runs
                    ' below.
                    If Len(strResult) > 0 Then
                        iPriority = CShort(CogoTools.ArcObjectHelpers.ParsePriority(strResult))
                        CogoTools.SettingsAccess.Settings.Priority = iPriority
                    End If
                Else
                    strValue = CogoTools.SettingsAccess.Settings.Pl_PolygonAction
                    strResult = pOptionsForm.getModalResult(CogoTools.StringTable.GetString(79309), CogoTools.StringTable.GetString(1117), strValue, pEnvelope, CogoTools.StringTable.GetString(79348))
                    If Len(strResult) > 0 Then CogoTools.SettingsAccess.Settings.Pl_PolygonAction = strResult
                End If
                CogoTools.SettingsAccess.Settings.Save()
            End If

        Catch ex As System.Exception
            MsgBox(Err.Description & CogoTools.StringTable.GetString(106))
        End Try

    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Places the rectangle at m_snapPoint, the snapped position from the last mouse move, not at X
    ''' and Y, and any mouse button triggers it. The stored width, height and angle are checked
    ''' first; a size of 0 or less or an angle outside 0 to 360 stops with a message before anything
    ''' is built.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim RecordErr As Long
        Dim bDidAdd As Boolean, bResult As Boolean
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing

        Try
            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint 'current point
            Dim dblX As Double = CogoTools.SettingsAccess.Settings.rectWidth
            Dim dblHeight As Double = CogoTools.SettingsAccess.Settings.rectHeight
            Dim dblArc As Double 'value of angle
            Dim strAction As String = CogoTools.SettingsAccess.Settings.rectInsertion
            dblArc = CogoTools.SettingsAccess.Settings.rectAngle

            If dblX <= 0 Then
                Dim XC As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(84209), , Nothing)
                Exit Sub
            End If

            If dblHeight <= 0 Then
                Dim C As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(84357), , Nothing)
                Exit Sub
            End If

            If dblArc < 0 Or dblArc > 360 Then
                MsgBox(CogoTools.StringTable.GetString(84507), Nothing, Nothing)
                Exit Sub
            End If

            bResult = CogoTools.ArcObjectHelpers.ET_IsValidCurrEditSession(m_pEditor)
            pPoint = m_snapPoint
            Dim pApp As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication
            pMxDoc = pApp.Document
            Dim pMap As ESRI.ArcGIS.Carto.IMap = pMxDoc.FocusMap()

            Dim pEd As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
            Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer = pEd.CurrentLayer
            Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = pFLayer.FeatureClass

            Dim pPolygon As ESRI.ArcGIS.Geometry.IPolygon
            ' Builds the rectangle for the current layer's feature class from the same settings
            ' the preview used; how each insertion code positions it is decided inside
            ' PolygonBuilder.
            pPolygon = CogoTools.PolygonBuilder.ETCreateRectangleForFeatureClass(pFClass, pPoint, dblX, dblHeight, strAction, dblArc)

            ' If ETCreateRectangleForFeatureClass returns Nothing, nothing is added and no message is shown.
            If Not pPolygon Is Nothing Then
                ' ET_AddPolygon shows its own error messages, so nothing more is reported here.
                bDidAdd = ET_AddPolygon(pPolygon)
            End If

            Exit Sub

        Catch
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(82716) & RecordErr)

            Exit Sub
        Finally
            ' Runs on every path, including the early Exit Sub, so the document reference is
            ' always released.
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)

        End Try

    End Sub

    ''' <summary>
    ''' Each move erases the previous snap agent, snaps the new cursor position through the editor's
    ''' snap environment, draws the agent there, then keeps the rectangle preview under the cursor.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_windowx = X
            m_windowy = Y

            ' InvertAgent toggles the agent, so drawing it twice at the same point removes it;
            ' m_snapped skips the erase on the very first move, when nothing has been drawn yet.
            If m_snapped Then
                Me.m_pEditor.InvertAgent(Me.m_snapPoint, CInt(0))
            End If

            m_snapped = True

            m_snapPoint = m_pDisplayTransformation.ToMapPoint(X, Y)

            Dim bDidSnap As Boolean
            ' SnapPoint updates m_snapPoint in place when a snap is found; otherwise the raw map
            ' point from ToMapPoint is kept.
            bDidSnap = m_snapEnvironment.SnapPoint(m_snapPoint)

            Me.m_pEditor.InvertAgent(Me.m_snapPoint, CInt(0))
            Dim dblX As Double = CogoTools.SettingsAccess.Settings.rectWidth
            Dim dblHeight As Double = CogoTools.SettingsAccess.Settings.rectHeight
            Dim dblArc As Double 'value of angle
            Dim strAction As String = CogoTools.SettingsAccess.Settings.rectInsertion
            dblArc = CogoTools.SettingsAccess.Settings.rectAngle

            ' The first move after a reset builds the preview at a point taken from the current
            ' view extent, falling back to the cursor point, and starts the feedback there; later
            ' moves only translate it so that this anchor follows the snapped cursor.
            If m_redraw = False Then

                Dim envActive As ESRI.ArcGIS.Geometry.IEnvelope = m_pActiveView.Extent
                Dim pInPoint As ESRI.ArcGIS.Geometry.IPoint = CogoTools.GeometryTools.getCenterPoint(envActive)
                If pInPoint Is Nothing Then pInPoint = m_snapPoint

                ' The preview comes from GeometryTools.ETCreateRectangle, while OnMouseDown builds the feature
                ' with PolygonBuilder.ETCreateRectangleForFeatureClass from the same settings. Keep both in step if the preview
                ' is to match what gets placed.
                Dim pPol As ESRI.ArcGIS.Geometry.IPolygon = CogoTools.GeometryTools.ETCreateRectangle(pInPoint, dblX, dblHeight, strAction, dblArc)
                If Not pPol Is Nothing Then
                    m_pMoveGeometryFeedback = New ESRI.ArcGIS.Display.MoveGeometryFeedback
                    With m_pMoveGeometryFeedback
                        .Display = m_pScreenDisplay
                    End With
                    m_pMoveGeometryFeedback.AddGeometry(pPol)
                    m_pMoveGeometryFeedback.Start(pInPoint)
                    m_redraw = True
                    ' Records the scale the preview was built at for Refresh to compare.
                    dtstored = CType(m_pActiveView, ESRI.ArcGIS.Carto.IMap).MapScale
                End If
            Else
                If Not m_pMoveGeometryFeedback Is Nothing Then
                    ' MoveTo shifts the whole preview by the offset from the start point to the
                    ' snapped point.
                    m_pMoveGeometryFeedback.MoveTo(m_snapPoint)

                End If
            End If

            Exit Sub
        Catch
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(82797))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    ''' <summary>
    ''' Repaints the agent and the preview into the given device context when ArcMap redraws the
    ''' window. If the map scale changed since the preview was built, the preview is dropped and
    ''' m_redraw reset so the next mouse move rebuilds it; otherwise the feedback repaints itself.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        m_pEditor.InvertAgent(Me.m_snapPoint, hDC)
        If Not m_pMoveGeometryFeedback Is Nothing Then
            Dim dtset As Double = CType(m_pActiveView, ESRI.ArcGIS.Carto.IMap).MapScale
            If dtstored <> dtset Then
                m_pMoveGeometryFeedback.ClearGeometry()
                m_pActiveView.Refresh()
                m_redraw = False
                m_pMoveGeometryFeedback = Nothing
            Else
                m_pMoveGeometryFeedback.Refresh(hDC)
            End If
        End If
    End Sub

    Public Overrides Sub OnDblClick()
    End Sub
    '-------------------------------------------------------------------------------
    'Procedure : Function ET_AddPolygon
    'Purpose : Create a Polygon in map
    '-------------------------------------------------------------------------------
    '
    Private Function ET_AddPolygon(ByVal pPolygonOrig As ESRI.ArcGIS.Geometry.IPolygon) As Boolean
        ' Writes the polygon into the current edit layer: polygon layers receive it with the
        ' stored priority, polyline layers through ET_PolygonAsPolyline with options from
        ' Pl_PolygonAction. Returns True only when the write reports success; any error aborts the
        ' open edit operation and returns False.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument

        'Record the specific error that occurred
        Dim RecordErr As Long
        pMxDoc = Nothing

        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pFeatureLayer As ESRI.ArcGIS.Editor.IEditLayers 'define a new Feature Layer (ArcMap)
        Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass 'define a new param.featureclass
        Dim pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer 'define a new param.featurelayer
        Dim pGDS As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pTargetSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim bIsKeepDirectionEnabled As Boolean
        Dim bDidCreate As Boolean
        Dim lSREF As Integer
        ' strErr and bIsKeepDirectionEnabled keep these defaults when Pl_PolygonAction matches
        ' none of the cases below.
        Dim strErr As String = CogoTools.StringTable.GetString(2122)
        ' Tracks whether StartOperation has run without its StopOperation, so the Catch aborts
        ' only an operation that is actually open.
        Dim bOpStarted As Boolean = False
        Try

            Dim bTrueArcs As Boolean = CogoTools.SettingsAccess.Settings.True_Arcs

            Dim p2 As Short

            If m_bCreateTrueArc Then
                p2 = CogoTools.SettingsAccess.Settings.Priority
            Else

                Dim strAction1 As String = CogoTools.SettingsAccess.Settings.Pl_PolygonAction
                ' Five stored actions reduce to two values: the keep-direction flag and one of
                ' three base codes passed as strErr. Entries 3040 and 8959 are the keep-direction
                ' variants of 3029 and 8948, and 2122 sets the flag with itself as base.
                Select Case strAction1
                    Case CogoTools.StringTable.GetString(2122)
                        bIsKeepDirectionEnabled = True
                        strErr = CogoTools.StringTable.GetString(2122)
                    Case CogoTools.StringTable.GetString(3029)
                        bIsKeepDirectionEnabled = False
                        strErr = CogoTools.StringTable.GetString(3029)
                    Case CogoTools.StringTable.GetString(3040)
                        bIsKeepDirectionEnabled = True
                        strErr = CogoTools.StringTable.GetString(3029)
                    Case CogoTools.StringTable.GetString(8948)
                        bIsKeepDirectionEnabled = False
                        strErr = CogoTools.StringTable.GetString(8948)
                    Case CogoTools.StringTable.GetString(8959)
                        bIsKeepDirectionEnabled = True
                        strErr = CogoTools.StringTable.GetString(8948)
                End Select

            End If

            Dim dblDp1 As Double = CogoTools.SettingsAccess.Settings.DenTol1
            Dim dblDp2 As Double = CogoTools.SettingsAccess.Settings.DenTol2

            ' Only when both tolerances are zero are they replaced by 0.1 each; a single zero next
            ' to a non-zero value is kept.
            If dblDp2 = 0 And dblDp1 = 0 Then
                dblDp2 = 0.1
                dblDp1 = 0.1
            End If

            Dim pApp As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap()

            pFeatureLayer = m_pEditor
            pFLayer = pFeatureLayer.CurrentLayer
            pFClass = pFLayer.FeatureClass

            pGDS = pFLayer
            pTargetSpatialRef = pGDS.SpatialReference   'Layer cooordinatesystem

            pInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
            ' The polygon was built from display-transformation map points, so it is first tagged
            ' with the map's spatial reference and then projected into the layer's coordinate
            ' system.
            pPolygonOrig.SpatialReference = pMap.SpatialReference
            pPolygonOrig.Project(pTargetSpatialRef)

            Dim pTopoOp As ESRI.ArcGIS.Geometry.ITopologicalOperator2
            pTopoOp = pPolygonOrig
            ' Clearing IsKnownSimple makes Simplify really run instead of trusting a cached flag,
            ' so ring orientation and self-intersections are corrected before writing.
            pTopoOp.IsKnownSimple = False
            pTopoOp.Simplify()

            ' The count from ET_GetFeatureCountByGeometry is used only by the polyline path below.
            lSREF = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(pPolygonOrig, pFClass, pTargetSpatialRef, CogoTools.StringTable.GetString(266))

            ' The write happens inside one edit operation so it can be undone as a single step,
            ' named by entry 84683 at StopOperation.
            m_pEditor.StartOperation()
            bOpStarted = True
            Dim AddressOver As Boolean
            AddressOver = CogoTools.SettingsAccess.Settings.AddressOver
            If m_bCreateTrueArc Then
                bDidCreate = CogoTools.PolygonEditor.ET_AddPolygon(pFLayer, pPolygonOrig, p2, pInvalidArea)
            Else
                bDidCreate = CogoTools.PolygonEditor.ET_PolygonAsPolyline(pFLayer, pPolygonOrig, pInvalidArea, lSREF, bIsKeepDirectionEnabled, strErr, AddressOver)
            End If
            m_pEditor.StopOperation(CogoTools.StringTable.GetString(84683))
            bOpStarted = False

            ' Refreshes any open table view of the layer so the new feature shows there too.
            Call CogoTools.TableWindowHelper.ET_RefreshTable(pFLayer)
            pInvalidArea.Display = m_pEditor.Display

            ' -2 is esriAllScreenCaches, so the area recorded by the write is redrawn in every
            ' screen cache.
            pInvalidArea.Invalidate(-2)
            ET_AddPolygon = bDidCreate

        Catch
            If bOpStarted Then m_pEditor.AbortOperation()
            MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(84718) & RecordErr)

            ET_AddPolygon = False

        Finally
            ' Releases the COM references to the document and map; the other locals are only
            ' cleared.
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)
            pFeatureLayer = Nothing
            pFLayer = Nothing
            pGDS = Nothing
            'Release the esriSpatialReference Object
            pTargetSpatialRef = Nothing
            pFClass = Nothing
            pInvalidArea = Nothing
        End Try

    End Function

End Class
End Namespace
