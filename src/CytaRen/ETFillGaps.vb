' An ArcMap editing tool that lets the user drag a rectangle over the current edit layer and runs
' a PolygonBuilder routine on the features inside it, all within one edit operation. Whether the
' tool is enabled follows the editor: the start-editing and stop-editing events check whether the
' current edit layer is valid, and Enabled reports that cached flag. OnClick caches the focus
' map's display transformation, and OnKeyUp needs it. Mouse moves record the pointer position, so
' pressing the A key opens a prompt near that spot to pick the gap method stored in settings. Each
' drag reads that method again.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports CogoTools


Namespace CytaRen
''' <summary>
''' Exposed to COM through the three GUID constants and the ProgId, which ArcMap uses to find and
''' create the tool; BaseTool supplies the command plumbing and this class overrides its hooks.
''' </summary>
<ComClass(ETFillGaps.ClassId, ETFillGaps.InterfaceId, ETFillGaps.EventsId), ProgId("CytaRen.ETFillGaps")> _
Public NotInheritable Class ETFillGaps
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    ''' <summary>
    ''' These GUIDs are the tool's COM identity; changing any of them makes it a different COM class
    ''' that must be registered again.
    ''' </summary>
    Public Const ClassId As String = "c84ec29a-edf9-4f95-bc13-8849d6fb22af"
    Public Const InterfaceId As String = "e9cd27d1-3f5b-4a19-b4cc-75893177c66e"
    Public Const EventsId As String = "4f59f6cf-ae24-4cf8-bfb0-fc1f980f243a"


    ''' <summary>
    ''' Fills the BaseTool display fields from the string table and resources; only the cursor load
    ''' sits in a Try, and a failure there is swallowed so the tool still constructs with whatever
    ''' cursor the base class holds.
    ''' </summary>
    Public Sub New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(87256)
        MyBase.m_message = StringTable.GetString(87402)
        MyBase.m_toolTip = StringTable.GetString(87622)
        MyBase.m_name = StringTable.GetString(87936)
        MyBase.m_helpID = 1021
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.fill_gaps2

        Try

            ' The cursor resource is a byte array, so it is wrapped in a MemoryStream for the
            ' Cursor constructor.
            Dim s As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            Dim mypointer As New System.Windows.Forms.Cursor(s)
            MyBase.m_cursor = mypointer

        Catch ex As Exception
        End Try


    End Sub


    Private m_editor As ESRI.ArcGIS.Editor.IEditor


#Region "COM Registration Function(s)"
    <ComVisible(False), ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' Builds the registry key by formatting a string-table template with the class GUID and hands
    ''' it to MxCommands; unregistration formats the identical key so the two stay paired.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region
#End Region
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            StringTables.Initialize()
            ' A weighted sum of IntTableA entries must equal 28; otherwise the tool disables
            ' itself and skips wiring up the editor.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Return
            End If

            If Not (hook Is Nothing) Then

                Dim pMxApp As IMxApplication

                ' Only an IMxApplication host is accepted; any other hook leaves the tool
                ' disabled.
                pMxApp = TryCast(hook, IMxApplication)
                If pMxApp Is Nothing Then
                    MyBase.m_enabled = False
                    Return
                End If

                CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)

                m_editor = EditorAccess.GetEditor()

                ' Assigning the WithEvents field subscribes the start-editing and stop-editing
                ' handlers below.
                m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)

                ' m_canEnable is only set by the start- and stop-editing handlers, so it stays
                ' False until one of them has run.
                MyBase.m_enabled = m_canEnable


            End If
        Catch ex As Exception
            Dim s As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    'The app calls Enabled to inquire whether this tool should be enabled and can include your customized logic.

    Private m_canEnable As Boolean
#Region "events"


    ''' <summary>
    ''' Returns the flag cached by the editing events, so the layer check runs only when editing
    ''' starts or stops, not on every query.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get


            Enabled = m_canEnable
        End Get
    End Property


    ''' <summary>
    ''' Runs on OnStartEditing. It sets whether the current edit layer passes IsValidEditLayer for
    ''' string 1992. An exception forces the tool disabled.
    ''' </summary>
    Private Sub IHelperPublishTabInfoEvents_OnEditorChanged() Handles m_pEditorEvents.OnStartEditing

        Try
            m_canEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch ex As Exception


            m_canEnable = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try

    End Sub

    ''' <summary>
    ''' Runs on OnStopEditing and repeats the same validity check; unlike the start handler, an
    ''' exception here leaves m_canEnable at its previous value.
    ''' </summary>
    Private Sub IHelperPublishTabInfoEvents_OnDocumentChanged() Handles m_pEditorEvents.OnStopEditing

        Try

            m_canEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch ex As Exception

            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try

    End Sub


    ''' <summary>
    ''' Subscribed only once OnClick has set m_pActiveViewEvents. When m_refreshState equals string
    ''' 94, it refreshes the view once and moves the state to string 101, so the redraw caused by
    ''' that refresh does not trigger yet another refresh.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_refreshState = StringTable.GetString(94) Then
                m_activeView.Refresh()
                m_refreshState = StringTable.GetString(101)
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub
#End Region
    Private m_refreshState As String
    Private m_activeView As ESRI.ArcGIS.Carto.IActiveView
    Private m_displayTransform As ESRI.ArcGIS.Display.IDisplayTransformation
    Private m_screenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Caches the focus map's view, display transformation and screen display, and hooks its
    ''' AfterDraw event; until this has run, m_displayTransform is Nothing and OnKeyUp falls into
    ''' its Catch.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pApp As IApplication

        Dim pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        pApp = CType(CogoTools.AppContext.MxApplication, IApplication)
        pMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        m_activeView = pMxDocument.FocusMap
        m_displayTransform = m_activeView.ScreenDisplay.DisplayTransformation
        Me.m_pActiveViewEvents = CType(pMxDocument.FocusMap, ESRI.ArcGIS.Carto.Map)
        m_screenDisplay = m_activeView.ScreenDisplay
    End Sub


    ''' <summary>
    ''' Converts the last recorded pointer position from pixels to map coordinates so the prompt
    ''' form receives an envelope at the pointer.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Try

            Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
            Dim pPnt As ESRI.ArcGIS.Geometry.IPoint
            pPnt = m_displayTransform.ToMapPoint(m_mouseX, m_mouseY)
            pEnv = pPnt.Envelope

            pEnv.Expand(1.1, 1.1, True)


            Select Case keyCode
                ' Key code 65 is the A key. The form starts with the saved gap method selected, a
                ' non-empty answer replaces that method, and the settings are saved either way.
                Case 65


                    Dim str As String
                    str = SettingsAccess.Settings.Gaps_Method
                    Dim f As New ComboPromptOptionsForm()
                    str = f.getModalResult(StringTable.GetString(87256), StringTable.GetString(87275), str, pEnv, StringTable.GetString(87302))
                    If Len(str) > 0 Then
                        SettingsAccess.Settings.Gaps_Method = str
                    End If
                    SettingsAccess.Settings.Save()


            End Select
        Catch ex As Exception

            MsgBox(Err.Description & StringTable.GetString(106))

        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub


    ''' <summary>
    ''' Lets the user drag a rectangle, finds edit-layer features inside it, and runs the gap
    ''' routine on them as one edit operation. Early returns still pass through Finally, so the
    ''' listed COM objects are released on every path.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim varopp As Boolean
        Dim rcrder As Long
        Dim numfeatures As Integer


        Dim pApp As IApplication
        Dim pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim pRubberEnvelope As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pRubberBand As ESRI.ArcGIS.Display.IRubberBand = New ESRI.ArcGIS.Display.RubberEnvelopeClass
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope

        Dim pEditor As ESRI.ArcGIS.Editor.IEditor
        Dim pEditlayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatureclass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pMexCrs As ESRI.ArcGIS.Framework.IMouseCursor

        Dim bOpStarted As Boolean = False
        Try


            pEditor = EditorAccess.GetEditor()
            m_isTracking = True
            pEditor = EditorAccess.GetEditor()

            pApp = CType(CogoTools.AppContext.MxApplication, IApplication)
            pMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            pMap = pMxDocument.FocusMap
            pActiveView = CType(pMap, ESRI.ArcGIS.Carto.IActiveView)
            pEditlayers = CType(pEditor, ESRI.ArcGIS.Editor.IEditLayers)
            pRubberBand = New ESRI.ArcGIS.Display.RubberEnvelopeClass
            ' TrackNew waits while the user drags and returns the rectangle as an envelope;
            ' m_isTracking is True just around this call.
            pEnv = CType(pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing), ESRI.ArcGIS.Geometry.IEnvelope)

            m_isTracking = False

            ' Nothing here means no rectangle came back, so nothing is searched or edited.
            If pEnv Is Nothing Then
                Return
            End If


            pFeatureLayer = pEditlayers.CurrentLayer


            pFeatureclass = pFeatureLayer.FeatureClass


            pGeoDataset = CType(pFeatureclass, ESRI.ArcGIS.Geodatabase.IGeoDataset)
            pSpatialReference = pGeoDataset.SpatialReference

            ' The rectangle is tagged with the map's spatial reference and then projected into the
            ' feature class's. The count and search then compare coordinates in the layer's own
            ' system even when the map uses a different projection.
            pEnv.SpatialReference = pMap.SpatialReference

            pEnv.Project(pSpatialReference)

            numfeatures = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureclass, pSpatialReference, StringTable.GetString(266))

            ' A count of zero or less ends the click before any edit operation starts, so nothing
            ' is added to the undo history.
            Select Case numfeatures

                Case Is <= 0

                    Return

                Case Else

            End Select

            Dim pid As String
            ' The gap method is read on every drag, so a choice made with the A key applies to the
            ' next rectangle.
            pid = SettingsAccess.Settings.Gaps_Method

            pRubberEnvelope = New ESRI.ArcGIS.Carto.InvalidArea
            pRubberEnvelope.Display = pEditor.Display

            ' bOpStarted records that an operation is open, so the Catch aborts only an operation
            ' that was actually started.
            pEditor.StartOperation()
            bOpStarted = True

            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureclass, pSpatialReference, StringTable.GetString(266), StringTable.GetString(474))

            pMexCrs = New ESRI.ArcGIS.Framework.MouseCursor
            pMexCrs.SetCursor(2)
            ' The wait cursor is shown while PolygonBuilder works on the layer within pEnv.
            ' pRubberEnvelope, bound to the editor's display, is passed in and is afterwards
            ' invalidated across all screen caches so that the area redraws.
            varopp = PolygonBuilder.ETGridHighlightSelected(pFeatureLayer, pEnv, pRubberEnvelope, Nothing, True, pid, CogoTools.AppContext.MxApplication)

            pRubberEnvelope.Invalidate(ESRI.ArcGIS.Display.esriScreenCache.esriAllScreenCaches)
            ' Closing the operation under the string-table label makes the whole change a single
            ' undo step; the layer's attribute table is then refreshed.
            pEditor.StopOperation(StringTable.GetString(87379))
            bOpStarted = False
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)

        Catch ex As Exception
            ' Aborting rolls back the edits made since StartOperation.
            If bOpStarted Then pEditor.AbortOperation()

            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(76927) & rcrder)
        Finally

            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberBand = Nothing
            pEditlayers = Nothing
            pFeatureLayer = Nothing
            pFeatureclass = Nothing
            pSpatialReference = Nothing
            pRubberEnvelope = Nothing
            pMexCrs = Nothing
            pGeoDataset = Nothing

        End Try

    End Sub
    Private m_mouseY As Integer
    Private m_mouseX As Integer
    ''' <summary>
    ''' Stores the pointer position in pixels for OnKeyUp, whose arguments carry no coordinates.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try

            m_mouseX = X
            m_mouseY = Y

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub


    Private m_isTracking As Boolean

End Class
End Namespace
