' Implements an ArcMap tool that, once the user drags a rectangle, finds the features of the layer
' named in the session's layer-name box that fall inside it and passes them to
' GraphicsGenerators.ET_RandomGraphicsPl. The features are handed over through a search cursor,
' along with the discriminator text, the number of features found and a stored count. The count
' lives in m_nNumber. It is set through NumericPromptForm either when the tool is clicked or from
' OnKeyUp. OnClick binds the active view, display transformation and map events that OnKeyUp and
' AfterDraw rely on, so it needs to run before them. OnMouseMove keeps the last pointer position
' so that OnKeyUp can map it to map coordinates.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
<ComClass(ETRandomPntOnPlGraphics.ClassId, ETRandomPntOnPlGraphics.InterfaceId, ETRandomPntOnPlGraphics.EventsId), _
ProgId("CytaRen.ETRandomPntOnPlGraphics")> _
Public NotInheritable Class ETRandomPntOnPlGraphics
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    Public Const ClassId As String = "c0954752-d760-4e16-9b69-33b30ad771b6"
    Public Const InterfaceId As String = "b7be7e8c-da58-4441-a05a-5c70814b89a2"
    Public Const EventsId As String = "9998adf8-6c11-4ca1-bed9-34b79ea93a0c"

    ''' <summary>
    ''' Holds the last result computed by Enabled. OnCreate copies whatever value is here into the
    ''' base m_enabled flag.
    ''' </summary>
    Private m_bEnabled As Boolean
    ''' <summary>
    ''' Compared in the AfterDraw handler against a table string, which decides whether that draw
    ''' triggers a refresh.
    ''' </summary>
    Private m_sFlashCmd As String
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' Declared WithEvents so that the AfterDraw handler fires. It is only attached once OnClick
    ''' assigns the focus map to it.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    Private m_pDisplayTrans As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position in screen pixels. OnMouseMove writes m_X and m_Y, and OnKeyUp converts
    ''' them to a map point.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    Private m_bMouseIsDown As Boolean
    ''' <summary>
    ''' Count kept between prompts. It starts at 0, only positive values ever replace it, and it is
    ''' passed to ET_RandomGraphicsPl on each rectangle drag.
    ''' </summary>
    Private m_nNumber As Integer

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
        ' The registration key comes from formatting a table string with the class GUID.
        ' Unregistration builds it the same way, so both address the same entry.
        Dim sKey As String = System.String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = System.String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(10243)
        MyBase.m_message = StringTable.GetString(10310)
        MyBase.m_toolTip = StringTable.GetString(10310)
        MyBase.m_name = StringTable.GetString(10484)
        MyBase.m_helpID = 1056
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.random_pnt_on_pl
        ' If loading the cursor from the resource stream fails, the error is swallowed and the
        ' tool is still constructed without a custom cursor.
        Try
            Dim ms2 As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms2)
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Sums table entries with weights 2, 1, 1 and 2 and compares the result to 28. On any
            ' mismatch the tool is disabled and the application is never bound.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If


            ' A Nothing hook leaves m_enabled as it was. A hook that is not an IMxApplication
            ' disables the tool.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    Me.m_enabled = m_bEnabled
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Recomputed on every poll by the framework. The tool is enabled only when the trimmed layer
    ''' name is non-blank, resolves to a feature layer, and that layer passes
    ''' FeatureClassHasGeometry with the table string 4483.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim bReturn As Boolean

            If Len(Trim(AppContext.AppSession.txtLayerName.Text)) > 0 Then
                Dim strLayer As String
                Dim pLayer As IFeatureLayer
                strLayer = Trim(AppContext.AppSession.txtLayerName.Text)
                pLayer = LayerUtilities.GetFeatureLayerByName(strLayer)
                If pLayer Is Nothing Then
                    m_bEnabled = False
                Else
                    m_bEnabled = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(4483), pLayer)
                End If
            Else
                m_bEnabled = False
            End If

            bReturn = m_bEnabled

            Return bReturn
        End Get
    End Property

    ''' <summary>
    ''' When m_sFlashCmd matches string 94, the handler refreshes the view and switches the flag to
    ''' string 101. Because of that switch, the draw caused by the refresh does not refresh again.
    ''' </summary>
    Private Sub g_pScreenDisplay_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            Select Case m_sFlashCmd
                Case StringTable.GetString(94)
                    m_pActiveView.Refresh()
                    m_sFlashCmd = StringTable.GetString(101)
            End Select
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & CStr(Err.Number) & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub

    Public Overrides Sub OnClick()

        Dim g_pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument

        ' Binds the focus map as the active view, caches its display transformation and screen
        ' display, and attaches the map's events. OnKeyUp depends on m_pDisplayTrans being set
        ' here.
        g_pApp = AppContext.MxApplication
        pDoc = g_pApp.Document
        m_pActiveView = pDoc.FocusMap
        m_pDisplayTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pDoc.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

        Dim obj As New NumericPromptForm
        'Set initial value before popping up the dialog
        Dim dMinimumDistance As Double
        Dim pEnv1 As IEnvelope
        pEnv1 = m_pActiveView.Extent
        ' The prompt is seeded with the current m_nNumber and receives the current view extent.
        dMinimumDistance = obj.getModalResult(StringTable.GetString(9919), m_nNumber, StringTable.GetString(9946), False, pEnv1)

        ' A value that rounds to zero or below keeps the previous count and shows a message.
        If Not (Math.Round(dMinimumDistance) > 0) Then
            MsgBox(StringTable.GetString(6788))
            Exit Sub
        Else
            ' Worked example: an input of 2.4 rounds to 2, so CInt stores 2. An input of 0.5
            ' rounds to 0 under Math.Round's banker's rounding, so it is rejected and the old
            ' count is kept.
            m_nNumber = CInt(dMinimumDistance)
        End If

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Try
            Dim pPt As IPoint
            Dim argEnvelope As IEnvelope

            ' Converts the last pointer position recorded by OnMouseMove from pixels into map
            ' coordinates, then builds an envelope around that point to hand to the prompt.
            pPt = m_pDisplayTrans.ToMapPoint(m_X, m_Y)
            argEnvelope = pPt.Envelope
            argEnvelope.Expand(1.1, 1.1, True)

            ' Key code 83 reopens the count prompt with the same positive-only rule as OnClick.
            ' Key code 113 opens help.
            Select Case keyCode
                Case 83
                    Dim obj As New NumericPromptForm
                    'Set initial value before popping up the dialog
                    Dim dMinimumDistance As Double
                    dMinimumDistance = obj.getModalResult(StringTable.GetString(9919), m_nNumber, StringTable.GetString(9946), False, argEnvelope)

                    If Not (Math.Round(dMinimumDistance) > 0) Then
                        MsgBox(StringTable.GetString(6788))
                        Exit Sub
                    Else
                        m_nNumber = CInt(dMinimumDistance)
                    End If

                Case 113
                    AppContext.ET_ShowHelp(0, StringTable.GetString(5969))
            End Select

        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Flow: resolve the named layer and its feature class, let the user drag a rectangle, then
    ''' move the rectangle into the layer's coordinate system. Next, count and fetch the features it
    ''' intersects and pass them to the generator. Every early Exit Sub still runs the Finally
    ''' block.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim bSuccess As Boolean

        Dim g_pActiveView As IActiveView
        Dim g_pEnvelope As IEnvelope
        Dim g_pFeatCls As IFeatureClass
        Dim g_pFeatCur As IFeatureCursor
        Dim g_pLayer As IFeatureLayer
        Dim g_pGeoDset As IGeoDataset
        Dim g_pSpatialRef As ISpatialReference
        Dim g_pMap As IMap
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim g_pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim g_pMouseCursor As IMouseCursor
        pMxDoc = Nothing
        g_pMap = Nothing
        g_pFeatCur = Nothing
        Dim g_pRubberBand As IRubberBand

        Try
            g_pRubberBand = New RubberEnvelope

            m_bMouseIsDown = True

            Dim g_App As ESRI.ArcGIS.Framework.IApplication
            Dim tmpLayer As String, tmpGroup As String
            Dim nNumber As Integer
            g_App = AppContext.MxApplication
            pMxDoc = g_App.Document
            g_pMap = pMxDoc.FocusMap
            g_pActiveView = g_pMap
            Dim pVertices As IArea

            tmpLayer = AppContext.AppSession.txtLayerName.Text
            tmpGroup = AppContext.AppSession.txtDiscriminator.Text

            g_pLayer = LayerUtilities.GetFeatureLayerByName(tmpLayer)
            ' A missing layer or feature class ends the drag silently, without a message.
            If g_pLayer Is Nothing Then Exit Sub

            g_pFeatCls = g_pLayer.FeatureClass
            If g_pFeatCls Is Nothing Then Exit Sub

            g_pGeoDset = g_pFeatCls
            g_pSpatialRef = g_pGeoDset.SpatialReference

            ' TrackNew blocks while the user drags on the screen display. It returns the rectangle
            ' in map coordinates, or Nothing when no rectangle is produced.
            g_pEnvelope = g_pRubberBand.TrackNew(pMxDoc.ActiveView.ScreenDisplay, Nothing)
            If g_pEnvelope Is Nothing Then Exit Sub

            ' The envelope is first tagged with the map's spatial reference so that Project has a
            ' source system, then reprojected to the feature class's. This way the query compares
            ' against stored coordinates.
            g_pEnvelope.SpatialReference = g_pMap.SpatialReference
            g_pEnvelope.Project(g_pSpatialRef)

            ' The feature count is taken first so that a rectangle containing no features exits
            ' before any cursor is opened. The same count is later passed to the generator.
            nNumber = LayerUtilities.ET_GetFeatureCountByGeometry(g_pEnvelope, g_pFeatCls, g_pSpatialRef, StringTable.GetString(266))
            If nNumber <= 0 Then
                Exit Sub
            End If

            pVertices = g_pEnvelope

            g_pFeatCur = LayerUtilities.ET_SearchByGeometry(g_pEnvelope, g_pFeatCls, g_pSpatialRef, StringTable.GetString(266), StringTable.GetString(474))

            g_pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            g_pMouseCursor.SetCursor(2)
            ' Receives the cursor over the selected features, the discriminator text, the feature
            ' count and the stored count m_nNumber.
            bSuccess = GraphicsGenerators.ET_RandomGraphicsPl(g_pFeatCur, tmpGroup, nNumber, m_nNumber, AppContext.MxApplication)

            Exit Sub
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) _
                   & CStr(Err.Number) _
                   & StringTable.GetString(352) _
                   & Err.Description _
                   & StringTable.GetString(357) _
                   & Err.Source _
                   & StringTable.GetString(1214))
        Finally
            ' Runs on every exit path. It releases the document, the map and the feature cursor
            ' through ET_ReleaseObject, then drops the remaining local references.
            Dim objRelease As Object = pMxDoc
            ArcObjectHelpers.ET_ReleaseObject(objRelease)
            objRelease = g_pMap
            ArcObjectHelpers.ET_ReleaseObject(objRelease)
            objRelease = g_pFeatCur
            ArcObjectHelpers.ET_ReleaseObject(objRelease)
            g_pActiveView = Nothing
            g_pEnvelope = Nothing
            g_pRubberBand = Nothing
            g_pLayer = Nothing
            g_pFeatCls = Nothing
            g_pSpatialRef = Nothing
            g_pInvalidArea = Nothing
            g_pMouseCursor = Nothing
            g_pGeoDset = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Only records the position. OnKeyUp reads it later, so a key press maps to wherever
            ' the pointer last moved.
            m_X = X
            m_Y = Y
        Catch ex1 As Exception
            MsgBox(StringTable.GetString(339) _
                   & CStr(Err.Number) _
                   & StringTable.GetString(352) _
                   & Err.Description _
                   & StringTable.GetString(357) _
                   & Err.Source _
                   & StringTable.GetString(4754))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
End Namespace
