' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' What every curve shares (segments, paths, rings, polylines, polygons): length, points along the curve by
' distance or ratio, projection of a point onto the curve, subcurves and tangents. All of it walks the
' true segments (lines, circular arcs, Bezier curves), so arcs are measured exactly.

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>A place on a curve: the part and segment, the distances, the point and the direction there.</summary>
    Friend Class CurveLocation
        Public Part As Integer
        Public Index As Integer
        Public Seg As SegmentBase
        Public SegAlong As Double
        Public Along As Double
        Public At As Pt
        Public DirX As Double
        Public DirY As Double
        Public Distance As Double
    End Class

    Public MustInherit Class CurveBase
        Inherits OperableGeometryBase
        Implements ICurve

        ''' <summary>The live segment lists of the parts, in order.</summary>
        Friend MustOverride Function CurveParts() As List(Of List(Of SegmentBase))

        ''' <summary>Packs the pieces of a subcurve into the kind of curve this class returns.</summary>
        Friend MustOverride Function WrapSubcurve(parts As List(Of List(Of SegmentBase))) As ICurve

        ''' <summary>The first and last vertex (live references), Nothing when there is none.</summary>
        Friend MustOverride Function FirstVertex() As Pt
        Friend MustOverride Function LastVertex() As Pt
        Friend MustOverride Sub SetFirstVertex(p As IPoint)
        Friend MustOverride Sub SetLastVertex(p As IPoint)

        Public MustOverride Sub ReverseOrientation() Implements ICurve.ReverseOrientation

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Dim v = FirstVertex()
                Return If(v Is Nothing, OwnedCopy(New Pt(), Me), OwnedCopy(v, Me))
            End Get
            Set(value As IPoint)
                SetFirstVertex(value)
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Dim v = LastVertex()
                Return If(v Is Nothing, OwnedCopy(New Pt(), Me), OwnedCopy(v, Me))
            End Get
            Set(value As IPoint)
                SetLastVertex(value)
            End Set
        End Property

        Public Overridable ReadOnly Property Length As Double Implements ICurve.Length
            Get
                Dim s = 0.0
                For Each part In CurveParts()
                    For Each seg In part
                        s += seg.SegLength
                    Next
                Next
                Return s
            End Get
        End Property

        Public Overridable ReadOnly Property IsClosed As Boolean Implements ICurve.IsClosed
            Get
                Dim any = False
                For Each part In CurveParts()
                    If part.Count = 0 Then Continue For
                    any = True
                    If Not SameXY(part(0).m_from, part(part.Count - 1).m_to) Then Return False
                Next
                Return any
            End Get
        End Property

        Public Sub QueryFromPoint(from As IPoint) Implements ICurve.QueryFromPoint
            WritePoint(FirstVertex(), from, Me)
        End Sub

        Public Sub QueryToPoint(toPoint As IPoint) Implements ICurve.QueryToPoint
            WritePoint(LastVertex(), toPoint, Me)
        End Sub

        Public Sub QueryPoint(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, outPoint As IPoint) Implements ICurve.QueryPoint
            Dim d = distanceAlongCurve
            If asRatio Then d *= Length
            Dim loc = Locate(d, extension)
            WritePoint(If(loc Is Nothing, Nothing, loc.At), outPoint, Me)
        End Sub

        Public Sub QueryPointAndDistance(extension As esriSegmentExtension, inPoint As IPoint, asRatio As Boolean, outPoint As IPoint,
                                         ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean) Implements ICurve.QueryPointAndDistance
            Dim loc = ProjectPoint(inPoint.X, inPoint.Y, extension)
            If loc Is Nothing Then
                distanceAlongCurve = 0 : distanceFromCurve = 0 : bRightSide = False
                WritePoint(Nothing, outPoint, Me)
                Return
            End If
            Dim len = Length
            distanceAlongCurve = If(asRatio, If(len > 0, loc.Along / len, 0.0), loc.Along)
            distanceFromCurve = loc.Distance
            Dim cross = loc.DirX * (inPoint.Y - loc.At.m_y) - loc.DirY * (inPoint.X - loc.At.m_x)
            bRightSide = cross < 0
            WritePoint(loc.At, outPoint, Me)
        End Sub

        Public Sub GetSubcurve(fromDistance As Double, toDistance As Double, asRatio As Boolean, ByRef outSubcurve As ICurve) Implements ICurve.GetSubcurve
            Dim len = Length
            Dim d0 = fromDistance, d1 = toDistance
            If asRatio Then d0 *= len : d1 *= len
            If d0 > d1 Then
                Dim t = d0 : d0 = d1 : d1 = t
            End If
            d0 = Math.Max(0, Math.Min(len, d0))
            d1 = Math.Max(0, Math.Min(len, d1))
            Dim result As New List(Of List(Of SegmentBase))
            Dim cum = 0.0
            For Each part In CurveParts()
                Dim pieces As New List(Of SegmentBase)
                For Each seg In part
                    Dim sl = seg.SegLength
                    Dim a = Math.Max(d0, cum), b = Math.Min(d1, cum + sl)
                    If b > a OrElse (sl = 0 AndAlso a = b AndAlso d1 > d0 AndAlso a >= cum AndAlso a <= cum + sl) Then
                        pieces.Add(seg.SubSegment(a - cum, b - cum))
                    End If
                    cum += sl
                Next
                If pieces.Count > 0 Then result.Add(pieces)
            Next
            If result.Count = 0 Then
                ' A zero-length piece where both distances meet.
                Dim loc = Locate(d0, esriSegmentExtension.esriNoExtension)
                If loc IsNot Nothing Then
                    Dim ln As New Line()
                    ln.m_from = CopyPoint(loc.At) : ln.m_to = CopyPoint(loc.At)
                    result.Add(New List(Of SegmentBase) From {ln})
                End If
            End If
            outSubcurve = WrapSubcurve(result)
            Dim g = TryCast(outSubcurve, GeometryBase)
            If g IsNot Nothing Then
                g.SpatialReference = m_spatialReference : g.ZAware = m_zAware : g.MAware = m_mAware
            End If
        End Sub

        Public Sub QueryTangent(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, length As Double, tangent As ILine) Implements ICurve.QueryTangent
            Dim d = distanceAlongCurve
            If asRatio Then d *= Me.Length
            Dim loc = Locate(d, extension)
            If loc Is Nothing OrElse tangent Is Nothing Then Return
            Dim p0 = CopyPoint(loc.At)
            Dim p1 = CopyPoint(loc.At)
            p1.m_x += length * loc.DirX
            p1.m_y += length * loc.DirY
            tangent.PutCoords(p0, p1)
        End Sub

        ''' <summary>The point at distance d along the curve, extended along the end tangents where allowed.</summary>
        Friend Function Locate(d As Double, extension As esriSegmentExtension) As CurveLocation
            Dim parts = CurveParts()
            Dim first As SegmentBase = Nothing, last As SegmentBase = Nothing
            Dim total = 0.0
            For Each part In parts
                For Each seg In part
                    If first Is Nothing Then first = seg
                    last = seg
                    total += seg.SegLength
                Next
            Next
            If first Is Nothing Then
                Dim v = FirstVertex()
                If v Is Nothing Then Return Nothing
                Return New CurveLocation With {.At = CopyPoint(v), .DirX = 1, .DirY = 0}
            End If
            Dim ext = CInt(extension)
            If d < 0 AndAlso (ext And 1) <> 0 Then
                Dim a = first.DirectionAt(0)
                Dim p = CopyPoint(first.m_from)
                p.m_x += d * Math.Cos(a) : p.m_y += d * Math.Sin(a) : p.m_id = 0
                Return New CurveLocation With {.Seg = first, .Along = d, .SegAlong = d, .At = p, .DirX = Math.Cos(a), .DirY = Math.Sin(a)}
            End If
            If d > total AndAlso (ext And 2) <> 0 Then
                Dim a = last.DirectionAt(last.SegLength)
                Dim p = CopyPoint(last.m_to)
                p.m_x += (d - total) * Math.Cos(a) : p.m_y += (d - total) * Math.Sin(a) : p.m_id = 0
                Return New CurveLocation With {.Seg = last, .Along = d, .SegAlong = last.SegLength + d - total, .At = p,
                                               .DirX = Math.Cos(a), .DirY = Math.Sin(a), .Part = parts.Count - 1, .Index = parts(parts.Count - 1).Count - 1}
            End If
            d = Math.Max(0, Math.Min(total, d))
            Dim cum = 0.0
            For pi = 0 To parts.Count - 1
                Dim part = parts(pi)
                For si = 0 To part.Count - 1
                    Dim seg = part(si)
                    Dim sl = seg.SegLength
                    If d <= cum + sl OrElse seg Is last Then
                        Dim sa = Math.Max(0, Math.Min(sl, d - cum))
                        Dim a = seg.DirectionAt(sa)
                        Return New CurveLocation With {.Part = pi, .Index = si, .Seg = seg, .SegAlong = sa, .Along = cum + sa,
                                                       .At = seg.PointAtDistance(sa), .DirX = Math.Cos(a), .DirY = Math.Sin(a)}
                    End If
                    cum += sl
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>The nearest place on the curve to (x, y); with extension, the end tangents count too.</summary>
        Friend Function ProjectPoint(x As Double, y As Double, extension As esriSegmentExtension) As CurveLocation
            Dim parts = CurveParts()
            Dim best As CurveLocation = Nothing
            Dim cum = 0.0
            Dim first As SegmentBase = Nothing, last As SegmentBase = Nothing
            Dim lastPart = 0, lastIndex = 0
            For pi = 0 To parts.Count - 1
                Dim part = parts(pi)
                For si = 0 To part.Count - 1
                    Dim seg = part(si)
                    If first Is Nothing Then first = seg
                    last = seg : lastPart = pi : lastIndex = si
                    Dim sa = seg.NearestAlong(x, y)
                    Dim px As Double, py As Double
                    seg.XYAt(sa, px, py)
                    Dim dd = Dist(px, py, x, y)
                    If best Is Nothing OrElse dd < best.Distance Then
                        Dim a = seg.DirectionAt(sa)
                        best = New CurveLocation With {.Part = pi, .Index = si, .Seg = seg, .SegAlong = sa, .Along = cum + sa,
                                                       .Distance = dd, .DirX = Math.Cos(a), .DirY = Math.Sin(a)}
                    End If
                    cum += seg.SegLength
                Next
            Next
            If best Is Nothing Then
                Dim v = FirstVertex()
                If v Is Nothing Then Return Nothing
                Return New CurveLocation With {.At = CopyPoint(v), .DirX = 1, .DirY = 0, .Distance = Dist(v.m_x, v.m_y, x, y)}
            End If
            best.At = best.Seg.PointAtDistance(best.SegAlong)
            Dim ext = CInt(extension)
            If (ext And 1) <> 0 Then
                Dim a = first.DirectionAt(0)
                Dim ux = Math.Cos(a), uy = Math.Sin(a)
                Dim t = (x - first.m_from.m_x) * ux + (y - first.m_from.m_y) * uy
                If t < 0 Then
                    Dim px = first.m_from.m_x + t * ux, py = first.m_from.m_y + t * uy
                    Dim dd = Dist(px, py, x, y)
                    If dd < best.Distance Then
                        Dim p = CopyPoint(first.m_from) : p.m_x = px : p.m_y = py : p.m_id = 0
                        best = New CurveLocation With {.Seg = first, .SegAlong = t, .Along = t, .Distance = dd, .At = p, .DirX = ux, .DirY = uy}
                    End If
                End If
            End If
            If (ext And 2) <> 0 Then
                Dim a = last.DirectionAt(last.SegLength)
                Dim ux = Math.Cos(a), uy = Math.Sin(a)
                Dim t = (x - last.m_to.m_x) * ux + (y - last.m_to.m_y) * uy
                If t > 0 Then
                    Dim px = last.m_to.m_x + t * ux, py = last.m_to.m_y + t * uy
                    Dim dd = Dist(px, py, x, y)
                    If dd < best.Distance Then
                        Dim p = CopyPoint(last.m_to) : p.m_x = px : p.m_y = py : p.m_id = 0
                        best = New CurveLocation With {.Part = lastPart, .Index = lastIndex, .Seg = last, .SegAlong = last.SegLength + t,
                                                       .Along = cum + t, .Distance = dd, .At = p, .DirX = ux, .DirY = uy}
                    End If
                End If
            End If
            Return best
        End Function

        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            Dim loc = ProjectPoint(p.X, p.Y, extension)
            If loc Is Nothing Then Return OwnedCopy(New Pt(), Me)
            Return OwnedCopy(loc.At, Me)
        End Function

        Public Overrides Function ReturnDistance(other As IGeometry) As Double
            Dim p = TryCast(other, Pt)
            If p IsNot Nothing AndAlso Not p.IsEmpty AndAlso Not IsEmpty Then
                Return ProjectPoint(p.m_x, p.m_y, esriSegmentExtension.esriNoExtension).Distance
            End If
            Return MyBase.ReturnDistance(other)
        End Function

        ''' <summary>All segments of all parts, in order.</summary>
        Friend Function AllSegments() As List(Of SegmentBase)
            Dim all As New List(Of SegmentBase)
            For Each part In CurveParts()
                all.AddRange(part)
            Next
            Return all
        End Function
    End Class

End Namespace
