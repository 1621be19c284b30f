' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' Segments: straight lines, true circular arcs (centre, ends, orientation) and cubic Bezier curves.
' Each segment owns its end points; Z and M are interpolated along the segment by length.

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point

Namespace ESRI.ArcGIS.Geometry

    Public MustInherit Class SegmentBase
        Inherits CurveBase
        Implements ISegment

        Friend m_from As New Pt()
        Friend m_to As New Pt()

        Friend MustOverride ReadOnly Property SegLength As Double
        ''' <summary>The XY point at distance d (0..SegLength) from the from point.</summary>
        Friend MustOverride Sub XYAt(d As Double, ByRef x As Double, ByRef y As Double)
        ''' <summary>The direction of travel at distance d, in radians.</summary>
        Friend MustOverride Function DirectionAt(d As Double) As Double
        ''' <summary>The distance along the segment of the point nearest to (x, y).</summary>
        Friend MustOverride Function NearestAlong(x As Double, y As Double) As Double
        ''' <summary>The piece between the distances d0 and d1, of the same kind.</summary>
        Friend MustOverride Function SubSegment(d0 As Double, d1 As Double) As SegmentBase
        ''' <summary>Points from the from point to the to point (inclusive) that follow the segment closely.</summary>
        Friend MustOverride Function ApproxPoints() As List(Of Pt)
        ''' <summary>Moves one or both end points (Nothing keeps one), keeping the kind of segment.</summary>
        Friend MustOverride Sub SetEnds(newFrom As Pt, newTo As Pt)
        ''' <summary>The signed area between the chord and the segment (counter-clockwise positive).</summary>
        Friend MustOverride Function BulgeArea() As Double
        Friend MustOverride Sub ReverseCore()
        ''' <summary>How many straight pieces Densify makes of this segment.</summary>
        Friend MustOverride Function DensifyCount(maxLength As Double, maxDeviation As Double, maxAngle As Double) As Integer

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_from.IsEmpty OrElse m_to.IsEmpty
            End Get
        End Property

        ''' <summary>The point at distance d, with Z and M interpolated; the ends are exact copies.</summary>
        Friend Function PointAtDistance(d As Double) As Pt
            Dim len = SegLength
            If d <= 0 OrElse len <= 0 Then Return CopyPoint(m_from)
            If d >= len Then Return CopyPoint(m_to)
            Dim p As New Pt()
            XYAt(d, p.m_x, p.m_y)
            Dim f = d / len
            p.m_z = Lerp(m_from.m_z, m_to.m_z, f)
            p.m_m = Lerp(m_from.m_m, m_to.m_m, f)
            Return p
        End Function

        ''' <summary>n + 1 points splitting the segment into n pieces of equal length.</summary>
        Friend Function EvenPoints(n As Integer) As List(Of Pt)
            Dim pts As New List(Of Pt)
            Dim len = SegLength
            For i = 0 To n
                pts.Add(PointAtDistance(If(i = n, len, len * i / n)))
            Next
            pts(0) = CopyPoint(m_from)
            pts(n) = CopyPoint(m_to)
            Return pts
        End Function

        Friend Overrides Function CurveParts() As List(Of List(Of SegmentBase))
            Return New List(Of List(Of SegmentBase)) From {New List(Of SegmentBase) From {Me}}
        End Function

        Friend Overrides Function WrapSubcurve(parts As List(Of List(Of SegmentBase))) As ICurve
            If parts.Count = 0 OrElse parts(0).Count = 0 Then Return CType(Activator.CreateInstance(Me.GetType()), ICurve)
            Return parts(0)(0)
        End Function

        Friend Overrides Function FirstVertex() As Pt
            Return m_from
        End Function

        Friend Overrides Function LastVertex() As Pt
            Return m_to
        End Function

        Friend Overrides Sub SetFirstVertex(p As IPoint)
            SetEnds(CopyPoint(p), Nothing)
        End Sub

        Friend Overrides Sub SetLastVertex(p As IPoint)
            SetEnds(Nothing, CopyPoint(p))
        End Sub

        Public Overrides Sub ReverseOrientation()
            ReverseCore()
        End Sub

        Friend Overrides Sub ExtendBounds(b As Bounds)
            For Each p In ApproxPoints()
                b.Add(p.m_x, p.m_y)
            Next
        End Sub
    End Class

    ' ---- Line ----------------------------------------------------------------------------------------

    Public Class Line
        Inherits SegmentBase
        Implements ILine

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property

        Public Sub PutCoords(from As IPoint, toPoint As IPoint) Implements ILine.PutCoords
            m_from = CopyPoint(from)
            m_to = CopyPoint(toPoint)
        End Sub

        ''' <summary>The direction from the from point to the to point, radians counter-clockwise from +X.</summary>
        Public ReadOnly Property Angle As Double Implements ILine.Angle
            Get
                Return Math.Atan2(m_to.m_y - m_from.m_y, m_to.m_x - m_from.m_x)
            End Get
        End Property

        Friend Overrides ReadOnly Property SegLength As Double
            Get
                If IsEmpty Then Return 0
                Return Dist(m_from, m_to)
            End Get
        End Property

        Friend Overrides Sub XYAt(d As Double, ByRef x As Double, ByRef y As Double)
            Dim len = SegLength
            Dim f = If(len > 0, d / len, 0.0)
            x = m_from.m_x + (m_to.m_x - m_from.m_x) * f
            y = m_from.m_y + (m_to.m_y - m_from.m_y) * f
        End Sub

        Friend Overrides Function DirectionAt(d As Double) As Double
            Return Angle
        End Function

        Friend Overrides Function NearestAlong(x As Double, y As Double) As Double
            Dim dx = m_to.m_x - m_from.m_x, dy = m_to.m_y - m_from.m_y
            Dim l2 = dx * dx + dy * dy
            If Not (l2 > 0) Then Return 0
            Dim t = ((x - m_from.m_x) * dx + (y - m_from.m_y) * dy) / l2
            t = Math.Max(0, Math.Min(1, t))
            Return t * Math.Sqrt(l2)
        End Function

        Friend Overrides Function SubSegment(d0 As Double, d1 As Double) As SegmentBase
            Dim ln As New Line()
            ln.m_from = PointAtDistance(d0)
            ln.m_to = PointAtDistance(d1)
            Return ln
        End Function

        Friend Overrides Function ApproxPoints() As List(Of Pt)
            Return New List(Of Pt) From {CopyPoint(m_from), CopyPoint(m_to)}
        End Function

        Friend Overrides Sub SetEnds(newFrom As Pt, newTo As Pt)
            If newFrom IsNot Nothing Then m_from = newFrom
            If newTo IsNot Nothing Then m_to = newTo
        End Sub

        Friend Overrides Function BulgeArea() As Double
            Return 0
        End Function

        Friend Overrides Sub ReverseCore()
            Dim t = m_from : m_from = m_to : m_to = t
        End Sub

        Friend Overrides Function DensifyCount(maxLength As Double, maxDeviation As Double, maxAngle As Double) As Integer
            If maxLength > 0 Then Return Math.Max(1, CInt(Math.Min(100000, Math.Ceiling(SegLength / maxLength - 0.000000001))))
            Return 1
        End Function

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            action(m_from)
            action(m_to)
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, Line)
            m_from = CopyPoint(o.m_from)
            m_to = CopyPoint(o.m_to)
        End Sub
    End Class

    Public Class LineClass
        Inherits Line
    End Class

    ' ---- CircularArc ---------------------------------------------------------------------------------

    ''' <summary>A true circular arc: centre, from and to points, orientation. From = To makes a full circle.</summary>
    Public Class CircularArc
        Inherits SegmentBase
        Implements ICircularArc, IConstructCircularArc

        Friend m_center As New Pt()
        Friend m_ccw As Boolean
        Friend m_full As Boolean

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryCircularArc
            End Get
        End Property

        Public ReadOnly Property CenterPoint As IPoint Implements ICircularArc.CenterPoint
            Get
                Return OwnedCopy(m_center, Me)
            End Get
        End Property

        Public ReadOnly Property Radius As Double Implements ICircularArc.Radius
            Get
                If m_center.IsEmpty OrElse m_from.IsEmpty Then Return 0
                Return Dist(m_center, m_from)
            End Get
        End Property

        Public ReadOnly Property CentralAngle As Double Implements ICircularArc.CentralAngle
            Get
                Return Sweep()
            End Get
        End Property

        Public ReadOnly Property IsCounterClockwise As Boolean Implements ICircularArc.IsCounterClockwise
            Get
                Return m_ccw
            End Get
        End Property

        Public Sub PutCoords(CenterPoint As IPoint, FromPoint As IPoint, ToPoint As IPoint, arcOrientation As esriArcOrientation) Implements ICircularArc.PutCoords
            m_center = CopyPoint(CenterPoint)
            m_from = CopyPoint(FromPoint)
            m_to = CopyPoint(ToPoint)
            m_full = m_from.m_x = m_to.m_x AndAlso m_from.m_y = m_to.m_y
            Select Case arcOrientation
                Case esriArcOrientation.esriArcCounterClockwise
                    m_ccw = True
                Case esriArcOrientation.esriArcClockwise
                    m_ccw = False
                Case Else
                    ' Minor or major: the counter-clockwise sweep decides which way round gives it.
                    Dim s = Norm2Pi(AngleOf(m_to) - AngleOf(m_from))
                    m_ccw = If(arcOrientation = esriArcOrientation.esriArcMinor, s <= Math.PI, s > Math.PI)
            End Select
        End Sub

        ''' <summary>A full circle around the centre, starting and ending east of it.</summary>
        Public Sub ConstructCircle(CenterPoint As IPoint, Radius As Double, isCCW As Boolean) Implements IConstructCircularArc.ConstructCircle
            m_center = CopyPoint(CenterPoint)
            Dim r = Math.Abs(Radius)
            m_from = CopyPoint(CenterPoint) : m_from.m_x += r : m_from.m_id = 0
            m_to = CopyPoint(m_from)
            m_ccw = isCCW
            m_full = True
        End Sub

        ''' <summary>The arc of the given radius from FromPoint to ToPoint, minor or major, in the given direction.</summary>
        Public Sub ConstructEndPointsRadius(FromPoint As IPoint, ToPoint As IPoint, isCCW As Boolean, Radius As Double, isMinor As Boolean) Implements IConstructCircularArc.ConstructEndPointsRadius
            m_from = CopyPoint(FromPoint)
            m_to = CopyPoint(ToPoint)
            m_ccw = isCCW
            m_full = False
            Dim cx As Double, cy As Double
            CenterFor(m_from, m_to, Math.Abs(Radius), isCCW, isMinor, cx, cy)
            m_center = NewXY(cx, cy)
        End Sub

        ''' <summary>The minor arc of the given radius from FromPoint to ToPoint, in the given direction.</summary>
        Public Sub ConstructEndPointsTangent(FromPoint As IPoint, ToPoint As IPoint, isCCW As Boolean, Radius As Double) Implements IConstructCircularArc.ConstructEndPointsTangent
            ConstructEndPointsRadius(FromPoint, ToPoint, isCCW, Radius, True)
        End Sub

        ''' <summary>The centre of an arc through two points with radius r (at least half the chord).</summary>
        Friend Shared Sub CenterFor(a As Pt, b As Pt, r As Double, ccw As Boolean, minor As Boolean, ByRef cx As Double, ByRef cy As Double)
            Dim c = Dist(a, b)
            Dim mx = (a.m_x + b.m_x) / 2, my = (a.m_y + b.m_y) / 2
            If Not (c > 0) Then
                cx = mx : cy = my
                Return
            End If
            r = Math.Max(r, c / 2)
            Dim h = Math.Sqrt(Math.Max(0, r * r - c * c / 4))
            Dim nx = -(b.m_y - a.m_y) / c, ny = (b.m_x - a.m_x) / c
            If ccw = minor Then
                cx = mx + h * nx : cy = my + h * ny
            Else
                cx = mx - h * nx : cy = my - h * ny
            End If
        End Sub

        Private Function AngleOf(p As Pt) As Double
            Return Math.Atan2(p.m_y - m_center.m_y, p.m_x - m_center.m_x)
        End Function

        ''' <summary>The signed sweep in radians: positive counter-clockwise.</summary>
        Friend Function Sweep() As Double
            If Radius <= 0 Then Return 0
            If m_full Then Return If(m_ccw, 2 * Math.PI, -2 * Math.PI)
            Dim a0 = AngleOf(m_from), a1 = AngleOf(m_to)
            If m_ccw Then Return Norm2Pi(a1 - a0)
            Return -Norm2Pi(a0 - a1)
        End Function

        Friend Overrides ReadOnly Property SegLength As Double
            Get
                Return Radius * Math.Abs(Sweep())
            End Get
        End Property

        Friend Overrides Sub XYAt(d As Double, ByRef x As Double, ByRef y As Double)
            Dim r = Radius
            If r <= 0 Then
                x = m_from.m_x : y = m_from.m_y
                Return
            End If
            Dim a = AngleOf(m_from) + If(m_ccw, d / r, -d / r)
            x = m_center.m_x + r * Math.Cos(a)
            y = m_center.m_y + r * Math.Sin(a)
        End Sub

        Friend Overrides Function DirectionAt(d As Double) As Double
            Dim r = Radius
            If r <= 0 Then Return 0
            Dim a = AngleOf(m_from) + If(m_ccw, d / r, -d / r)
            Return a + If(m_ccw, Math.PI / 2, -Math.PI / 2)
        End Function

        Friend Overrides Function NearestAlong(x As Double, y As Double) As Double
            Dim r = Radius
            Dim len = SegLength
            If r <= 0 OrElse len <= 0 Then Return 0
            Dim phi = Math.Atan2(y - m_center.m_y, x - m_center.m_x)
            Dim a0 = AngleOf(m_from)
            Dim delta = If(m_ccw, Norm2Pi(phi - a0), Norm2Pi(a0 - phi))
            If delta <= Math.Abs(Sweep()) Then Return Math.Min(len, r * delta)
            Return If(Dist(x, y, m_from.m_x, m_from.m_y) <= Dist(x, y, m_to.m_x, m_to.m_y), 0, len)
        End Function

        Friend Overrides Function SubSegment(d0 As Double, d1 As Double) As SegmentBase
            Dim len = SegLength
            Dim arc As New CircularArc()
            If d0 <= 0 AndAlso d1 >= len Then
                arc.CopyDataFrom(Me)
                Return arc
            End If
            arc.m_center = CopyPoint(m_center)
            arc.m_ccw = m_ccw
            arc.m_from = PointAtDistance(d0)
            arc.m_to = PointAtDistance(d1)
            arc.m_full = False
            Return arc
        End Function

        Friend Overrides Function ApproxPoints() As List(Of Pt)
            Dim n = Math.Max(1, CInt(Math.Ceiling(Math.Abs(Sweep()) / (Math.PI / 180) - 0.000000001)))
            Return EvenPoints(n)
        End Function

        Friend Overrides Sub ExtendBounds(b As Bounds)
            b.Add(m_from.m_x, m_from.m_y)
            b.Add(m_to.m_x, m_to.m_y)
            Dim r = Radius
            Dim sw = Math.Abs(Sweep())
            If r <= 0 Then Return
            Dim a0 = AngleOf(m_from)
            For k = 0 To 3
                Dim axis = k * Math.PI / 2
                Dim delta = If(m_ccw, Norm2Pi(axis - a0), Norm2Pi(a0 - axis))
                If delta <= sw Then b.Add(m_center.m_x + r * Math.Cos(axis), m_center.m_y + r * Math.Sin(axis))
            Next
        End Sub

        Friend Overrides Sub SetEnds(newFrom As Pt, newTo As Pt)
            If m_full Then
                ' A full circle moves as a whole with whichever end is given.
                Dim p = If(newFrom, newTo)
                If p Is Nothing Then Return
                Dim dx = p.m_x - m_from.m_x, dy = p.m_y - m_from.m_y
                m_center.m_x += dx : m_center.m_y += dy
                m_from = p
                m_to = CopyPoint(p)
                Return
            End If
            Dim theta = Math.Abs(Sweep())
            Dim nf = If(newFrom, m_from), nt = If(newTo, m_to)
            Dim c = Dist(nf, nt)
            If theta > 0 AndAlso c > 0 AndAlso theta < 2 * Math.PI Then
                ' Keep the central angle and the direction; the radius follows the new chord.
                Dim r = c / (2 * Math.Sin(theta / 2))
                Dim cx As Double, cy As Double
                CenterFor(nf, nt, r, m_ccw, theta <= Math.PI, cx, cy)
                m_center = NewXY(cx, cy)
            End If
            m_from = nf
            m_to = nt
        End Sub

        Friend Overrides Function BulgeArea() As Double
            Dim r = Radius
            Dim t = Sweep()
            Return r * r / 2 * (t - Math.Sin(t))
        End Function

        Friend Overrides Sub ReverseCore()
            Dim t = m_from : m_from = m_to : m_to = t
            m_ccw = Not m_ccw
        End Sub

        Friend Overrides Function DensifyCount(maxLength As Double, maxDeviation As Double, maxAngle As Double) As Integer
            Dim sw = Math.Abs(Sweep())
            Dim r = Radius
            Dim n = 1.0
            If maxLength > 0 Then n = Math.Max(n, Math.Ceiling(SegLength / maxLength - 0.000000001))
            If maxDeviation > 0 AndAlso maxDeviation < r Then
                n = Math.Max(n, Math.Ceiling(sw / (2 * Math.Acos(1 - maxDeviation / r)) - 0.000000001))
            End If
            If maxAngle > 0 Then n = Math.Max(n, Math.Ceiling(sw / maxAngle - 0.000000001))
            If maxLength <= 0 AndAlso maxDeviation <= 0 AndAlso maxAngle <= 0 Then n = Math.Max(n, Math.Ceiling(sw / (Math.PI / 90) - 0.000000001))
            Return CInt(Math.Min(100000, Math.Max(1, n)))
        End Function

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            action(m_from)
            action(m_to)
            action(m_center)
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, CircularArc)
            m_from = CopyPoint(o.m_from)
            m_to = CopyPoint(o.m_to)
            m_center = CopyPoint(o.m_center)
            m_ccw = o.m_ccw
            m_full = o.m_full
        End Sub
    End Class

    ' ---- BezierCurve ---------------------------------------------------------------------------------

    ''' <summary>A cubic Bezier segment with true control points.</summary>
    Public Class BezierCurve
        Inherits SegmentBase
        Implements IBezierCurve

        Friend m_c1 As New Pt()
        Friend m_c2 As New Pt()
        Private Const Samples As Integer = 128

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBezier3Curve
            End Get
        End Property

        ''' <summary>Sets control point index (0 from point, 1 and 2 the inner controls, 3 to point).</summary>
        Public Sub PutCoord(index As Integer, p As IPoint) Implements IBezierCurve.PutCoord
            Select Case index
                Case 0 : m_from = CopyPoint(p)
                Case 1 : m_c1 = CopyPoint(p)
                Case 2 : m_c2 = CopyPoint(p)
                Case 3 : m_to = CopyPoint(p)
                Case Else : Throw New ArgumentOutOfRangeException(NameOf(index))
            End Select
        End Sub

        Public Sub QueryCoord(index As Integer, p As IPoint) Implements IBezierCurve.QueryCoord
            Select Case index
                Case 0 : WritePoint(m_from, p, Me)
                Case 1 : WritePoint(m_c1, p, Me)
                Case 2 : WritePoint(m_c2, p, Me)
                Case 3 : WritePoint(m_to, p, Me)
                Case Else : Throw New ArgumentOutOfRangeException(NameOf(index))
            End Select
        End Sub

        Private Function Ctl(p As Pt, fallback As Pt) As Pt
            Return If(p.IsEmpty, fallback, p)
        End Function

        Private Sub Eval(t As Double, ByRef x As Double, ByRef y As Double)
            Dim c1 = Ctl(m_c1, m_from), c2 = Ctl(m_c2, m_to)
            Dim u = 1 - t
            Dim b0 = u * u * u, b1 = 3 * u * u * t, b2 = 3 * u * t * t, b3 = t * t * t
            x = b0 * m_from.m_x + b1 * c1.m_x + b2 * c2.m_x + b3 * m_to.m_x
            y = b0 * m_from.m_y + b1 * c1.m_y + b2 * c2.m_y + b3 * m_to.m_y
        End Sub

        Private Sub Deriv(t As Double, ByRef dx As Double, ByRef dy As Double)
            Dim c1 = Ctl(m_c1, m_from), c2 = Ctl(m_c2, m_to)
            Dim u = 1 - t
            dx = 3 * u * u * (c1.m_x - m_from.m_x) + 6 * u * t * (c2.m_x - c1.m_x) + 3 * t * t * (m_to.m_x - c2.m_x)
            dy = 3 * u * u * (c1.m_y - m_from.m_y) + 6 * u * t * (c2.m_y - c1.m_y) + 3 * t * t * (m_to.m_y - c2.m_y)
        End Sub

        ''' <summary>Cumulative lengths at Samples + 1 evenly spaced parameters.</summary>
        Private Function LengthTable() As Double()
            Dim tab(Samples) As Double
            Dim px As Double, py As Double
            Eval(0, px, py)
            For i = 1 To Samples
                Dim x As Double, y As Double
                Eval(i / Samples, x, y)
                tab(i) = tab(i - 1) + Dist(px, py, x, y)
                px = x : py = y
            Next
            Return tab
        End Function

        Private Function ParamAt(d As Double, tab As Double()) As Double
            If d <= 0 Then Return 0
            If d >= tab(Samples) Then Return 1
            Dim lo = 0, hi = Samples
            While hi - lo > 1
                Dim mid = (lo + hi) \ 2
                If tab(mid) < d Then lo = mid Else hi = mid
            End While
            Dim span = tab(hi) - tab(lo)
            Dim f = If(span > 0, (d - tab(lo)) / span, 0.0)
            Return (lo + f) / Samples
        End Function

        Private Function LengthAtParam(t As Double, tab As Double()) As Double
            Dim s = t * Samples
            Dim i = CInt(Math.Floor(s))
            If i >= Samples Then Return tab(Samples)
            If i < 0 Then Return 0
            Return tab(i) + (tab(i + 1) - tab(i)) * (s - i)
        End Function

        Friend Overrides ReadOnly Property SegLength As Double
            Get
                If IsEmpty Then Return 0
                Return LengthTable()(Samples)
            End Get
        End Property

        Friend Overrides Sub XYAt(d As Double, ByRef x As Double, ByRef y As Double)
            Eval(ParamAt(d, LengthTable()), x, y)
        End Sub

        Friend Overrides Function DirectionAt(d As Double) As Double
            Dim dx As Double, dy As Double
            Deriv(ParamAt(d, LengthTable()), dx, dy)
            If dx = 0 AndAlso dy = 0 Then Return Math.Atan2(m_to.m_y - m_from.m_y, m_to.m_x - m_from.m_x)
            Return Math.Atan2(dy, dx)
        End Function

        Friend Overrides Function NearestAlong(x As Double, y As Double) As Double
            Dim tab = LengthTable()
            Dim bestI = 0, bestD = Double.MaxValue
            For i = 0 To Samples
                Dim px As Double, py As Double
                Eval(i / Samples, px, py)
                Dim dd = Dist(px, py, x, y)
                If dd < bestD Then bestD = dd : bestI = i
            Next
            Dim lo = Math.Max(0, bestI - 1) / Samples, hi = Math.Min(Samples, bestI + 1) / Samples
            For k = 1 To 60
                Dim m1 = lo + (hi - lo) / 3, m2 = hi - (hi - lo) / 3
                Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
                Eval(m1, x1, y1) : Eval(m2, x2, y2)
                If Dist(x1, y1, x, y) < Dist(x2, y2, x, y) Then hi = m2 Else lo = m1
            Next
            Return LengthAtParam((lo + hi) / 2, tab)
        End Function

        Private Shared Function Mix(a As Pt, b As Pt, t As Double) As Pt
            Return NewXY(a.m_x + (b.m_x - a.m_x) * t, a.m_y + (b.m_y - a.m_y) * t)
        End Function

        Friend Overrides Function SubSegment(d0 As Double, d1 As Double) As SegmentBase
            Dim bz As New BezierCurve()
            Dim len = SegLength
            If d0 <= 0 AndAlso d1 >= len Then
                bz.CopyDataFrom(Me)
                Return bz
            End If
            Dim tab = LengthTable()
            Dim t0 = ParamAt(d0, tab), t1 = ParamAt(d1, tab)
            Dim p0 = m_from, p1 = Ctl(m_c1, m_from), p2 = Ctl(m_c2, m_to), p3 = m_to
            ' De Casteljau at t1: keep the left part.
            Dim a = Mix(p0, p1, t1), b = Mix(p1, p2, t1), c = Mix(p2, p3, t1)
            Dim ab = Mix(a, b, t1), bc = Mix(b, c, t1), e = Mix(ab, bc, t1)
            Dim q0 = p0, q1 = a, q2 = ab, q3 = e
            ' Then at t0 / t1 on that part: keep the right part.
            Dim s = If(t1 > 0, t0 / t1, 0.0)
            Dim a2 = Mix(q0, q1, s), b2 = Mix(q1, q2, s), c2 = Mix(q2, q3, s)
            Dim ab2 = Mix(a2, b2, s), bc2 = Mix(b2, c2, s)
            bz.m_from = PointAtDistance(d0)
            bz.m_c1 = ab2 : bz.m_c2 = c2
            bz.m_to = PointAtDistance(d1)
            Return bz
        End Function

        Friend Overrides Function ApproxPoints() As List(Of Pt)
            Return EvenPoints(32)
        End Function

        Friend Overrides Sub SetEnds(newFrom As Pt, newTo As Pt)
            If newFrom IsNot Nothing Then
                If Not m_c1.IsEmpty Then
                    m_c1.m_x += newFrom.m_x - m_from.m_x : m_c1.m_y += newFrom.m_y - m_from.m_y
                End If
                m_from = newFrom
            End If
            If newTo IsNot Nothing Then
                If Not m_c2.IsEmpty Then
                    m_c2.m_x += newTo.m_x - m_to.m_x : m_c2.m_y += newTo.m_y - m_to.m_y
                End If
                m_to = newTo
            End If
        End Sub

        Friend Overrides Function BulgeArea() As Double
            ' Shoelace over the points relative to the from point; the chord then adds nothing.
            Dim pts = ApproxPoints()
            Dim ox = m_from.m_x, oy = m_from.m_y
            Dim s = 0.0
            For i = 0 To pts.Count - 2
                s += (pts(i).m_x - ox) * (pts(i + 1).m_y - oy) - (pts(i + 1).m_x - ox) * (pts(i).m_y - oy)
            Next
            Return s / 2
        End Function

        Friend Overrides Sub ReverseCore()
            Dim t = m_from : m_from = m_to : m_to = t
            Dim c = m_c1 : m_c1 = m_c2 : m_c2 = c
        End Sub

        Friend Overrides Function DensifyCount(maxLength As Double, maxDeviation As Double, maxAngle As Double) As Integer
            Dim n = 1
            If maxLength > 0 Then n = Math.Max(n, CInt(Math.Min(100000, Math.Ceiling(SegLength / maxLength - 0.000000001))))
            If maxAngle > 0 Then
                ' Total turning of the tangent along the curve.
                Dim turn = 0.0
                Dim prev = DirectionAt(0)
                Dim len = SegLength
                For i = 1 To 64
                    Dim a = DirectionAt(len * i / 64)
                    Dim da = Math.Abs(Math.IEEERemainder(a - prev, 2 * Math.PI))
                    turn += da
                    prev = a
                Next
                n = Math.Max(n, CInt(Math.Ceiling(turn / maxAngle - 0.000000001)))
            End If
            If maxDeviation > 0 Then
                Dim k = n
                Do While k < 4096
                    Dim pts = EvenPoints(k)
                    Dim worst = 0.0
                    For i = 0 To k - 1
                        Dim mid = PointAtDistance(SegLength * (i + 0.5) / k)
                        Dim ln As New Line()
                        ln.m_from = pts(i) : ln.m_to = pts(i + 1)
                        Dim a = ln.NearestAlong(mid.m_x, mid.m_y)
                        Dim px As Double, py As Double
                        ln.XYAt(a, px, py)
                        worst = Math.Max(worst, Dist(px, py, mid.m_x, mid.m_y))
                    Next
                    If worst <= maxDeviation Then Exit Do
                    k *= 2
                Loop
                n = Math.Max(n, k)
            End If
            If maxLength <= 0 AndAlso maxDeviation <= 0 AndAlso maxAngle <= 0 Then n = Math.Max(n, 32)
            Return n
        End Function

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            action(m_from)
            action(m_c1)
            action(m_c2)
            action(m_to)
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, BezierCurve)
            m_from = CopyPoint(o.m_from)
            m_c1 = CopyPoint(o.m_c1)
            m_c2 = CopyPoint(o.m_c2)
            m_to = CopyPoint(o.m_to)
        End Sub
    End Class

End Namespace
