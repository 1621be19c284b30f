' An ArcMap tool that lets the user drag a rectangle over the map and hands the features of a
' chosen layer inside it to GraphicsGenerators.ET_BoundingCircleGraphics. The layer name and a
' target area come from text boxes on AppContext.AppSession. Enabled checks that the named layer
' exists and that its feature class passes a geometry test, and caches the outcome in
' m_layerValid. OnClick caches the focus map's view and display and subscribes to the map's draw
' events. OnMouseDown then does the tracking, spatial query and graphic generation in one pass,
' releasing its COM references in Finally.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports CogoTools

Namespace CytaRen
<ComClass(ETBoundingCircleGraphics.ClassId, ETBoundingCircleGraphics.InterfaceId, ETBoundingCircleGraphics.EventsId), ProgId("CytaRen.ETBoundingCircleGraphics")> Public NotInheritable Class ETBoundingCircleGraphics
    Inherits BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "8388ecb0-ad5e-4681-acc4-f5e79d235b29"
    Public Const InterfaceId As String = "01ab3e6a-4476-4016-b93c-a198aaea2253"
    Public Const EventsId As String = "0a509a37-4332-45cb-8fb6-4eb5ec44b7c8"
#End Region
#Region "Class Instance Declarations"
    ''' <summary>
    ''' Holds the last result of the Enabled check, which OnCreate copies into m_enabled.
    ''' </summary>
    Private m_layerValid As Boolean
    ''' <summary>
    ''' AfterDraw compares this with StringTable entry 94. On a match it issues one refresh and
    ''' moves the state to entry 101.
    ''' </summary>
    Private m_drawState As String

    Private m_activeView As IActiveView

    ''' <summary>
    ''' Typed as Map and declared WithEvents, so assigning the focus map in OnClick attaches the
    ''' AfterDraw handler. No draw events arrive before that assignment.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Private m_displayTransformation As IDisplayTransformation
    Private m_screenDisplay As IScreenDisplay
    ''' <summary>
    ''' Holds the latest pointer position in screen pixels, updated by OnMouseMove.
    ''' </summary>
    Private m_mouseX As Integer
    Private m_mouseY As Integer
    ''' <summary>
    ''' Set to True when OnMouseDown begins a rubber-band drag.
    ''' </summary>
    Private m_tracking As Boolean

#End Region

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(6044)
        m_message = StringTable.GetString(6117)
        m_toolTip = StringTable.GetString(6117)
        m_name = StringTable.GetString(6343)
        m_helpID = 1056
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.b_circle_g1

        ' The cursor is built from embedded resource bytes. If loading fails, the exception is
        ' ignored and m_cursor keeps its prior value.
        Try
            Dim cursorStream As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(cursorStream)
        Catch ex As Exception
        End Try


    End Sub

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
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            Dim chk As Integer
            ' The weighted sum counts entries 5 and 8 twice, as in the COGO fields command. Any
            ' total other than 28 leaves the tool disabled and the hook unstored.
            StringTables.Initialize()
            chk = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If chk <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    ' m_enabled takes whatever the most recent Enabled evaluation left in
                    ' m_layerValid.
                    m_enabled = m_layerValid
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim msgResult As MsgBoxResult = MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub


    Public Overrides ReadOnly Property Enabled() As Boolean
        Get

            Dim f_cnt As Integer
            ' The layer name is trimmed, so a box holding only spaces counts as empty and disables
            ' the tool.
            f_cnt = Len(Trim(AppContext.AppSession.txtLayerName.Text))
            If f_cnt > 0 Then
                Dim layerName As String
                layerName = Trim(AppContext.AppSession.txtLayerName.Text)
                Dim pFeatLayer As IFeatureLayer
                ' A name that matches no feature layer disables the tool and clears the cached
                ' flag.
                pFeatLayer = LayerUtilities.getFeatureLayerByname(layerName)
                If pFeatLayer Is Nothing Then
                    m_layerValid = False
                    Return False
                Else
                    ' FeatureClassHasGeometry receives StringTable entry 64 as its first argument.
                    ' Its Boolean result becomes both the cached flag and the returned value.
                    m_layerValid = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(64), pFeatLayer)
                    Enabled = m_layerValid
                    Exit Property
                End If
            Else
                m_layerValid = False
                Enabled = False
            End If
            Return m_layerValid

        End Get

    End Property

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refresh causes another draw, which raises AfterDraw again. Moving m_drawState to
            ' entry 101 stops that following draw from refreshing once more, so the cycle ends
            ' after one extra redraw.
            Select Case m_drawState
                Case StringTable.GetString(94)
                    m_activeView.Refresh()
                    m_drawState = StringTable.GetString(101)
            End Select
        Catch
            ' The error text joins the Err number, description and source with their labels and
            ' ends with entry 4644.
            Dim msgResult As MsgBoxResult = MsgBox((StringTable.GetString(339) & Err.Number) + (StringTable.GetString(352) & Err.Description) + (StringTable.GetString(357) & Err.Source) & StringTable.GetString(4644), , Nothing)
        End Try
    End Sub

    Public Overrides Sub OnClick()

        Dim app As IApplication
        Dim mxdoc As IMxDocument
        app = CType(AppContext.MxApplication, IApplication)
        mxdoc = CType(app.Document, IMxDocument)
        ' The view, its display transformation and its screen display are cached for later events,
        ' and the same focus map is hooked for draw events. Each click re-reads the current focus
        ' map, so the cached view and the subscription follow it.
        m_activeView = CType(mxdoc.FocusMap, IActiveView)
        m_displayTransformation = m_activeView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(mxdoc.FocusMap, Map)
        m_screenDisplay = m_activeView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try
            Select Case keyCode
                ' F2 opens the help topic named by StringTable entry 5969. Any error from the help
                ' call is ignored.
                Case System.Windows.Forms.Keys.F2
                    Dim helpTopic As String = StringTable.GetString(5969)
                    AppContext.ET_ShowHelp(0, helpTopic)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim a As Boolean
        Dim activeview1 As IActiveView
        Dim a1 As IEnvelope
        Dim feature_class As IFeatureClass
        Dim featureCursor As IFeatureCursor = Nothing
        Dim pFeatLayer As IFeatureLayer
        Dim geodataset As IGeoDataset
        Dim sRef1 As ISpatialReference
        Dim wins As Integer
        Dim mp As IMap = Nothing
        Dim csr As IMouseCursor
        Dim mxdoc As IMxDocument = Nothing
        Dim InvArea As IInvalidArea
        Dim cir As IRubberBand
        Dim area As IArea

        Try
            cir = New RubberEnvelope
            m_tracking = True

            Dim app As IApplication

            app = CType(AppContext.MxApplication, IApplication)
            mxdoc = CType(app.Document, IMxDocument)
            mp = mxdoc.FocusMap
            activeview1 = CType(mp, IActiveView)

            Dim flayerName As String
            Dim tarea As String

            ' Both boxes are read at the moment of the click, so edits to them apply to the next
            ' drag.
            flayerName = Trim(AppContext.AppSession.txtLayerName.Text)
            tarea = AppContext.AppSession.txtTargetArea.Text
            pFeatLayer = LayerUtilities.getFeatureLayerByname(flayerName)

            ' A missing layer or feature class ends the handler silently, and Finally still runs.
            If pFeatLayer Is Nothing Then Exit Sub
            feature_class = pFeatLayer.FeatureClass
            If feature_class Is Nothing Then
                Exit Sub
            End If
            geodataset = CType(feature_class, IGeoDataset)
            sRef1 = geodataset.SpatialReference

            ' TrackNew waits while the user drags and returns the rectangle. Nothing ends the
            ' handler.
            a1 = CType(cir.TrackNew(activeview1.ScreenDisplay, Nothing), IEnvelope)
            If a1 Is Nothing Then Exit Sub

            ' The envelope is tagged with the map's spatial reference before Project, so it can be
            ' converted into the feature class's coordinate system. Without that step, a query in
            ' map coordinates could select the wrong features when the two systems differ.
            a1.SpatialReference = mp.SpatialReference
            a1.Project(sRef1)

            ' Counts the features meeting the spatial relation named by StringTable entry 266
            ' before any cursor is opened. A count of zero or less ends the handler, so the
            ' generator is never called with an empty selection.
            wins = LayerUtilities.ET_GetFeatureCountByGeometry(a1, feature_class, sRef1, StringTable.GetString(266))
            If wins <= 0 Then Exit Sub
            area = CType(a1, IArea)

            ' Button 1 (left) gives False and any other button gives True. For example, a
            ' right-button drag (Button 2) passes True to the generator.
            Select Case Button
                Case 1
                    a = False
                Case Else
                    a = True
            End Select

            ' Uses the same envelope, feature class, spatial reference and relation entry as the
            ' count. The last string-table argument is passed through as given.
            featureCursor = LayerUtilities.ET_SearchByGeometry(a1, feature_class, sRef1, StringTable.GetString(266), StringTable.GetString(474))

            csr = New ESRI.ArcGIS.Framework.MouseCursor
            csr.SetCursor(2)
            ' The generator receives the open cursor, the target-area text, the feature count, the
            ' application reference and the button flag, and its Boolean result overwrites a.
            a = GraphicsGenerators.ET_BoundingCircleGraphics(featureCursor, tarea, wins, CType(AppContext.MxApplication, AppRef), a)

            ' Returning inside Try still runs Finally, which releases the document, map and cursor
            ' COM references and clears the other locals.
            Return

        Catch
            ' The error text follows the same label pattern as the other handlers, ending with
            ' entry 1214.
            Dim msgResult As MsgBoxResult = MsgBox((StringTable.GetString(339) & Err.Number) + (StringTable.GetString(352) & Err.Description) + (StringTable.GetString(357) & Err.Source) & StringTable.GetString(1214), , Nothing)
        Finally
            ArcObjectHelpers.ET_ReleaseObject(mxdoc)
            ArcObjectHelpers.ET_ReleaseObject(mp)
            ArcObjectHelpers.ET_ReleaseObject(featureCursor)
            activeview1 = Nothing
            a1 = Nothing
            cir = Nothing
            pFeatLayer = Nothing
            feature_class = Nothing
            sRef1 = Nothing
            InvArea = Nothing
            csr = Nothing
            geodataset = Nothing

        End Try
    End Sub


    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_mouseX = X
            m_mouseY = Y
        Catch ex As Exception
            ' Only the two field assignments run here, and any error is reported with entry 4754
            ' appended.
            Dim msgResult As MsgBoxResult = MsgBox((StringTable.GetString(339) & Err.Number) + (StringTable.GetString(352) & Err.Description) + (StringTable.GetString(357) & Err.Source) & StringTable.GetString(4754), , Nothing)
        End Try
    End Sub


    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
End Class
End Namespace
