' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Display): interfaces and enums of displays, display
' transformation, feedbacks, rubber bands, symbols and colours. Written for this project; it is not
' ESRI's code.
Option Strict Off

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Enum esriScreenCache
        esriAllScreenCaches = -1
        esriNoScreenCache = -2
        esriScreenRecording = -3
    End Enum

    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
        esriSLSDash = 1
        esriSLSDot = 2
        esriSLSDashDot = 3
        esriSLSDashDotDot = 4
        esriSLSNull = 5
        esriSLSInsideFrame = 6
    End Enum

    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
        esriSMSSquare = 1
        esriSMSCross = 2
        esriSMSX = 3
        esriSMSDiamond = 4
    End Enum

    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
        esriSFSHollow = 1
        esriSFSHorizontal = 2
        esriSFSVertical = 3
        esriSFSForwardDiagonal = 4
        esriSFSBackwardDiagonal = 5
        esriSFSCross = 6
        esriSFSDiagonalCross = 7
    End Enum

    Public Enum esriArrowMarkerStyle
        esriAMSPlain = 0
    End Enum

    Public Enum esriRasterOpCode
        esriROPBlack = 1
        esriROPNotMergePen = 2
        esriROPMaskNotPen = 3
        esriROPNotCopyPen = 4
        esriROPMaskPenNot = 5
        esriROPNot = 6
        esriROPXOrPen = 7
        esriROPNotMaskPen = 8
        esriROPMaskPen = 9
        esriROPNotXOrPen = 10
        esriROPNOP = 11
        esriROPMergeNotPen = 12
        esriROPCopyPen = 13
        esriROPMergePenNot = 14
        esriROPMergePen = 15
        esriROPWhite = 16
    End Enum

    ' ---- colours and symbols ----

    Public Interface IColor
        Property RGB As Integer
        Property Transparency As Byte
        Property UseWindowsDithering As Boolean
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Interface ISymbol
        Property ROP2 As esriRasterOpCode
    End Interface

    Public Interface ILineSymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
        Property Style As esriSimpleLineStyle
    End Interface

    Public Interface IMarkerSymbol
        Property Angle As Double
        Property Color As IColor
        Property Size As Double
        Property XOffset As Double
        Property YOffset As Double
    End Interface

    Public Interface ISimpleMarkerSymbol
        Inherits IMarkerSymbol
        Property Style As esriSimpleMarkerStyle
        Property Outline As Boolean
        Property OutlineColor As IColor
        Property OutlineSize As Double
    End Interface

    Public Interface IArrowMarkerSymbol
        Inherits IMarkerSymbol
        Property Style As esriArrowMarkerStyle
        Property Length As Double
        Property Width As Double
    End Interface

    Public Interface IFillSymbol
        Property Color As IColor
        Property Outline As ILineSymbol
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style As esriSimpleFillStyle
    End Interface

    ' ---- display and transformation ----

    ''' <summary>Converts between device units (pixels, y downwards) and map units.</summary>
    Public Interface IDisplayTransformation
        Function ToMapPoint(x As Integer, y As Integer) As IPoint
        Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer)
        Property DeviceFrame As tagRECT
        Property VisibleBounds As IEnvelope
        Property Bounds As IEnvelope
        Function ToMapDistance(deviceDistance As Double) As Double
        Function FromMapDistance(mapDistance As Double) As Double
        Property Resolution As Double
        Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        ReadOnly Property hDC As Integer
        Sub StartDrawing(hDC As Integer, cacheID As Short)
        Sub FinishDrawing()
        Sub SetSymbol(sym As ISymbol)
        Sub DrawPoint(geometry As IGeometry)
        Sub DrawMultipoint(geometry As IGeometry)
        Sub DrawPolyline(geometry As IGeometry)
        Sub DrawPolygon(geometry As IGeometry)
        Sub DrawRectangle(rectangle As IEnvelope)
        Sub DrawText(geometry As IGeometry, text As String)
    End Interface

    Public Interface IScreenDisplay
        Inherits IDisplay
        ReadOnly Property hWnd As Integer
        Property ActiveCache As Short
        Sub Invalidate(rect As IEnvelope, eraseBackground As Boolean, cacheIndex As Short)
        Sub UpdateWindow()
    End Interface

    ''' <summary>The application's display: the members of a screen display, reached through IMxApplication.</summary>
    Public Interface IAppDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        ReadOnly Property hDC As Integer
        ReadOnly Property hWnd As Integer
        Property ActiveCache As Short
        Sub StartDrawing(hDC As Integer, cacheID As Short)
        Sub FinishDrawing()
        Sub SetSymbol(sym As ISymbol)
        Sub DrawPoint(geometry As IGeometry)
        Sub DrawMultipoint(geometry As IGeometry)
        Sub DrawPolyline(geometry As IGeometry)
        Sub DrawPolygon(geometry As IGeometry)
        Sub Invalidate(rect As IEnvelope, eraseBackground As Boolean, cacheIndex As Short)
    End Interface

    ' ---- feedbacks and rubber bands ----

    Public Interface IDisplayFeedback
        Property Display As IScreenDisplay
        Property Symbol As ISymbol
        Sub MoveTo(point As IPoint)
        Sub Refresh(hDC As Integer)
    End Interface

    Public Interface INewLineFeedback
        Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Sub AddPoint(point As IPoint)
        Function [Stop]() As IPolyline
    End Interface

    Public Interface INewPolygonFeedback
        Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Sub AddPoint(point As IPoint)
        Function [Stop]() As IPolygon
    End Interface

    Public Interface INewCircleFeedback
        Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Function [Stop]() As ICircularArc
    End Interface

    Public Interface INewBezierCurveFeedback
        Inherits IDisplayFeedback
        Sub Start(point As IPoint)
        Sub AddPoint(point As IPoint)
        Function [Stop]() As IPolyline
    End Interface

    Public Interface IMoveGeometryFeedback
        Inherits IDisplayFeedback
        Sub ClearGeometry()
        Sub AddGeometry(geometry As IGeometry)
        Sub Start(point As IPoint)
    End Interface

    Public Interface IRubberBand
        Function TrackNew(screenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry
        Function TrackExisting(screenDisplay As IScreenDisplay, symbol As ISymbol, geometry As IGeometry) As Boolean
    End Interface

End Namespace
