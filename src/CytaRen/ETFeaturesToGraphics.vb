' Provides an ArcMap tool that converts the features inside a dragged rectangle into graphics,
' plus a small arc data class. When clicked, the tool caches the focus map, its screen display and
' its display transformation, and subscribes to the map's draw events. A mouse press starts a
' rubber-band rectangle, projects it into the layer's spatial reference, and counts and selects
' the features of the layer chosen in the session's layer box. The resulting cursor goes to
' GraphicsGenerators, along with the target layer name from the second layer box. Enabled decides
' availability from the chosen layer, and OnCreate also depends on the StringTables check passing.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports CogoTools

Namespace CytaRen

    ''' <summary>
    ''' The ComClass attribute binds the class to the three GUID constants below, so changing any of
    ''' them gives the tool a new COM identity that earlier registrations no longer match.
    ''' </summary>
    <ComClass(ETFeaturesToGraphics.ClassId, ETFeaturesToGraphics.InterfaceId, ETFeaturesToGraphics.EventsId), _
    ProgId("CytaRen.ETFeaturesToGraphics")> _
    Public NotInheritable Class ETFeaturesToGraphics
        Inherits BaseTool

#Region "COM GUIDs"
        Public Const ClassId As String = "150cc523-a020-4c93-aee2-3f7ed584a983"
        Public Const InterfaceId As String = "2e7443ee-c9a4-458c-8deb-b42109be7f97"
        Public Const EventsId As String = "e2983f81-59e5-450b-8e2b-3e6f92618402"
#End Region

        ''' <summary>
        ''' Cached result of the last Enabled evaluation; OnCreate copies this value into the base
        ''' enabled flag.
        ''' </summary>
        Private _isEnabled As Boolean
        ''' <summary>
        ''' Compared in the AfterDraw handler to decide whether one extra refresh is due.
        ''' </summary>
        Private _Toolname As String

        ''' <summary>
        ''' Set in OnClick from the focus map; AfterDraw refreshes through it, so it is Nothing
        ''' until the tool has been clicked once.
        ''' </summary>
        Private m_pActiveView As IActiveView

        ''' <summary>
        ''' Declared WithEvents so that assigning a map in OnClick hooks the AfterDraw handler to
        ''' that map's events.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As Map

        Private m_pDispTrans As IDisplayTransformation
        Private m_pScreenDisplay As IScreenDisplay

        ''' <summary>
        ''' Last mouse position reported by OnMouseMove, in screen pixels.
        ''' </summary>
        Private iPosX As Integer
        Private iPosY As Integer
        ''' <summary>
        ''' Set to True at the start of each mouse press.
        ''' </summary>
        Private _EscActive As Boolean

        '///////////////////////////////////////////////////////////////////////////////////////
        Public Sub New()
            ' Every caption, message, tooltip and name comes from StringTable by index, so the
            ' visible texts change with the table rather than the code.
            MyBase.m_category = StringTable.GetString(71)
            MyBase.m_caption = StringTable.GetString(8381)
            MyBase.m_message = StringTable.GetString(8422)
            MyBase.m_toolTip = StringTable.GetString(8422)
            MyBase.m_name = StringTable.GetString(8572)
            MyBase.m_helpID = 1056
            MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
            MyBase.m_bitmap = ToolImageResources.f_g2


            ' The cursor is built from an embedded image resource read through a memory stream;
            ' any failure is swallowed and leaves m_cursor unassigned.
            Try
                Dim memoryStream As IO.MemoryStream
                memoryStream = New IO.MemoryStream(ToolImageResources.Select_Rect_ET)
                MyBase.m_cursor = New System.Windows.Forms.Cursor(memoryStream)
            Catch ex As Exception

            End Try

        End Sub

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

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim sKeyName As String
            ' The registry key name is made by inserting the type's GUID into the format string at
            ' table index 1; unregistration builds the same key the same way so that both match.
            sKeyName = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Register(sKeyName)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKeyName As String
            sKeyName = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Unregister(sKeyName)
        End Sub
#End Region

        Public Overrides Sub OnCreate(ByVal hook As Object)
            '======================================================================
            ' Purpose: Hooks the application and initializes the objects.
            '======================================================================

            Try

                ' StringTables must be initialized before IntTableA is read on the next line.
                StringTables.Initialize()

                ' Rückkehr, falls die Initialisierung fehlschlägt
                Dim verified As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
                ' If the weighted sum of the four table entries is not 28, the tool disables
                ' itself and skips hooking the application.
                If (verified <> 28) Then
                    MyBase.m_enabled = False
                    Exit Sub
                End If

                ' Zugriff auf die Anwendung
                If Not hook Is Nothing Then
                    ' Only an ArcMap application hook is accepted; any other hook type disables
                    ' the tool, and a Nothing hook leaves the enabled flag untouched.
                    If TypeOf hook Is IMxApplication Then
                        ' Application
                        CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                        ' Takes whatever Enabled last cached, since nothing else in this class
                        ' sets _isEnabled.
                        MyBase.m_enabled = _isEnabled
                    Else
                        MyBase.m_enabled = False
                    End If
                End If
            Catch

                ' Fehlercode
                Dim tmpMsg As MsgBoxResult = _
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            End Try

        End Sub

        Public Overrides ReadOnly Property Enabled() As Boolean 'For ICommand
            Get
                ' The tool is available only when the session's layer box holds non-blank text
                ' naming an existing feature layer whose class passes the geometry test.
                If Len(Trim(CogoTools.AppContext.AppSession.cboLayer.Text)) > 0 Then
                    Dim pQLayer As IFeatureLayer
                    pQLayer = LayerUtilities.GetFeatureLayerByName(Trim(CogoTools.AppContext.AppSession.cboLayer.Text))
                    ' Exit Property returns the property's default value, so a missing layer
                    ' yields False while also updating the cache.
                    If (pQLayer Is Nothing) Then
                        _isEnabled = False
                        Exit Property
                    End If
                    ' The geometry type to require is the text at table index 64, passed to
                    ' LayerUtilities together with the layer.
                    _isEnabled = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(64), pQLayer)
                Else
                    _isEnabled = False
                End If

                Enabled = _isEnabled
            End Get
        End Property

        Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

            Try
                ' The refresh below triggers a new draw, so _Toolname is switched to another table
                ' value right after it. This stops the next AfterDraw from refreshing again in an
                ' endless loop.
                If _Toolname = StringTable.GetString(94) Then
                    m_pActiveView.Refresh()

                    _Toolname = StringTable.GetString(101)
                End If

            Catch
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
                 & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
            End Try

        End Sub

        ' Quelle : ArcGisUsing VBA A01146  Using ICommand and OnClick

        Public Overrides Sub OnClick()

            Dim pApp As IApplication
            ' OnClick refreshes the cached view, transformation and display each time, so they
            ' follow whichever map currently has focus.
            pApp = CogoTools.AppContext.MxApplication
            Dim pMxDoc As IMxDocument

            pMxDoc = pApp.Document
            m_pActiveView = pMxDoc.FocusMap
            m_pDispTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
            ' Die Map anwählen
            m_pActiveViewEvents = pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay

        End Sub

        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, _
                    ByVal shift As Integer)
            Try
                ' Only key code 113 is handled: it opens help with the topic text at table index
                ' 5969, and any error from the help call is ignored.
                If keyCode = 113 Then
                    CogoTools.AppContext.ET_ShowHelp(0, StringTable.GetString(5969))
                End If
            Catch ex As System.Exception
            End Try
        End Sub

        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, _
                    ByVal shift As Integer)

        End Sub


        'Begin Tool 150 ET - Umwandeln der Features in Grafiken
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, _
                    ByVal Shift As Integer, _
                    ByVal X As Integer, _
                    ByVal Y As Integer)

            Dim bResult As Boolean
            Dim lResult As Integer
            Dim pActiveView As IActiveView
            Dim pEnvelope As IEnvelope
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeatureLayer As IFeatureLayer
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialReference As ISpatialReference
            Dim pMap As IMap = Nothing
            Dim pCursor As IMouseCursor
            Dim pMxDoc As IMxDocument = Nothing

            Try
                Dim pRubberBand As IRubberBand
                ' A fresh rubber-band envelope is created on every press, so there is no rectangle
                ' state shared between clicks.
                pRubberBand = New ESRI.ArcGIS.Display.RubberEnvelope
                _EscActive = True

                Dim pApp As IApplication = CogoTools.AppContext.MxApplication
                pMxDoc = pApp.Document
                ' Die Map anwählen
                pMap = pMxDoc.FocusMap
                pActiveView = pMap

                Dim pArea As IArea
                Dim pLayer As String = CogoTools.AppContext.AppSession.cboLayer.Text
                Dim pLayerET As String = CogoTools.AppContext.AppSession.cboLayerET.Text

                ' The source layer is looked up by the raw box text here, while Enabled trims it;
                ' if no layer or no feature class is found, the press ends silently.
                pFeatureLayer = LayerUtilities.GetFeatureLayerByName(pLayer)

                If pFeatureLayer Is Nothing Then Exit Sub

                ' Get the layer's feature class
                pFeatureClass = pFeatureLayer.FeatureClass

                If pFeatureClass Is Nothing Then Exit Sub

                pGeoDataset = pFeatureClass
                pSpatialReference = pGeoDataset.SpatialReference
                ' TrackNew lets the user drag the rectangle on the screen display; a Nothing
                ' result ends the press without any search.
                pEnvelope = pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing)
                If pEnvelope Is Nothing Then Exit Sub

                ' The envelope is tagged with the map's spatial reference first, because Project
                ' needs a known source reference to convert into the feature class's reference.
                pEnvelope.SpatialReference = pMap.SpatialReference
                pEnvelope.Project(pSpatialReference)

                ' Features are counted first so that an empty rectangle (count zero or below)
                ' exits before a search cursor is opened.
                lResult = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClass, pSpatialReference, StringTable.GetString(266))
                If lResult <= 0 Then Exit Sub

                pArea = pEnvelope
                ' The search uses the same rectangle, spatial reference and table index 266 value
                ' as the count, so the cursor should return the counted features; index 474
                ' supplies an extra argument.
                pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClass, pSpatialReference, StringTable.GetString(266), StringTable.GetString(474))
                pCursor = New MouseCursor
                pCursor.SetCursor(2)

                ' Ownership of the cursor's iteration passes to the generator, which also receives
                ' the target layer name and the count from the earlier step.
                bResult = GraphicsGenerators.ET_FeaturesToGraphicsRun(pFeatureCursor, pLayerET, lResult, CogoTools.AppContext.MxApplication)

            Catch
                Dim tmpMsg As MsgBoxResult = _
               MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
                & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
            Finally
                ' The document, map and cursor are released in Finally on every exit path,
                ' including the early Exit Sub returns; the cursor may still be Nothing at that
                ' point.
                Dim ObjReturn As Object = pMxDoc : ArcObjectHelpers.ET_ReleaseObject(ObjReturn)
                ObjReturn = pMap : ArcObjectHelpers.ET_ReleaseObject(ObjReturn)
                ObjReturn = pFeatureCursor : ArcObjectHelpers.ET_ReleaseObject(ObjReturn)

            End Try
            'End Tool 150 ET - umwandeln der Features in Grafiken

        End Sub


        Public Overrides Sub OnMouseMove(ByVal Button As Integer, _
                    ByVal Shift As Integer, _
                    ByVal X As Integer, _
                    ByVal Y As Integer)
            ' Position der Maus abfühlen
            Try
                ' Only stores the position; no drawing happens on mouse move.
                iPosX = X
                iPosY = Y
            Catch ex As Exception
                Dim tmpMsg As MsgBoxResult = _
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) _
                           & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
            End Try
        End Sub

        Public Overrides Sub OnMouseUp(ByVal Button As Integer, _
                    ByVal Shift As Integer, _
                    ByVal X As Integer, _
                    ByVal Y As Integer)


        End Sub

    End Class


    ''' <summary>
    ''' Holds the geometry of one arc: start and end angles, start, end and center coordinates, and
    ''' radius, each readable and writable through a property.
    ''' </summary>
    Public Class ETFillet
        Protected _arcStartAngle As Double
        Protected _arcEndAngle As Double
        Protected _arcStartX As Double
        Protected _arcStartY As Double
        Protected _arcEndX As Double
        Protected _arcEndY As Double
        Protected _arcCenterX As Double
        Protected _arcCenterY As Double
        Protected _arcRadius As Double

        Public Sub New()
            ' default constructor
        End Sub

        ''' <summary>
        ''' Copies all nine values as given, with no check that the points lie on the circle or that
        ''' the radius matches the center-to-point distance.
        ''' </summary>
        Public Sub New(ByVal arcStartAngle As Double, _
                       ByVal arcEndAngle As Double, _
                       ByVal arcStartX As Double, _
                       ByVal arcStartY As Double, _
                       ByVal arcEndX As Double, _
                       ByVal arcEndY As Double, _
                       ByVal arcCenterX As Double, _
                       ByVal arcCenterY As Double, _
                       ByVal arcRadius As Double)
            _arcStartAngle = arcStartAngle
            _arcEndAngle = arcEndAngle
            _arcStartX = arcStartX
            _arcStartY = arcStartY
            _arcEndX = arcEndX
            _arcEndY = arcEndY
            _arcCenterX = arcCenterX
            _arcCenterY = arcCenterY
            _arcRadius = arcRadius
        End Sub

        ''' <summary>
        ''' Each property reads and writes its backing field directly, so the fields can drift out
        ''' of agreement with one another after single updates.
        ''' </summary>
        Public Property arcStartAngle() As Double
            Get
                Return _arcStartAngle
            End Get
            Set(ByVal value As Double)
                _arcStartAngle = value
            End Set
        End Property
        Public Property arcEndAngle() As Double
            Get
                Return _arcEndAngle
            End Get
            Set(ByVal value As Double)
                _arcEndAngle = value
            End Set
        End Property
        Public Property arcStartX() As Double
            Get
                Return _arcStartX
            End Get
            Set(ByVal value As Double)
                _arcStartX = value
            End Set
        End Property
        Public Property arcStartY() As Double
            Get
                Return _arcStartY
            End Get
            Set(ByVal value As Double)
                _arcStartY = value
            End Set
        End Property
        Public Property arcEndX() As Double
            Get
                Return _arcEndX
            End Get
            Set(ByVal value As Double)
                _arcEndX = value
            End Set
        End Property
        Public Property arcEndY() As Double
            Get
                Return _arcEndY
            End Get
            Set(ByVal value As Double)
                _arcEndY = value
            End Set
        End Property
        Public Property arcCenterX() As Double
            Get
                Return _arcCenterX
            End Get
            Set(ByVal value As Double)
                _arcCenterX = value
            End Set
        End Property
        Public Property arcCenterY() As Double
            Get
                Return _arcCenterY
            End Get
            Set(ByVal value As Double)
                _arcCenterY = value
            End Set
        End Property
        Public Property arcRadius() As Double
            Get
                Return _arcRadius
            End Get
            Set(ByVal value As Double)
                _arcRadius = value
            End Set
        End Property
    End Class

End Namespace
