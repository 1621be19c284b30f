Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms

Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Math
Imports CogoTools
Imports CytaRen.ETGlobalsLink

Namespace CytaRen
<ComClass(ETSmoothTSpline.ClassId, ETSmoothTSpline.InterfaceId, ETSmoothTSpline.EventsId), _
ProgId("CytaRen.ETSmoothTSpline")> _
Public NotInheritable Class ETSmoothTSpline
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "Registration Code"
    Public Sub New()
        m_category = "ET Smooth function (ET_XTools)"
        m_caption = "Smooth Tool Spline"
        m_message = "Loads the Smooth Manager tool box"
        m_toolTip = "This function provides smoothing of Polygons and Polylines"
        m_name = "ET Smooth Manager (ET_XTools)"
        m_helpID = 1011
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.tSpline7
        ' Load resources
        Try
            ' If the cursor resource cannot be loaded, the error is swallowed and the tool keeps
            ' the default cursor.
            Dim memStream As New MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(memStream)
        Catch errorVariable As Exception
        End Try
    End Sub

    <ComRegisterFunction()> <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The category key is the class's CLSID registry key, with the GUID in braces.
        Dim sCat As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sCat)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sCat As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sCat)
    End Sub
#End Region

#Region "Class definition"
    ''' <summary>
    ''' ComClass makes this the class's GUID, so COM registration and the ComClass
    ''' interface agree.
    ''' </summary>
    Public Const ClassId As String = "679f2a46-e7eb-45c7-af2b-2c6a39aef3a1"
    Public Const InterfaceId As String = "0c1654bc-e5cf-4731-8d31-71a68e24fd88"
    Public Const EventsId As String = "21cb7285-2f2c-4e09-b95e-b4ea4ac44da7"
    Dim m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    Dim eg_blnEnabled As Boolean
    Dim eg_sCurrentEvent As String
#End Region

    Dim m_pAv As IActiveView
    Dim pDisTrans As IDisplayTransformation
    Dim pActive As IScreenDisplay
    Dim eg_ExM, eg_EyM As Integer
    Dim eg_blnWorking As Boolean

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Call StringTables.Initialize()
            ' Unless this sum comes to the expected value, the tool stays disabled and returns
            ' before the editor events are hooked.
            Dim x As Integer = (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + +(2 * StringTables.IntTableA(8))
            Select Case x
                Case 28
                Case Else
                    m_enabled = False
                    Exit Sub
            End Select
            If Not hook Is Nothing Then
                Dim m_pApp As IMxApplication = TryCast(hook, IMxApplication)
                If Not m_pApp Is Nothing Then
                    'Variables required for this subrutine
                    AppContext.MxApplication = DirectCast(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_pEditor, Editor)
                    ' The license is checked only if an edit session is already running. Otherwise
                    ' eg_blnEnabled stays False.
                    If m_pEditor.EditState = esriEditState.esriStateEditing Then
                        eg_blnEnabled = LayerUtilities.IsValidEditLayer("Jmap")
                    End If
                    m_enabled = eg_blnEnabled
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            Dim ErrorCreate As MsgBoxResult = MsgBox(Err.Description, , "ET Smooth function (ET_XTools)")
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Enabled is driven by eg_blnEnabled, so setting m_enabled alone does not change what
            ' ArcMap sees.
            Return eg_blnEnabled
        End Get
    End Property

    Private Sub ET_CheckLicenses()
        Try
            eg_blnEnabled = LayerUtilities.IsValidEditLayer("Jmap")
        Catch ex As Exception
            eg_blnEnabled = False
            Dim strMsg As String
            strMsg = ENG_ErrorText & Err.Number
            strMsg = strMsg & ENG_ErrorDesc & Err.Description
            strMsg = strMsg & ENG_ErrorSub & Err.Source & vbCr & vbCr
            Dim errCheck As MsgBoxResult = MsgBox(strMsg & ("Ocurrio un error (ET_CheckLicenses)"), , Nothing)
        End Try
    End Sub

    Private Sub ET_CheckLicensesWS() Handles m_pEditorEvents.OnStartEditing
        Try
            eg_blnEnabled = LayerUtilities.IsValidEditLayer("Jmap")
        Catch ex As Exception
            Dim strMsg As String
            strMsg = ENG_ErrorText & Err.Number
            strMsg = strMsg & ENG_ErrorDesc & Err.Description
            strMsg = strMsg & ENG_ErrorSub & Err.Source & vbCr & vbCr
            MsgBox(strMsg & ("showing error o la linea 234"))
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            'Draw Rubber Band
            If eg_sCurrentEvent = "DrawCircle" Then
                ' The state is switched back before the next draw, so the redraw that Refresh
                ' causes does not refresh again.
                m_pAv.Refresh()
                eg_sCurrentEvent = "ActivatedTool"
            End If
        Catch ex As Exception
            Dim strMsg As String
            strMsg = ENG_ErrorText & Err.Number
            strMsg = strMsg & ENG_ErrorDesc & Err.Description
            strMsg = strMsg & ENG_ErrorSub & Err.Source & vbCr & vbCr
            MsgBox(strMsg & ("showing error o la linea 255"))
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim m_pmxdoc As IMxDocument
        Dim pApp As IApplication
        pApp = AppContext.MxApplication
        m_pmxdoc = pApp.Document
        m_pAv = m_pmxdoc.FocusMap
        pDisTrans = m_pAv.ScreenDisplay.DisplayTransformation
        ' Hooking the focus map here is what makes AfterDraw fire for this tool.
        m_pActiveViewEvents = m_pmxdoc.FocusMap
        pActive = m_pAv.ScreenDisplay
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try
            ' Uses the last pointer position recorded by OnMouseMove. pDisTrans is set only in
            ' OnClick, so a key press before a click throws and lands in the Catch.
            Dim pTL As IPoint = pDisTrans.ToMapPoint(eg_ExM, eg_EyM)
            Dim env As IEnvelope
            env = pTL.Envelope
            ' Expanding by ratio scales around the centre, so an envelope built from a single
            ' point keeps zero width and height.
            env.Expand(1.1, 1.1, True)
            Dim cn As Integer = keyCode
            Select Case cn
                Case Keys.S
                    'Handling the TSpline feature
                    Dim DefaultTS, DefaultTT As Short
                    DefaultTS = My.Settings.TSmoothness
                    DefaultTT = My.Settings.TTension
                    Dim M As RangePromptForm = New RangePromptForm
                    ' The form returns "smoothness|tension". If the text has no "|", the index (1)
                    ' lookup throws and the Catch shows the error.
                    Dim Result As String = M.getModalResult(ENG_GeneratorTSDesc, DefaultTS, DefaultTT, ENG_GeneratorTSMaxNum, ENG_GeneratorTSMinNum, 2, 20, 1, 100, env)
                    If IsNumeric(Split(Result, "|")(0)) = True Then
                        ' The text is converted to Short without Option Strict, so a fraction
                        ' rounds half to even ("6.5" gives 6, "7.5" gives 8). A value beyond the
                        ' Short range throws, and the Catch below reports it.
                        DefaultTS = Split(Result, "|")(0)
                    Else
                        Dim strInputNumError As MsgBoxResult = MsgBox(ENG_NOvalidinput, , Nothing)
                        Exit Sub
                    End If
                    'Check the smoothness value
                    If DefaultTS < 2 Or DefaultTS > 20 Then
                        DefaultTS = 5
                    End If
                    'Check the tension value
                    If IsNumeric(Split(Result, "|")(1)) = True Then
                        DefaultTT = Split(Result, "|")(1)
                    Else
                        Dim strInputNumError As MsgBoxResult = MsgBox(ENG_NOvalidinput, , Nothing)
                        Exit Sub
                    End If
                    ' An out-of-range tension likewise resets to 30, so 150 becomes 30.
                    If DefaultTT < 1 Or DefaultTT > 100 Then
                        DefaultTT = 30
                    End If
                    ' Settings are saved only after both values have parsed, so bad input leaves
                    ' the stored pair unchanged.
                    My.Settings.TSmoothness = DefaultTS
                    My.Settings.TTension = DefaultTT
                    My.Settings.Save()
                    'End handling
            End Select
        Catch ex As Exception
            Dim ErrorKeyU As MsgBoxResult = MsgBox(Err.Description & vbCr, , Nothing)
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim intFeatCount As Integer
        Dim pFc As IFeatureClass
        Dim blnIntersect As Boolean
        Dim pMap As IMap
        Dim pAv As IActiveView
        Dim pMxd As IMxDocument
        Dim pFl As IFeatureLayer
        Dim pEnv As IEnvelope
        Dim pEd As IEditor
        Dim pEditLayer As IEditLayers
        Dim blnAlt As Boolean
        Dim pGeoD As IGeoDataset
        Dim pSpRefFc As ISpatialReference
        Dim pMouseCursor As IMouseCursor
        Dim pFeatCursor As IFeatureCursor
        Dim pInvalidArea As IInvalidArea
        Dim pRubEnv As IRubberBand
        Dim bOperationOpen As Boolean = False
        pMxd = Nothing
        pMap = Nothing
        pFeatCursor = Nothing

        Try
            pEd = EditorAccess.GetEditor()
            eg_blnWorking = True
            'Verify if Shift key is pressed
            Dim blnShift As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEd)
            'Define a map and activeview
            Dim pApp As IApplication
            pApp = AppContext.MxApplication
            pMxd = pApp.Document
            pMap = pMxd.FocusMap
            Dim pSRef As ISpatialReference
            pSRef = pMap.SpatialReference
            pAv = pMap
            pEditLayer = pEd
            'Define a rubber rectangle
            pRubEnv = New RubberEnvelope
            ' TrackNew blocks until the drag ends. It returns Nothing on cancel, so the tool exits
            ' before any edit begins.
            pEnv = pRubEnv.TrackNew(pAv.ScreenDisplay, Nothing)
            eg_blnWorking = False
            If pEnv Is Nothing Then Exit Sub
            'Define what feature layer will be isntersected
            pFl = pEditLayer.CurrentLayer
            pFc = pFl.FeatureClass
            Dim TSm, TT As Short
            TSm = My.Settings.TSmoothness
            TT = My.Settings.TTension
            Dim blnPar As Boolean = My.Settings.TParEach
            ' With TParEach on, the prompted values are also saved, so they become the defaults
            ' for the next drag and for the S key.
            If blnPar = True Then
                Dim M As RangePromptForm = New RangePromptForm
                Dim Result As String = M.getModalResult(ENG_GeneratorTSDesc, TSm, TT, ENG_GeneratorTSMaxNum, ENG_GeneratorTSMinNum, 2, 20, 1, 100, pEnv)
                If IsNumeric(Split(Result, "|")(0)) = True Then
                    TSm = Split(Result, "|")(0)
                Else
                    ' Exit Sub inside Try still runs the Finally block, so the COM references are
                    ' released on every path.
                    Dim strInputNumError As MsgBoxResult = MsgBox(ENG_NOvalidinput, , Nothing)
                    Exit Sub
                End If
                'Check the smoothness value
                If TSm < 2 Or TSm > 20 Then
                    TSm = 5
                End If
                'Check the tension value
                If IsNumeric(Split(Result, "|")(1)) = True Then
                    TT = Split(Result, "|")(1)
                Else
                    Dim strInputNumError As MsgBoxResult = MsgBox(ENG_NOvalidinput, , Nothing)
                    Exit Sub
                End If
                If TT < 1 Or TT > 100 Then
                    TT = 30
                End If
                My.Settings.TSmoothness = TSm
                My.Settings.TTension = TT
                My.Settings.Save()
            End If
            pGeoD = pFc
            pSpRefFc = pGeoD.SpatialReference
            'Project the rubber rectangle
            pEnv.SpatialReference = pSRef
            pEnv.Project(pSpRefFc)
            'Find out all the features that intersects and find out also how many features are there
            intFeatCount = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFc, pSpRefFc, ENG_GeneratorFLSearchPattern)
            ' Nothing is selected, so exit before StartOperation and leave no empty undo step.
            If intFeatCount <= 0 Then Exit Sub
            Dim pArea As IArea
            pArea = pEnv
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pEd.Display
            ' Only Shift alone (1) sets blnAlt. Shift plus Ctrl gives 3 and leaves it False.
            Select Case Shift
                Case 1
                    blnAlt = True
                Case Else
                    blnAlt = False
            End Select

            'Define is PreScreening query is needed
            pFeatCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFc, pSpRefFc, ENG_GeneratorFLSearchPattern, ENG_LC_asjmap)

            'Start the process
            pEd.StartOperation()
            bOperationOpen = True
            'Change the mouse cursor whilte processing is active
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            blnIntersect = PolylineOperations.ET_SmoothRun(pFc, pFeatCursor, ENG_LC_asjmap, _
                                        TSm, _
                                        TT, _
                                        intFeatCount, _
                                        pInvalidArea, _
                                        pSpRefFc, _
                                        AppContext.MxApplication)

            ' Redraws every screen cache over the area collected during smoothing, so the changed
            ' shapes show at once.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            ' All smoothing edits since StartOperation form a single undo step labelled with
            ' ENG_GeneratorTSDesc.
            pEd.StopOperation(ENG_GeneratorTSDesc)
            bOperationOpen = False


            ' Refreshes the attribute table so it matches the edited geometry.
            TableWindowHelper.ET_RefreshTable(pFl)

        Catch ex As Exception
            If bOperationOpen Then pEd.AbortOperation()
            Dim strMsg As String
            strMsg = ENG_ErrorText & Err.Number
            strMsg = strMsg & ENG_ErrorDesc & Err.Description
            strMsg = strMsg & ENG_ErrorSub & Err.Source & vbCr & vbCr
            Dim pMensaje As MsgBoxResult = MsgBox(strMsg & " (ClickOnTool)", MsgBoxStyle.OkOnly, Nothing)
        Finally
            'Release resources used by other objects
            ArcObjectHelpers.ET_ReleaseObject(pMxd)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)
            pEd = Nothing
            pAv = Nothing
            pEnv = Nothing
            pRubEnv = Nothing
            pEditLayer = Nothing
            pFl = Nothing
            pFc = Nothing
            pSpRefFc = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoD = Nothing

        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Stored so OnKeyUp can place its envelope at the pointer.
            eg_ExM = X
            eg_EyM = Y
        Catch ex As Exception
            Dim ErrorMM As MsgBoxResult = MsgBox(ENG_ErrorText & Err.Number & ENG_ErrorDesc & Err.Description & ENG_ErrorSub & Err.Source & vbCr & vbCr & "(error en OnMouseMove a la llamada del SmoothFunction)")
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
End Class
End Namespace
