' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Display): the screen display and its display
' transformation. The display is a plain stand-in (drawing calls are recorded, nothing is drawn); the
' transformation is a small working replacement (linear pixels <-> map units). The display also holds
' the screen input the host records for rubber bands. Written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Display

    ''' <summary>
    ''' Linear transformation between DeviceFrame (pixels; y grows downwards) and VisibleBounds (map
    ''' units; y grows upwards). Pixel (left, top) is the upper-left corner of VisibleBounds and
    ''' (right, bottom) its lower-right corner.
    ''' </summary>
    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Private m_frame As tagRECT
        Private m_xmin As Double = 0, m_ymin As Double = 0, m_xmax As Double = 800, m_ymax As Double = 600
        Private m_bounds As IEnvelope

        Public Sub New()
            m_frame = New tagRECT With {.left = 0, .top = 0, .right = 800, .bottom = 600}
        End Sub

        ''' <summary>Raised after DeviceFrame or VisibleBounds change.</summary>
        Public Event Changed()

        Public Property DeviceFrame As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return m_frame
            End Get
            Set(value As tagRECT)
                m_frame = value
                RaiseEvent Changed()
            End Set
        End Property

        ''' <summary>Sets the device frame in pixels.</summary>
        Public Sub SetDeviceFrame(left As Integer, top As Integer, right As Integer, bottom As Integer)
            DeviceFrame = New tagRECT With {.left = left, .top = top, .right = right, .bottom = bottom}
        End Sub

        Public Property VisibleBounds As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Return GeometryAccess.MakeEnvelope(m_xmin, m_ymin, m_xmax, m_ymax, SpatialReference)
            End Get
            Set(value As IEnvelope)
                If value Is Nothing Then Return
                Dim b = GeometryAccess.EnvelopeBounds(value)
                If b.IsNull Then Return
                SetVisibleBounds(b.MinX, b.MinY, b.MaxX, b.MaxY)
            End Set
        End Property

        ''' <summary>Sets the visible map area in map units.</summary>
        Public Sub SetVisibleBounds(xmin As Double, ymin As Double, xmax As Double, ymax As Double)
            m_xmin = Math.Min(xmin, xmax)
            m_xmax = Math.Max(xmin, xmax)
            m_ymin = Math.Min(ymin, ymax)
            m_ymax = Math.Max(ymin, ymax)
            RaiseEvent Changed()
        End Sub

        ''' <summary>The full extent of the data (held; VisibleBounds when never set).</summary>
        Public Property Bounds As IEnvelope Implements IDisplayTransformation.Bounds
            Get
                If m_bounds Is Nothing Then Return VisibleBounds
                Return m_bounds
            End Get
            Set(value As IEnvelope)
                m_bounds = value
            End Set
        End Property

        Public Property SpatialReference As ISpatialReference Implements IDisplayTransformation.SpatialReference

        Private ReadOnly Property DeviceWidth As Double
            Get
                Dim w As Double = m_frame.right - m_frame.left
                Return If(w = 0, 1, w)
            End Get
        End Property

        Private ReadOnly Property DeviceHeight As Double
            Get
                Dim h As Double = m_frame.bottom - m_frame.top
                Return If(h = 0, 1, h)
            End Get
        End Property

        ''' <summary>The device's dots (pixels) per inch.</summary>
        Public Property Resolution As Double = 96 Implements IDisplayTransformation.Resolution

        ''' <summary>Map units per pixel along x.</summary>
        Public Property UnitsPerPixel As Double
            Get
                Return (m_xmax - m_xmin) / DeviceWidth
            End Get
            Set(value As Double)
                ' Keeps the centre, scales the visible area to the new units per pixel.
                Dim cx = (m_xmin + m_xmax) / 2, cy = (m_ymin + m_ymax) / 2
                Dim hw = value * DeviceWidth / 2, hh = value * DeviceHeight / 2
                SetVisibleBounds(cx - hw, cy - hh, cx + hw, cy + hh)
            End Set
        End Property

        Public Function MapX(x As Double) As Double
            Return m_xmin + (x - m_frame.left) * (m_xmax - m_xmin) / DeviceWidth
        End Function

        Public Function MapY(y As Double) As Double
            Return m_ymax - (y - m_frame.top) * (m_ymax - m_ymin) / DeviceHeight
        End Function

        Public Function ToMapPoint(x As Integer, y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Return GeometryAccess.MakePoint(MapX(x), MapY(y), SpatialReference)
        End Function

        Public Sub FromMapPoint(mapPoint As IPoint, ByRef x As Integer, ByRef y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim px As Double, py As Double
            GeometryAccess.PointXY(mapPoint, px, py)
            Dim dx As Double = m_xmax - m_xmin, dy As Double = m_ymax - m_ymin
            x = CInt(Math.Round(m_frame.left + (px - m_xmin) * DeviceWidth / If(dx = 0, 1, dx)))
            y = CInt(Math.Round(m_frame.top + (m_ymax - py) * DeviceHeight / If(dy = 0, 1, dy)))
        End Sub

        Public Function ToMapDistance(deviceDistance As Double) As Double Implements IDisplayTransformation.ToMapDistance
            Return deviceDistance * UnitsPerPixel
        End Function

        Public Function FromMapDistance(mapDistance As Double) As Double Implements IDisplayTransformation.FromMapDistance
            Dim r = UnitsPerPixel
            If r = 0 Then Return 0
            Return mapDistance / r
        End Function
    End Class

    ''' <summary>One recorded drawing call of a display.</summary>
    Public Class DrawRecord
        Public Sub New(kind As String, geometry As IGeometry, symbol As ISymbol)
            Me.Kind = kind
            Me.Geometry = geometry
            Me.Symbol = symbol
        End Sub

        Public ReadOnly Property Kind As String
        Public ReadOnly Property Geometry As IGeometry
        Public ReadOnly Property Symbol As ISymbol
        Public Property Text As String
    End Class

    ''' <summary>
    ''' The screen display of a map (also the application's IAppDisplay). Drawing calls are recorded
    ''' in Drawn (the last MaxRecords of them); Invalidate and the cache in use are counted. The host
    ''' records mouse input for rubber bands in TrackedPoints (pixels) before calling a tool's handler:
    ''' RubberEnvelope/Line/Polygon/Circle.TrackNew read it (and clear it when ConsumeTrack is True).
    ''' </summary>
    Public Class ScreenDisplay
        Implements IScreenDisplay, IAppDisplay

        Private ReadOnly m_transformation As New DisplayTransformation()
        Private ReadOnly m_drawn As New List(Of DrawRecord)
        Private ReadOnly m_tracked As New List(Of System.Drawing.Point)
        Private m_symbol As ISymbol

        Public Property MaxRecords As Integer = 10000
        Public Property ConsumeTrack As Boolean = True

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IDisplay.DisplayTransformation, IAppDisplay.DisplayTransformation
            Get
                Return m_transformation
            End Get
        End Property

        ''' <summary>The transformation as its class, for the host to set DeviceFrame and VisibleBounds.</summary>
        Public ReadOnly Property Transformation As DisplayTransformation
            Get
                Return m_transformation
            End Get
        End Property

        Public Property hDC As Integer = 1 Implements IDisplay.hDC, IAppDisplay.hDC
        Public Property hWnd As Integer Implements IScreenDisplay.hWnd, IAppDisplay.hWnd
        Public Property ActiveCache As Short Implements IScreenDisplay.ActiveCache, IAppDisplay.ActiveCache

        Public Property IsDrawing As Boolean
        Public Property DrawingCache As Short
        Public Property InvalidateCount As Integer
        Public Property LastInvalidated As IEnvelope

        ' ---- recorded screen input ----

        ''' <summary>The points (pixels) of the gesture the host recorded for the next rubber band.</summary>
        Public ReadOnly Property TrackedPoints As List(Of System.Drawing.Point)
            Get
                Return m_tracked
            End Get
        End Property

        Public Sub RecordPoint(x As Integer, y As Integer)
            m_tracked.Add(New System.Drawing.Point(x, y))
        End Sub

        ''' <summary>Records a drag from (x1, y1) to (x2, y2).</summary>
        Public Sub RecordDrag(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer)
            m_tracked.Clear()
            RecordPoint(x1, y1)
            RecordPoint(x2, y2)
        End Sub

        Public Sub ClearTrack()
            m_tracked.Clear()
        End Sub

        ''' <summary>The recorded points in map units (cleared after when ConsumeTrack).</summary>
        Friend Function TakeTrackedMapPoints() As List(Of IPoint)
            Dim l As New List(Of IPoint)
            For Each p In m_tracked
                l.Add(m_transformation.ToMapPoint(p.X, p.Y))
            Next
            If ConsumeTrack Then m_tracked.Clear()
            Return l
        End Function

        ' ---- drawing record ----

        Public ReadOnly Property Drawn As IList(Of DrawRecord)
            Get
                Return m_drawn.AsReadOnly()
            End Get
        End Property

        Public Sub ClearDrawn()
            m_drawn.Clear()
        End Sub

        Public ReadOnly Property CurrentSymbol As ISymbol
            Get
                Return m_symbol
            End Get
        End Property

        Private Sub Record(kind As String, geometry As IGeometry)
            m_drawn.Add(New DrawRecord(kind, geometry, m_symbol))
            If m_drawn.Count > MaxRecords AndAlso MaxRecords > 0 Then m_drawn.RemoveRange(0, m_drawn.Count - MaxRecords)
        End Sub

        Public Sub StartDrawing(hDC As Integer, cacheID As Short) Implements IDisplay.StartDrawing, IAppDisplay.StartDrawing
            IsDrawing = True
            DrawingCache = cacheID
        End Sub

        Public Sub FinishDrawing() Implements IDisplay.FinishDrawing, IAppDisplay.FinishDrawing
            IsDrawing = False
        End Sub

        Public Sub SetSymbol(sym As ISymbol) Implements IDisplay.SetSymbol, IAppDisplay.SetSymbol
            m_symbol = sym
        End Sub

        Public Sub DrawPoint(geometry As IGeometry) Implements IDisplay.DrawPoint, IAppDisplay.DrawPoint
            Record("Point", geometry)
        End Sub

        Public Sub DrawMultipoint(geometry As IGeometry) Implements IDisplay.DrawMultipoint, IAppDisplay.DrawMultipoint
            Record("Multipoint", geometry)
        End Sub

        Public Sub DrawPolyline(geometry As IGeometry) Implements IDisplay.DrawPolyline, IAppDisplay.DrawPolyline
            Record("Polyline", geometry)
        End Sub

        Public Sub DrawPolygon(geometry As IGeometry) Implements IDisplay.DrawPolygon, IAppDisplay.DrawPolygon
            Record("Polygon", geometry)
        End Sub

        Public Sub DrawRectangle(rectangle As IEnvelope) Implements IDisplay.DrawRectangle
            Record("Rectangle", rectangle)
        End Sub

        Public Sub DrawText(geometry As IGeometry, text As String) Implements IDisplay.DrawText
            Record("Text", geometry)
            m_drawn(m_drawn.Count - 1).Text = text
        End Sub

        Public Sub Invalidate(rect As IEnvelope, eraseBackground As Boolean, cacheIndex As Short) Implements IScreenDisplay.Invalidate, IAppDisplay.Invalidate
            InvalidateCount += 1
            LastInvalidated = rect
        End Sub

        Public Sub UpdateWindow() Implements IScreenDisplay.UpdateWindow
        End Sub
    End Class

End Namespace
