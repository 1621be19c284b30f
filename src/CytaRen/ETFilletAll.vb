' An ArcMap editing tool: clicking a single feature of the current edit layer runs a fillet-all
' routine on it, and pressing a key lets the user change the fillet distance. OnCreate and the
' editor event handlers decide whether the tool is enabled. OnClick caches the focus map's view
' and display transformation. OnMouseMove stores the pointer position, and OnKeyUp needs both the
' cached transformation and that position. OnMouseDown does the edit inside one editor operation,
' using the distance stored in SettingsAccess.Settings.Fillet.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.IO
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The ComClass and ProgId attributes, together with the three GUID constants below, fix the COM
''' identity under which ArcMap registers and creates this tool.
''' </summary>
<ComClass(ETFilletAll.ClassId, ETFilletAll.InterfaceId, ETFilletAll.EventsId), ProgId("CytaRen.ETFilletAll")>
Public NotInheritable Class ETFilletAll
    Inherits BaseTool
#Region "Class Constants"
    ''' <summary>
    ''' Changing any of these GUIDs makes the tool a new COM class, so the existing registration no
    ''' longer points to it.
    ''' </summary>
    Public Const ClassId As String = "c392f4ed-f963-4a24-bd73-1f921818f956"
    Public Const InterfaceId As String = "8f680ca0-35bf-4801-a9ec-77d540501ea7"
    Public Const EventsId As String = "7ef44e6e-1edf-4f6b-ac1b-5d7aab295289"
#End Region
#Region "Class members"

    ''' <summary>
    ''' Editor captured in OnCreate. OnMouseDown reads the edit layers and runs its edit operation
    ''' through this field.
    ''' </summary>
    Dim pEditor As IEditor
    ''' <summary>
    ''' Assigning this WithEvents field in OnCreate is what hooks up the OnSelectionChanged and
    ''' OnStartEditing handlers.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick, which hooks the AfterDraw handler to the focus map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Dim _Enabled As Boolean, Operation As String
    ''' <summary>
    ''' Cached by OnClick. pDT is what OnKeyUp uses to turn the stored mouse position into a map
    ''' point.
    ''' </summary>
    Dim pScreenActiveView As IActiveView
    Dim pDT As IDisplayTransformation, pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' pX and pY hold the last pointer position reported by OnMouseMove, because OnKeyUp receives
    ''' no coordinates of its own.
    ''' </summary>
    Dim pX As Integer, pY As Integer, Fillet_OK As Boolean
#End Region
#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key is built by inserting the class GUID into a format string from the
        ' string table. Registration and unregistration must build it the same way, or
        ' unregistering would miss the key.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' Sets the caption, message, tooltip, name, help and bitmap from resources before ArcMap shows
    ''' the tool.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)  'localizable text
        MyBase.m_caption = StringTable.GetString(103147)   'localizable text
        MyBase.m_message = StringTable.GetString(103190)   'localizable text
        MyBase.m_toolTip = StringTable.GetString(103235)   'localizable text
        MyBase.m_name = StringTable.GetString(103393)   'unique name
        MyBase.m_helpID = 1100 'Dialog ID
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.fillet_all
        ' If the cursor resource cannot be read, the exception is swallowed and m_cursor is left
        ' unset, so construction still succeeds.
        Try
            Dim ms1 As New MemoryStream(ToolImageResources.sel_new1)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms1)
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Dim i As Integer
            Call StringTables.Initialize()
            ' Startup check: the tool stays disabled and the hook is ignored unless this weighted
            ' sum of string-table integers equals 28.
            i = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If i <> (28) Then MyBase.m_enabled = False : Exit Sub

            ' A null hook leaves m_enabled as it was. Any hook that is not an ArcMap application
            ' disables the tool.
            If (hook Is Nothing) = False Then
                If TypeOf (hook) Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    pEditor = EditorAccess.GetEditor()
                    Me.m_pEditorEvents = CType(pEditor, Editor)
                    Dim cState = pEditor.EditState
                    ' The tool becomes enabled only if an edit session is already running and the
                    ' layer check passes. Otherwise _Enabled keeps its previous value.
                    If cState = esriEditState.esriStateEditing Then _Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    MyBase.m_enabled = _Enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim X = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub

    ''' <summary>
    ''' ArcMap polls this property. It reports the flag kept current by OnCreate and the two editor
    ''' event handlers, not m_enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return _Enabled

        End Get
    End Property
    ''' <summary>
    ''' Rechecks the edit layer on every selection change. Any failure disables the tool before the
    ''' error is shown.
    ''' </summary>
    Private Sub m_pEditorEvents_OnSelectionChanged() Handles m_pEditorEvents.OnSelectionChanged
        Try
            _Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch Ex As Exception
            _Enabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' On a failed check the error is shown but _Enabled is left unchanged.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            _Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch Ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Calling Refresh triggers another draw and therefore another AfterDraw. Switching Operation
    ''' to a different string right after the refresh is what keeps this from looping.
    ''' </summary>
    Private Sub m_pActiveView_Refresh(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            If Operation = StringTable.GetString(94) Then
                pScreenActiveView.Refresh()
                Operation = StringTable.GetString(101)
            End If

        Catch Ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Must run before OnKeyUp, which dereferences pDT. Clicking the tool again rebinds the cached
    ''' view and the AfterDraw hook to whichever map has focus at that moment.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pmxDoc As IMxDocument = DirectCast(pApp.Document, IMxDocument)
        pScreenActiveView = CType(pmxDoc.FocusMap, IActiveView)
        pDT = pScreenActiveView.ScreenDisplay.DisplayTransformation
        Me.m_pActiveViewEvents = CType(pmxDoc.FocusMap, Map)
        pScreenDisplay = pScreenActiveView.ScreenDisplay

    End Sub
    ''' <summary>
    ''' Key code 83 (the S key) opens a numeric prompt preset with the current fillet distance. The
    ''' prompt is given a small envelope built from the last mouse position.
    ''' </summary>
    Public Overrides Sub OnKeyUp(keyCode As Integer, shift As Integer)
        Dim mb As New NumericPromptForm
        Dim pMapPoint As IPoint, pEnv As IEnvelope
        Try
            ' If OnClick has not run yet, pDT is Nothing. The resulting exception lands in the
            ' Catch and is reported to the user.
            pMapPoint = pDT.ToMapPoint(pX, pY)
            pEnv = pMapPoint.Envelope
            pEnv.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case 83

                    '********* Get global data *********
                    Dim dValue As Double = SettingsAccess.Settings.Fillet
                    dValue = mb.getModalResult(StringTable.GetString(102996), CStr(dValue), StringTable.GetString(6779), False, pEnv)

                    ' A zero or negative entry is discarded. For example, entering 0 keeps the old
                    ' distance, while entering 2.5 stores 2.5 and saves the settings.
                    If dValue > 0 Then SettingsAccess.Settings.Fillet = dValue : SettingsAccess.Settings.Save()
                Case Else
            End Select


        Catch ex As Exception
            Dim X = MsgBox(Err.Description & StringTable.GetString(106), MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Public Overrides Sub OnKeyDown(keyCode As Integer, shift As Integer)

    End Sub

    ''' <summary>
    ''' Steps: check that the fillet distance is positive, build a search box around the click,
    ''' require exactly one feature in it, then run the fillet inside one editor operation and
    ''' redraw.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pApp As IApplication, pmxDoc As IMxDocument = Nothing, pMap As IMap = Nothing
        Dim pEnv As IEnvelope, pScreenView As IActiveView, pLayers As IEditLayers
        Dim pEditor As IEditor, dTolerance As Double, pLayer As IFeatureLayer, bFilletDone As Boolean
        Dim LayerCount As Integer, pFC As IFeatureClass = Nothing, pFCur As IFeatureCursor = Nothing
        Dim pGeoDataset As IGeoDataset, pSpatRef As ISpatialReference
        Dim pRefreshArea As IInvalidArea, pRubberBand As IRubberBand
        Dim pActiveAreaOn As Boolean, pMouseCursor As IMouseCursor
        Dim bOpStarted As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()
            Fillet_OK = True

            pApp = CType(AppContext.MxApplication, IApplication)
            pmxDoc = CType(pApp.Document, IMxDocument)
            pMap = pmxDoc.FocusMap
            Dim pMapSpatRef As ISpatialReference = pMap.SpatialReference
            pScreenView = CType(pMap, IActiveView)
            pLayers = CType(Me.pEditor, IEditLayers)
            dTolerance = CDbl(SettingsAccess.Settings.Fillet)
            ' OnMouseDown does nothing unless a positive distance has first been saved through
            ' OnKeyUp.
            If dTolerance <= 0 Then MsgBox(StringTable.GetString(103027), MsgBoxStyle.OkOnly, StringTable.GetString(71)) : Exit Sub

            '*********  Convert X, Y - (the point clicked on the map into mappoint units *********
            Dim pPoint = pScreenView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnv = pPoint.Envelope
            ' Because asRatio is False, the point's envelope is grown by the document search
            ' tolerance in absolute units rather than scaled.
            pEnv.Expand(pmxDoc.SearchTolerance, pmxDoc.SearchTolerance, False)
            pLayers = CType(Me.pEditor, IEditLayers)
            pLayer = pLayers.CurrentLayer
            pFC = pLayer.FeatureClass
            pGeoDataset = CType(pFC, IGeoDataset)
            pSpatRef = pGeoDataset.SpatialReference
            pEnv.SpatialReference = pMapSpatRef
            ' The box is tagged with the map's spatial reference and then projected into the
            ' feature class's reference, so the spatial query runs in the layer's own coordinates.
            pEnv.Project(pSpatRef)
            LayerCount = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFC, pSpatRef, StringTable.GetString(266))
            ' The click must be unambiguous. If the box touches 0 features or 2 features, the
            ' count is not 1, so the tool beeps and nothing is edited.
            Select Case LayerCount
                Case 1 ' correct
                Case Else : Beep() : Exit Sub
            End Select
            'Project the click point to the spatial reference of the feature class
            pPoint.SpatialReference = pMapSpatRef
            pPoint.Project(pSpatRef)
            pRefreshArea = New InvalidArea
            pRefreshArea.Display = Me.pEditor.Display
            pActiveAreaOn = SettingsAccess.Settings.AddressOver
            ' Get selected features ******
            pFCur = CType(LayerUtilities.ET_SearchByGeometry(pEnv, pFC, pSpatRef, StringTable.GetString(266), _
                     StringTable.GetString(287)), IFeatureCursor)
            Dim pFeature = pFCur.NextFeature
            ' Even after the count check, an empty cursor ends the click with a beep, before any
            ' edit operation has started.
            If pFeature Is Nothing Then Beep() : Exit Sub
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)
            ' bOpStarted is set only after StartOperation succeeds, so the Catch aborts an
            ' operation only when one is actually open.
            Me.pEditor.StartOperation()
            bOpStarted = True
            ' Passes the open cursor, its first feature, the refresh area, the distance and the
            ' application to the chamfer routine. The returned flag is not checked afterwards.
            bFilletDone = ChamferTools.ET_ChamferAllRun(pFCur, pFC, pFeature, pRefreshArea, dTolerance, True, CType(AppContext.MxApplication, AppRef))
            ' Redraws every screen cache covered by the refresh area that the routine filled in,
            ' and only then closes the edit operation.
            pRefreshArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            Me.pEditor.StopOperation(StringTable.GetString(103120))
            bOpStarted = False
            TableWindowHelper.ET_RefreshTable(pLayer)
        Catch ex As Exception
            If bOpStarted Then Me.pEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711), MsgBoxStyle.OkOnly)

        Finally
            ' These releases and clearings run on every exit path, including the early Exit Sub
            ' returns, so the COM references taken during the click are not kept.
            Call ArcObjectHelpers.ET_ReleaseObject(pmxDoc)
            Call ArcObjectHelpers.ET_ReleaseObject(pMap)
            Call ArcObjectHelpers.ET_ReleaseObject(pFCur)
            pEditor = Nothing
            pScreenView = Nothing
            pEnv = Nothing
            pRubberBand = Nothing
            pLayers = Nothing
            pLayer = Nothing
            pFC = Nothing
            pSpatRef = Nothing
            pRefreshArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Only records the pointer position. OnKeyUp reads it to position the distance prompt.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            pX = X
            pY = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
