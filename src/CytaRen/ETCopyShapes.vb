' Implements an ArcMap editing tool that copies the selected features of the current edit layer by
' a displacement the user drags on the map. Editor events recompute etEnabled from the current
' layer's selection, and the Enabled property reports it. OnClick caches the focus map's view and
' display objects and must run before the mouse handlers, which rely on them. Mouse moves track a
' snapped point shown with the editor's agent, mouse down anchors a rubber-band line there, and
' mouse up takes the line's ends and hands them with the map to EditorAccess.CopySelectedShapes.
Imports ArcMapUI = ESRI.ArcGIS.ArcMapUI
Imports Geodatabase = ESRI.ArcGIS.Geodatabase
Imports esriSystem = ESRI.ArcGIS.esriSystem
Imports Geometry = ESRI.ArcGIS.Geometry
Imports SystemUI = ESRI.ArcGIS.SystemUI
Imports esriEditor = ESRI.ArcGIS.Editor
Imports Carto = ESRI.ArcGIS.Carto
Imports Display = ESRI.ArcGIS.Display
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
<ComClass(ETCopyShapes.ClassId, ETCopyShapes.InterfaceId, ETCopyShapes.EventsId), _
 ProgId("CytaRen.ETCopyShapes")> _
Public NotInheritable Class ETCopyShapes
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "763bc1e3-bfb6-4699-b5f2-4686c3c5c643"
    Public Const InterfaceId As String = "e6fb68dd-c65c-4f4a-a94e-fceef1a6cf3a"
    Public Const EventsId As String = "6cbdd306-fde4-4528-9d97-92b7bc6b4aaf"
#End Region

#Region "Class Instance Declarations"

    ''' <summary>
    ''' Set once in OnCreate and also used through its IEditLayers and ISnapEnvironment interfaces.
    ''' </summary>
    Dim pEditor As esriEditor.IEditor
    ''' <summary>
    ''' Cached enable state, rewritten by the three editor event handlers and returned by Enabled.
    ''' </summary>
    Dim etEnabled As Boolean
    Dim pActiveViewCopy As Carto.IActiveView
    Dim pDisplayTrans As Display.IDisplayTransformation
    Dim pNewLineFeedBack As Display.INewLineFeedback
    Dim pScreenDisplay As Display.IScreenDisplay
    ''' <summary>
    ''' Compared in the AfterDraw handler against a string-table value, where a match forces one
    ''' more refresh and the flag is then switched to a different value.
    ''' </summary>
    Dim strFlash As String
    Dim bTracking As Boolean
    Dim iStartX As Integer
    Dim iStartY As Integer
    Dim ptStart As Geometry.IPoint
    Dim ptEnd As Geometry.IPoint
    Dim pSnapEnv As esriEditor.ISnapEnvironment
    ''' <summary>
    ''' Last snapped map position of the mouse; it is both where the agent is drawn and the source
    ''' of the line's start and end points.
    ''' </summary>
    Dim etCurrentPoint As Geometry.IPoint
    ''' <summary>
    ''' Marks whether an agent is currently drawn at etCurrentPoint, so the next mouse move knows to
    ''' erase it first.
    ''' </summary>
    Dim etFirstDraw As Boolean
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below are wired when OnCreate and OnClick assign
    ''' these fields.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

#End Region


    ''' <summary>
    ''' Fills the base tool's caption, tooltip, category and help data from the string table and
    ''' builds the tool cursor from resource bytes.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(102644)
        MyBase.m_message = StringTable.GetString(102667)
        MyBase.m_toolTip = StringTable.GetString(102667)
        MyBase.m_name = StringTable.GetString(102801)
        MyBase.m_helpID = 1023
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.copyShapes2
        Try
            Dim stream As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(stream)

        Catch ex As Exception
            Dim temp As System.Exception
            temp = ex
            Dim msg As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(5160), MsgBoxStyle.OkOnly)
        End Try

    End Sub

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

    ''' <summary>
    ''' Both registration helpers format the same string-table key with the class GUID, so register
    ''' and unregister act on one key.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            StringTables.Initialize()
            ' Weighted sum of four entries from the initialized integer table; if it is not 28 the
            ' tool stays disabled and no editor hook-up is done.
            Dim sentinel As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If sentinel <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' With a null hook nothing is set up and m_enabled stays at its default.
            If Not (hook Is Nothing) Then
                If TypeOf hook Is ArcMapUI.IMxApplication Then
                    'Disable if it is not ArcMap
                    AppContext.MxApplication = hook
                    pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = pEditor
                    ' etEnabled is still False at this point, so the tool starts disabled until an
                    ' editor event recomputes it.
                    MyBase.m_enabled = etEnabled


                    etCurrentPoint = New Geometry.PointClass
                    ' The editor object itself is cast to ISnapEnvironment, so snapping follows
                    ' the editor's current snap settings.
                    pSnapEnv = pEditor
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch e As Exception
            Dim msg As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub
    ''' <summary>
    ''' Returns the cached flag rather than m_enabled, so enablement follows only the editor event
    ''' handlers.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return etEnabled
        End Get
    End Property

    ''' <summary>
    ''' Enables the tool only when the current edit layer exists, has a feature class and has at
    ''' least one selected feature; for example a selection count of 3 sets True, while 0 leaves it
    ''' False.
    ''' </summary>
    Private Sub etDisableButton() Handles m_pEditorEvents.OnSelectionChanged
        Try

            Dim pEditLayers As esriEditor.IEditLayers
            ' Reset first so every early exit below leaves the tool disabled.
            etEnabled = False
            pEditLayers = pEditor
            Dim pFL As Carto.IFeatureLayer = pEditLayers.CurrentLayer
            If pFL Is Nothing Then Exit Sub
            Dim pFC As Geodatabase.IFeatureClass = pFL.FeatureClass
            If pFC Is Nothing Then Exit Sub

            Dim pSel As Carto.IFeatureSelection
            pSel = pFL
            Dim lSelectedFeaturesNumber As Long
            Dim pFeatSelection As Geodatabase.ISelectionSet2
            pFeatSelection = pSel.SelectionSet
            lSelectedFeaturesNumber = pFeatSelection.Count
            If lSelectedFeaturesNumber > 0 Then
                etEnabled = True
            End If

        Catch ex As Exception
            etEnabled = False
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OkOnly)
        End Try


    End Sub

    ''' <summary>
    ''' Same selection test as etDisableButton, run when the edit layer changes so the state matches
    ''' the new layer's selection.
    ''' </summary>
    Private Sub etDisableButton1() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try

            Dim pEditLayers As esriEditor.IEditLayers
            etEnabled = False
            pEditLayers = pEditor

            Dim pFL As Carto.IFeatureLayer = pEditLayers.CurrentLayer
            If pFL Is Nothing Then Exit Sub
            Dim pFC As Geodatabase.IFeatureClass = pFL.FeatureClass
            If pFC Is Nothing Then Exit Sub

            Dim pSel As Carto.IFeatureSelection
            pSel = pFL
            Dim lSelectedFeaturesNumber As Long
            Dim pFeatSelection As Geodatabase.ISelectionSet2
            pFeatSelection = pSel.SelectionSet
            lSelectedFeaturesNumber = pFeatSelection.Count

            If lSelectedFeaturesNumber > 0 Then
                etEnabled = True
            End If
        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly)
        End Try

    End Sub


    ''' <summary>
    ''' Same selection test again, run when an edit session starts.
    ''' </summary>
    Private Sub etDisableButton2() Handles m_pEditorEvents.OnStartEditing
        Try

            Dim pEditLayers As esriEditor.IEditLayers
            etEnabled = False

            pEditLayers = pEditor
            Dim pFL As Carto.IFeatureLayer = pEditLayers.CurrentLayer
            If pFL Is Nothing Then Exit Sub
            Dim pFC As Geodatabase.IFeatureClass = pFL.FeatureClass
            If pFC Is Nothing Then Exit Sub
            Dim pSel As Carto.IFeatureSelection
            pSel = pFL
            Dim lSelectedFeaturesNumber As Long
            Dim pFeatSelection As Geodatabase.ISelectionSet2
            pFeatSelection = pSel.SelectionSet
            lSelectedFeaturesNumber = pFeatSelection.Count

            If lSelectedFeaturesNumber > 0 Then
                etEnabled = True
            End If


        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Runs after each draw of the focus map once OnClick has subscribed to it.
    ''' </summary>
    Private Sub etClearFlash(ByVal Display As Display.IDisplay, ByVal Phase As Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If strFlash = StringTable.GetString(94) Then
                pActiveViewCopy.Refresh()
                strFlash = StringTable.GetString(101)
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any mouse handler, since they use the display transformation and screen
    ''' display cached here.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxDocument As ArcMapUI.IMxDocument
        Dim pApplication As IApplication
        pApplication = AppContext.MxApplication
        pMxDocument = pApplication.Document
        pActiveViewCopy = pMxDocument.FocusMap
        pDisplayTrans = pActiveViewCopy.ScreenDisplay.DisplayTransformation

        m_pActiveViewEvents = pMxDocument.FocusMap
        pScreenDisplay = pActiveViewCopy.ScreenDisplay

        ' Cleared so the first mouse move does not try to erase an agent that was never drawn.
        etFirstDraw = False

        m_pActiveViewEvents = pMxDocument.FocusMap
        pScreenDisplay = pActiveViewCopy.ScreenDisplay

        pNewLineFeedBack = New Display.NewLineFeedback

    End Sub


    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    ''' <summary>
    ''' The agent is XOR-drawn, so inverting it again at the old point erases it before it is
    ''' redrawn at the new one.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            iStartX = X : iStartY = Y
            If etFirstDraw Then pEditor.InvertAgent(etCurrentPoint, 0)
            etFirstDraw = True

            ' Screen pixels are converted to map units, and SnapPoint may then move the point to a
            ' nearby snapping target in place.
            etCurrentPoint = pDisplayTrans.ToMapPoint(X, Y)
            Dim blnSnapped As Boolean
            blnSnapped = pSnapEnv.SnapPoint(etCurrentPoint)

            pEditor.InvertAgent(etCurrentPoint, 0)
            ' Keeps the rubber-band line's free end on the snapped point while dragging.
            pNewLineFeedBack.MoveTo(etCurrentPoint)


        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    'mouse DOWN
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try

            ' A fresh feedback is built on each press and bound to the editor's display before
            ' Start.
            bTracking = True
            pNewLineFeedBack = New Display.NewLineFeedback
            pNewLineFeedBack.Display = pEditor.Display
            ' The anchor is the last snapped hover point, not the raw X and Y of the press.
            ptStart = etCurrentPoint
            pNewLineFeedBack.Start(ptStart)

        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711), MsgBoxStyle.OkOnly)

        Finally
        End Try

    End Sub

    'mouse UP
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As ArcMapUI.IMxDocument = Nothing
        Dim pMap As Carto.IMap = Nothing
        Dim pFC As Geodatabase.IFeatureCursor = Nothing
        Dim pFeatLayer As Carto.IFeatureLayer
        Dim pGeoDataset As Geodatabase.IGeoDataset
        Dim pSR As Geometry.ISpatialReference
        Dim pMouseCursor As IMouseCursor
        Dim pEditorCopy As esriEditor.IEditLayers
        Dim i As Long
        Dim pFeatClass As Geodatabase.IFeatureClass

        Try
            bTracking = False

            Dim pApplication As IApplication
            pApplication = AppContext.MxApplication

            pMxDoc = pApplication.Document
            pMap = pMxDoc.FocusMap
            ' The end point is likewise the last snapped point, so the copy runs from one snapped
            ' position to another.
            ptEnd = etCurrentPoint
            pNewLineFeedBack.MoveTo(etCurrentPoint)
            ' Stopping the feedback removes the rubber-band line from the screen.
            Dim newFromLineFeedback As Geometry.IPolyline = pNewLineFeedBack.Stop
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            Dim bOk As Boolean
            ' The copy itself happens in EditorAccess, which receives only the two points and the
            ' focus map.
            bOk = EditorAccess.CopySelectedShapes(ptStart, ptEnd, pMap)

        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(91239) & i, MsgBoxStyle.OkOnly)
        Finally
            ' COM references obtained here are released even when the copy throws.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFC)
            pMouseCursor = Nothing
            pEditorCopy = Nothing
            pFeatLayer = Nothing
            pGeoDataset = Nothing
            pSR = Nothing
            pFeatClass = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Called when the window repaints, to redraw the XOR agent and any active rubber-band line
    ''' onto the given device context.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        'Redraw the permanent graphics and call refresh on the line feedback object
        Dim pApplication As IApplication
        pApplication = AppContext.MxApplication

        Dim pMxDoc As ArcMapUI.IMxDocument
        pMxDoc = pApplication.Document
        ' Any failure is ignored here, following the assumption in the catch below that the edit
        ' session has ended.
        Try
            pEditor.InvertAgent(etCurrentPoint, hDC)
            If Not pNewLineFeedBack Is Nothing Then
                pNewLineFeedBack.Refresh(hDC)
            End If

        Catch ex As System.Exception
            'assume the editor has been stopped/aborted by the user
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub

End Class
End Namespace
