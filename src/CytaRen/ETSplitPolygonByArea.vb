#Region "Namespaces"
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports System.Runtime.InteropServices
Imports CogoTools
#End Region

Namespace CytaRen
<ComClass(ETSplitPolygonByArea.ClassId, ETSplitPolygonByArea.InterfaceId, ETSplitPolygonByArea.EventsId), _
 ProgId("CytaRen.ETSplitPolygonByArea")> _
Public NotInheritable Class ETSplitPolygonByArea
    Inherits BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "ea42ec80-fc41-4f3e-8386-3bdfe3290145"
    Public Const InterfaceId As String = "b1b43d22-779e-464e-9634-9b2448ee3ff1"
    Public Const EventsId As String = "62acc59f-a7f0-428a-a805-0db58e797264"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key is built from the class GUID, so changing ClassId also moves the
        ' category registration.
        Dim regKey As String = String.Format(sCOM_REGISTER_KEY, registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(sCOM_REGISTER_KEY, registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "Global Variables"
    Private p_Editor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As Map
    Private m_bEnabled As Boolean
    Private msStatus As String
    Private mpActiveView As IActiveView
    Private pDT As IDisplayTransformation
    Private pDisplay As IScreenDisplay
    Private mX As Integer
    Private mY As Integer
    Private m_bDefaultSymbol As Boolean
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'Asignar propiedades comunes de la herramienta
        m_category = mod_Constants.TOOL_CATEGORY_M 'Localizable text
        m_caption = mod_Constants.CytaRen_SplitPolygonByArea_CAPTION 'Localizable text
        m_message = mod_Constants.CytaRen_SplitPolygonByArea_MESSAGE 'Localizable text 
        m_toolTip = mod_Constants.CytaRen_SplitPolygonByArea_TOOLTIP ' Localizable text
        m_name = mod_Constants.CytaRen_SplitPolygonByArea_CAPTION   'Unique id, non-localizable (e.g. "MyCategory_MyCommand")
        m_helpID = 1050
        m_helpFile = AppContext.HelpFilePath

        m_bitmap = ToolImageResources.cut_polygon

        Try
            ' The cursor comes from an embedded resource; if it cannot be loaded the tool keeps
            ' the default cursor.
            Dim memStream As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(memStream)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Methods Interface"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' If this sum of check values differs from the expected total, the tool stays disabled
            ' and OnCreate returns before any editor or application hook is taken.
            Dim lElements As Integer = (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (2 * StringTables.IntTableA(8))
            If lElements <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ' ----------------------------------------------------------------------------- '
                    ' Reference to ArcMap application
                    ' ----------------------------------------------------------------------------- '
                    AppContext.HookApplication = hook
                    p_Editor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(p_Editor, ESRI.ArcGIS.Editor.Editor)
                    ' The tool is enabled at creation only when an edit session is already running
                    ' and the extension is loaded; otherwise it waits for OnStartEditing.
                    Select Case p_Editor.EditState
                        Case esriEditState.esriStateEditing
                            m_bEnabled = LayerUtilities.IsValidEditLayer(mod_Constants.EXTENSION_Name)
                    End Select
                    m_enabled = m_bEnabled
                Else
                    ' ----------------------------------------------------------------------------- '
                    ' Disable the Command if the hook is not the ArcMap application
                    ' ----------------------------------------------------------------------------- '
                    m_enabled = False
                End If
            End If
            ' ------------------------------------------------------------------------------------- '
        Catch ex As Exception
            Dim msgResult As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, _
              mod_Constants.TOOL_CATEGORY_M)
        End Try
    End Sub

    ''' <summary>
    ''' Returns m_bEnabled rather than m_enabled so the editor start and stop handlers can change
    ''' the state after OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = m_bEnabled

        End Get
    End Property

    Private Sub EditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            ' Start and stop editing both rerun the same extension check, and a failure here
            ' always leaves the tool disabled.
            m_bEnabled = LayerUtilities.IsValidEditLayer(EXTENSION_Editor_UID, False, False)
        Catch ex As Exception
            m_bEnabled = False
            MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " (" & Err.Source & ")" & " OnStartEditing", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub EditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(EXTENSION_Editor_UID, False, False)
        Catch ex As Exception
            Dim msgResult As MsgBoxResult = MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " (" & Err.Source & ")" & " OnStopEditing", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub APP_ActiveViewEventsAfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, _
                                        ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Runs the extra refresh once per request; switching the status to "Done" keeps the
            ' redraw caused by Refresh from firing this handler into another refresh.
            If msStatus = "refresh" Then
                mpActiveView.Refresh()
                msStatus = "Done"
            End If
        Catch ex As Exception
            Dim msgResult As MsgBoxResult = MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " (" & Err.Source & ")" & " AfterDraw", MsgBoxStyle.OkOnly)
        End Try
    End Sub

#Region "Click"

    Public Overrides Sub OnClick()
        Dim app As IApplication
        Dim doc As IMxDocument

        app = AppContext.HookApplication
        doc = app.Document
        mpActiveView = doc.FocusMap
        pDT = mpActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = doc.FocusMap
        pDisplay = mpActiveView.ScreenDisplay
        ' Only one options form exists at a time; a second click keeps the existing one.
        If Not AppContext.CurrentForm Is Nothing Then Exit Sub
        AppContext.CurrentForm = New ToleranceOptionsForm

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal Shift As Integer)
        Dim ET_ChamferDist As New NumericPromptForm

        Try

            Dim pTopLeft As IPoint
            Dim pExpandedEnvelope As IEnvelope

            pTopLeft = pDT.ToMapPoint(mX, mY)
            pExpandedEnvelope = pTopLeft.Envelope
            pExpandedEnvelope.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case System.Windows.Forms.Keys.S
                    ' Chaflan
                    Dim dModalResult As Double = SettingsAccess.Settings.Chamfer
                    dModalResult = ET_ChamferDist.getModalResult("Chamfer Distance", dModalResult, "0.5", False, pExpandedEnvelope)

                    ' Only a positive distance is stored and saved; zero or a negative result
                    ' keeps the previous chamfer setting.
                    If dModalResult > 0 Then
                        SettingsAccess.Settings.Chamfer = dModalResult

                        SettingsAccess.Settings.Save()
                    End If

            End Select
        Catch ex As Exception
            MsgBox(Err.Description + " Outer")
        End Try
    End Sub


    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal Shift As Integer)
    End Sub


    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        ' -------------------------------------------------------------------------------- '
        ' Declaración de Variables
        ' -------------------------------------------------------------------------------- '
        Dim ValNumErr As Long
        Dim pStatusRes As Boolean
        Dim pMap As IMap = Nothing
        Dim pFClass As IFeatureClass = Nothing
        Dim IFeat As IFeature
        Dim pFeatCursor As IFeatureCursor = Nothing
        Dim pEditor As IEditor
        Dim pEditLayers As IEditLayers
        Dim pApp As IApplication
        Dim pDoc As IMxDocument = Nothing
        Dim pSearchEnv As IEnvelope
        Dim pClickPoint As IPoint
        Dim pLayer As IFeatureLayer
        Dim pActiveView As IActiveView
        Dim pDS As IGeoDataset
        Dim newArea As IArea
        Dim pSpatialRef As ISpatialReference
        Dim pFSpatialRef As ISpatialReference
        Dim dSearchTolerance As Double
        Dim pPolyCol As IPolygon
        Dim bIsSplit As Boolean
        Dim pInvalidArea As IInvalidArea
        Dim pCursorTool As IMouseCursor
        Dim pRB As IRubberBand
        Dim sEstimateField As String = String.Empty
        Dim sUnitsIn As String
        Dim sUnits As String
        Dim dArea As Double
        Dim dChamfer As Double
        Dim bByArea As Boolean
        Dim bAddressOver As Boolean
        Dim nLayerCount As Integer
        Dim p_MapPolyLine As IPolyline


        Dim bOpStarted As Boolean = False
        Try


            If AppContext.CurrentForm Is Nothing Then
                AppContext.CurrentForm = New ToleranceOptionsForm
                bIsSplit = False
            Else
                ' The checked option picks the field name handed to the split-line search; with no
                ' option checked the field name stays empty.
                If AppContext.CurrentForm.LeftOption.Checked = True Then
                    sEstimateField = NR_FLD_VirtNumpke_N
                ElseIf AppContext.CurrentForm.RightOption.Checked = True Then
                    sEstimateField = NR_FLD_DEM_MaxElev_N
                ElseIf AppContext.CurrentForm.BottomOption.Checked = True Then
                    sEstimateField = NR_FLD_DEM_MinElev_N
                ElseIf AppContext.CurrentForm.TopOption.Checked = True Then
                    sEstimateField = NR_FLD_DEM_MaxElev_N
                Else
                    bIsSplit = False
                End If
                If Not AppContext.CurrentForm.Visible Then
                    bIsSplit = False
                End If
            End If

            ' ValNumErr records how far the click got; it is appended to the error message so a
            ' failure can be placed in a step.
            ValNumErr = 1

            sUnitsIn = AppContext.CurrentForm.UnitsInCombo.Text
            sUnits = AppContext.CurrentForm.UnitsLabel.Text

            'Initialize main variables
            pEditor = EditorAccess.GetEditor()
            ValNumErr = 3

            m_bDefaultSymbol = True

            ' Getting the focus-map.
            pApp = AppContext.HookApplication
            pDoc = pApp.Document
            pMap = pDoc.FocusMap

            pSpatialRef = pMap.SpatialReference
            dSearchTolerance = pDoc.SearchTolerance
            pActiveView = pMap
            pEditLayers = p_Editor

            ' Creating the point where the user clicked.
            pClickPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            ' The form is given the current document and click point and shown on every click,
            ' even when no split follows.
            With AppContext.CurrentForm
                .AppDisplay = AppContext.HookApplication.Display
                .MxDocument = pDoc
                .TargetPoint = pClickPoint
                .Show()
            End With
            ValNumErr = 4

            ' Get Feature
            pSearchEnv = pClickPoint.Envelope
            ' With asRatio False the tolerance is added on every side, so a tolerance of 0.5 turns
            ' the zero-size click envelope into a 1 by 1 square.
            pSearchEnv.Expand(pDoc.SearchTolerance, pDoc.SearchTolerance, False)
            pEditLayers = p_Editor

            pLayer = pEditLayers.CurrentLayer
            pFClass = pLayer.FeatureClass
            pDS = CType(pFClass, IGeoDataset)
            pFSpatialRef = pDS.SpatialReference

            ' Project Search Envelope
            pSearchEnv.SpatialReference = pSpatialRef
            ' The spatial reference must be assigned before Project so the envelope is converted
            ' from map coordinates to the feature class's coordinates; otherwise the search runs
            ' in the wrong space when the two differ.
            pSearchEnv.Project(pFSpatialRef)

            nLayerCount = LayerUtilities.ET_GetFeatureCountByGeometry(pSearchEnv, pFClass, pFSpatialRef, "ET_SplitPolygonByAreaVB")
            ' The split needs exactly one feature under the click; with zero or several candidates
            ' the tool only beeps and nothing is edited.
            If nLayerCount <> 1 Then
                Beep()
                Exit Sub
            End If
            ValNumErr = 5

            ' Project Click Point
            pClickPoint.SpatialReference = pSpatialRef
            ' The click point gets the same map-to-layer projection as the search envelope so both
            ' use the feature class's coordinates.
            pClickPoint.Project(pFSpatialRef)

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = p_Editor.Display

            bAddressOver = SettingsAccess.Settings.AddressOver

            pFeatCursor = LayerUtilities.ET_SearchByGeometry(pSearchEnv, pFClass, pFSpatialRef, "ET_SplitPolygonByAreaVB", "1")
            ' The count check above guarantees the cursor returns a feature here.
            IFeat = pFeatCursor.NextFeature
            ' ShapeCopy gives a geometry that can be handed to the split-line search without
            ' changing the stored feature's shape.
            pPolyCol = IFeat.ShapeCopy
            newArea = pPolyCol
            ValNumErr = 6

            ' Geographic areas in square degrees are tiny, so they get 8 decimals instead of the 4
            ' used for projected units.
            If TypeOf pFSpatialRef Is IProjectedCoordinateSystem Then
                AppContext.CurrentForm.TotAreaLabel.Text = FormatNumber(newArea.Area, 4)
            Else
                AppContext.CurrentForm.TotAreaLabel.Text = FormatNumber(newArea.Area, 8)
            End If

            ' Capture Split Parameters
            bIsSplit = get_SplitDistance(bByArea, dArea, dChamfer)
            ValNumErr = 7
            If bIsSplit = True Then
                pCursorTool = New MouseCursor
                pCursorTool.SetCursor(2)

                p_MapPolyLine = ChamferTools.ET_FindSplitAreaLine(pPolyCol, sEstimateField, bByArea, dArea, dChamfer, _
                                sUnitsIn, sUnits, AppContext.HookApplication)

                If Not p_MapPolyLine Is Nothing Then
                    ' The split is wrapped in one edit operation so it appears as a single undo
                    ' step.
                    p_Editor.StartOperation()
                    bOpStarted = True
                    pStatusRes = ChamferTools.ET_SplitPolygon2(pLayer, IFeat.OID, p_MapPolyLine, pInvalidArea, AppContext.HookApplication)
                    pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
                    p_Editor.StopOperation("Split Polygon Successful")
                    bOpStarted = False
                    TableWindowHelper.ET_RefreshTable(pLayer)
                End If
            Else
                If TypeOf pFSpatialRef Is IProjectedCoordinateSystem Then
                    AppContext.CurrentForm.TotAreaLabel.Text = FormatNumber(newArea.Area, 4)
                    AppContext.CurrentForm.PrecisionTextBox.Text = "sq. ft."
                Else
                    AppContext.CurrentForm.TotAreaLabel.Text = FormatNumber(newArea.Area, 8)
                    AppContext.CurrentForm.PrecisionTextBox.Text = "sq. degree"
                End If
            End If

            ' ------------------------------------------------------------------------------------- '
        Catch ex As Exception
            If bOpStarted Then p_Editor.AbortOperation()
            Dim msgResult As MsgBoxResult = MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " (" & Err.Source & ")" & " Main " & CStr(ValNumErr), MsgBoxStyle.OkOnly)
            Exit Sub
        Finally
            ' Finally also runs on the early Exit Sub after the feature count, so the COM
            ' references are released on every path.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)
            pEditor = Nothing
            pActiveView = Nothing
            pSearchEnv = Nothing
            pRB = Nothing
            pEditLayers = Nothing
            pLayer = Nothing
            pFClass = Nothing
            pFSpatialRef = Nothing
            pInvalidArea = Nothing
            pCursorTool = Nothing
            pDS = Nothing
        End Try

    End Sub


    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            ' The last mouse position is kept so OnKeyUp can place the chamfer prompt at the
            ' cursor.
            mX = X
            mY = Y


        Catch ex As Exception
            MsgBox("Error " & CStr(Err.Number) & ": " & Err.Description & " (" & Err.Source & ")" & " OnMouseMove", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub 'OnMouseUp

    Public Overrides Function Deactivate() As Boolean
        ' Add any code to clean up when the command deactivated
        If Not AppContext.CurrentForm Is Nothing Then
            ' Deactivating the tool closes the options form so it does not stay open without the
            ' tool, and forgets it, so the next click opens a new one.
            AppContext.CurrentForm.Close()
            AppContext.CurrentForm = Nothing
        End If

        Deactivate = True
    End Function 'OnDeactivate

#End Region

#End Region

#Region "Funciones Privadas"

    ''' <summary>
    ''' Reads the split request from the options form and returns True only when it is usable; on
    ''' False the ByRef outputs are left unchanged.
    ''' </summary>
    Private Function get_SplitDistance(ByRef bByArea As Boolean, ByRef dArea As Double, ByRef dChamfer As Double) As Boolean
        ' All three boxes must parse as numbers; any blank or text entry rejects the request
        ' without a message.
        If Not IsNumeric(AppContext.CurrentForm.TotAreaLabel.Text) Or Not IsNumeric(AppContext.CurrentForm.RequiredTextBox.Text) Or Not IsNumeric(AppContext.CurrentForm.PrecisionTextBox.Text) Then
            get_SplitDistance = False
            Exit Function
        End If
        If AppContext.CurrentForm.AreaOption.Checked = True Then
            ' In area mode the requested area must be strictly smaller than the total, so a value
            ' equal to the polygon area is rejected too.
            If CDbl(AppContext.CurrentForm.RequiredTextBox.Text) >= CDbl(AppContext.CurrentForm.TotAreaLabel.Text) Then
                Dim msgResult As MsgBoxResult = MsgBox("WARNING: Split Area Value can't be larger than Polygon Area")
                get_SplitDistance = False
            Else
                get_SplitDistance = True
                dArea = CDbl(AppContext.CurrentForm.RequiredTextBox.Text)
                bByArea = True
                dChamfer = CDbl(AppContext.CurrentForm.PrecisionTextBox.Text)
            End If
        Else
            ' In percentage mode only values strictly between 0 and 100 pass, for example 25
            ' splits off a quarter; bByArea False tells the split-line search to read dArea as a
            ' percentage.
            If CDbl(AppContext.CurrentForm.RequiredTextBox.Text) >= 100 Then
                Dim msgResult As MsgBoxResult = MsgBox("WARNING: Split Value Percentage can't be larger or equal than 100%")
                get_SplitDistance = False
            ElseIf CDbl(AppContext.CurrentForm.RequiredTextBox.Text) <= 0 Then
                MsgBox("WARNING: Split Value Percentage can't be zero or negative")
                get_SplitDistance = False
            Else
                get_SplitDistance = True
                dArea = CDbl(AppContext.CurrentForm.RequiredTextBox.Text)
                bByArea = False
                dChamfer = CDbl(AppContext.CurrentForm.PrecisionTextBox.Text)
            End If
        End If
    End Function
#End Region

End Class
End Namespace
