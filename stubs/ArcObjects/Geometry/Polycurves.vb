' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' Polylines and polygons: a list of parts (paths or rings) made of true segments. The point view, the
' segment view and the part view run over all parts in order and always show the same shape.

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point
Imports Env = ESRI.ArcGIS.Geometry.Envelope
Imports Nts = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Public MustInherit Class PolycurveBase
        Inherits CurveBase
        Implements IPolycurve2, IPointCollection, ISegmentCollection, IGeometryCollection, IZ, IConstructCurve

        Friend m_parts As New List(Of Path)

        ''' <summary>A new empty part of the right kind (Path for polylines, Ring for polygons).</summary>
        Friend MustOverride Function NewPart() As Path

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                For Each p In m_parts
                    If Not p.IsEmpty Then Return False
                Next
                Return True
            End Get
        End Property

        Public Overrides Property SpatialReference As ISpatialReference
            Get
                Return m_spatialReference
            End Get
            Set(value As ISpatialReference)
                m_spatialReference = value
                For Each p In m_parts
                    p.m_spatialReference = value
                Next
            End Set
        End Property

        Public Overrides Property ZAware As Boolean
            Get
                Return m_zAware
            End Get
            Set(value As Boolean)
                m_zAware = value
                For Each p In m_parts
                    p.m_zAware = value
                Next
            End Set
        End Property

        Public Overrides Property MAware As Boolean
            Get
                Return m_mAware
            End Get
            Set(value As Boolean)
                m_mAware = value
                For Each p In m_parts
                    p.m_mAware = value
                Next
            End Set
        End Property

        ' ---- parts and indices ----

        ''' <summary>Adopts a part: it takes this geometry's spatial reference and awareness.</summary>
        Friend Function Adopt(p As Path) As Path
            p.m_spatialReference = m_spatialReference
            p.m_zAware = m_zAware
            p.m_mAware = m_mAware
            Return p
        End Function

        Friend Function LastPart() As Path
            If m_parts.Count = 0 Then m_parts.Add(Adopt(NewPart()))
            Return m_parts(m_parts.Count - 1)
        End Function

        Private Sub LocateVertex(i As Integer, ByRef part As Path, ByRef local As Integer)
            If i >= 0 Then
                For Each p In m_parts
                    Dim n = p.VertexCount
                    If i < n Then
                        part = p : local = i
                        Return
                    End If
                    i -= n
                Next
            End If
            Throw New ArgumentOutOfRangeException("index", "There is no such point.")
        End Sub

        Private Function LocateSegment(i As Integer, ByRef part As Path, ByRef local As Integer) As Boolean
            If i < 0 Then Return False
            For Each p In m_parts
                Dim n = p.m_segs.Count
                If i < n Then
                    part = p : local = i
                    Return True
                End If
                i -= n
            Next
            Return False
        End Function

        ''' <summary>The parts that a geometry contributes when it is added to this one (copies).</summary>
        Friend Function PartsFrom(g As IGeometry) As List(Of Path)
            Dim list As New List(Of Path)
            If g Is Nothing Then Throw New ArgumentNullException("inGeometry")
            If TypeOf g Is Path Then
                Dim p = NewPart()
                p.CopyPartFrom(CType(g, Path))
                list.Add(Adopt(p))
            ElseIf TypeOf g Is PolycurveBase Then
                For Each src In CType(g, PolycurveBase).m_parts
                    Dim p = NewPart()
                    p.CopyPartFrom(src)
                    list.Add(Adopt(p))
                Next
            ElseIf TypeOf g Is SegmentBase Then
                Dim p = NewPart()
                p.AppendSegment(CopySegment(CType(g, ISegment)))
                list.Add(Adopt(p))
            ElseIf TypeOf g Is Env Then
                Dim e = CType(g, Env)
                If Not e.IsEmpty Then
                    Dim p = NewPart()
                    p.AppendVertex(NewXY(e.m_xmin, e.m_ymin))
                    p.AppendVertex(NewXY(e.m_xmin, e.m_ymax))
                    p.AppendVertex(NewXY(e.m_xmax, e.m_ymax))
                    p.AppendVertex(NewXY(e.m_xmax, e.m_ymin))
                    p.AppendVertex(NewXY(e.m_xmin, e.m_ymin))
                    list.Add(Adopt(p))
                End If
            Else
                Throw New ArgumentException("A " & g.GeometryType.ToString() & " cannot be a part of a " & GeometryType.ToString() & ".")
            End If
            Return list
        End Function

        ''' <summary>Replaces all parts by straight-line parts built from NTS lines (Z and M kept).</summary>
        Friend Sub SetPartsFromCurves(parts As List(Of Path))
            m_parts.Clear()
            For Each src In parts
                Dim p = NewPart()
                p.CopyPartFrom(src)
                m_parts.Add(Adopt(p))
            Next
        End Sub

        ' ---- CurveBase ----

        Friend Overrides Function CurveParts() As List(Of List(Of SegmentBase))
            Dim list As New List(Of List(Of SegmentBase))
            For Each p In m_parts
                list.Add(p.m_segs)
            Next
            Return list
        End Function

        Friend Overrides Function WrapSubcurve(parts As List(Of List(Of SegmentBase))) As ICurve
            Dim pl As New Polyline()
            For Each part In parts
                Dim p As New Path()
                p.m_segs.AddRange(part)
                pl.m_parts.Add(pl.Adopt(p))
            Next
            Return pl
        End Function

        Friend Overrides Function FirstVertex() As Pt
            For Each p In m_parts
                If p.VertexCount > 0 Then Return p.GetVertex(0)
            Next
            Return Nothing
        End Function

        Friend Overrides Function LastVertex() As Pt
            For i = m_parts.Count - 1 To 0 Step -1
                If m_parts(i).VertexCount > 0 Then Return m_parts(i).GetVertex(m_parts(i).VertexCount - 1)
            Next
            Return Nothing
        End Function

        ' On a part that holds a single point, setting the other end adds it, so that FromPoint and
        ' ToPoint set on a new polyline make a two-point line.
        Friend Overrides Sub SetFirstVertex(p As IPoint)
            For Each part In m_parts
                If part.VertexCount = 1 Then
                    part.InsertVertex(0, CopyPoint(p))
                    Return
                ElseIf part.VertexCount > 0 Then
                    part.SetVertex(0, CopyPoint(p))
                    Return
                End If
            Next
            LastPart().AppendVertex(CopyPoint(p))
        End Sub

        Friend Overrides Sub SetLastVertex(p As IPoint)
            For i = m_parts.Count - 1 To 0 Step -1
                If m_parts(i).VertexCount = 1 Then
                    m_parts(i).AppendVertex(CopyPoint(p))
                    Return
                ElseIf m_parts(i).VertexCount > 0 Then
                    m_parts(i).SetVertex(m_parts(i).VertexCount - 1, CopyPoint(p))
                    Return
                End If
            Next
            LastPart().AppendVertex(CopyPoint(p))
        End Sub

        Friend Overrides Sub ExtendBounds(b As Bounds)
            For Each p In m_parts
                p.ExtendBounds(b)
            Next
        End Sub

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            For Each p In m_parts
                p.VisitPoints(action)
            Next
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, PolycurveBase)
            Dim copies As New List(Of Path)
            For Each src In o.m_parts
                Dim p = NewPart()
                p.CopyPartFrom(src)
                copies.Add(p)
            Next
            m_parts.Clear()
            For Each p In copies
                m_parts.Add(Adopt(p))
            Next
            m_knownSimple = o.m_knownSimple
        End Sub

        Friend Overrides Function StructureKey() As String
            Return String.Join(";", m_parts.Select(Function(p) p.StructureKey()))
        End Function

        ' ---- IPointCollection ----

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Dim n = 0
                For Each p In m_parts
                    n += p.VertexCount
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Dim part As Path = Nothing, local As Integer
                LocateVertex(i, part, local)
                Return OwnedCopy(part.GetVertex(local), Me)
            End Get
        End Property

        ''' <summary>Adds a vertex at the end of the last part, or before/after the vertex with that index.</summary>
        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            m_knownSimple = False
            If b >= 0 Then
                Dim part As Path = Nothing, local As Integer
                LocateVertex(b, part, local)
                part.InsertVertex(local, CopyPoint(inPoint))
            ElseIf a >= 0 Then
                Dim part As Path = Nothing, local As Integer
                LocateVertex(a, part, local)
                part.InsertVertex(local + 1, CopyPoint(inPoint))
            Else
                LastPart().AppendVertex(CopyPoint(inPoint))
            End If
        End Sub

        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            Dim pts As New List(Of Pt)
            For i = 0 To newPoints.PointCount - 1
                pts.Add(CopyPoint(newPoints.Point(i)))
            Next
            Dim part = LastPart()
            For Each p In pts
                part.AppendVertex(p)
            Next
            m_knownSimple = False
        End Sub

        Public Sub UpdatePoint(i As Integer, p As IPoint) Implements IPointCollection.UpdatePoint
            Dim part As Path = Nothing, local As Integer
            LocateVertex(i, part, local)
            part.SetVertex(local, CopyPoint(p))
            m_knownSimple = False
        End Sub

        ' ---- ISegmentCollection ----

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Dim n = 0
                For Each p In m_parts
                    n += p.m_segs.Count
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property Segment(i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                Dim part As Path = Nothing, local As Integer
                If Not LocateSegment(i, part, local) Then Throw New ArgumentOutOfRangeException("index", "There is no segment " & i & ".")
                Return part.m_segs(local)
            End Get
        End Property

        ''' <summary>
        ''' Appends a copy of the segment to the last part when it starts where that part ends, otherwise
        ''' starts a new part with it. Before/After insert at that segment index instead.
        ''' </summary>
        Public Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            Dim s = CopySegment(inSegment)
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            m_knownSimple = False
            If b >= 0 OrElse a >= 0 Then
                Dim index = If(b >= 0, b, a + 1)
                InsertSegmentsAt(index, New List(Of SegmentBase) From {s})
                Return
            End If
            AppendConnected(s)
        End Sub

        Private Sub AppendConnected(s As SegmentBase)
            If m_parts.Count > 0 Then
                Dim last = m_parts(m_parts.Count - 1)
                If last.m_segs.Count = 0 OrElse SameXY(last.m_segs(last.m_segs.Count - 1).m_to, s.m_from) Then
                    last.AppendSegment(s)
                    Return
                End If
            End If
            Dim p = Adopt(NewPart())
            p.AppendSegment(s)
            m_parts.Add(p)
        End Sub

        Private Sub InsertSegmentsAt(index As Integer, segs As List(Of SegmentBase))
            Dim part As Path = Nothing, local As Integer
            If LocateSegment(index, part, local) Then
                part.InsertSegments(local, segs)
            Else
                Dim last = LastPart()
                last.InsertSegments(last.m_segs.Count, segs)
            End If
        End Sub

        Public Sub AddSegmentCollection(newSegments As ISegmentCollection) Implements ISegmentCollection.AddSegmentCollection
            For Each s In Path.SegmentsOf(newSegments)
                AppendConnected(s)
            Next
            m_knownSimple = False
        End Sub

        Public Sub InsertSegmentCollection(index As Integer, newSegments As ISegmentCollection) Implements ISegmentCollection.InsertSegmentCollection
            InsertSegmentsAt(index, Path.SegmentsOf(newSegments))
            m_knownSimple = False
        End Sub

        Public Sub RemoveSegments(fromIndex As Integer, count As Integer, closeGap As Boolean) Implements ISegmentCollection.RemoveSegments
            For k = 1 To count
                Dim part As Path = Nothing, local As Integer
                If Not LocateSegment(fromIndex, part, local) Then Throw New ArgumentOutOfRangeException("fromIndex")
                part.RemoveSegmentsAt(local, 1, closeGap)
            Next
            m_knownSimple = False
        End Sub

        ' ---- IGeometryCollection ----

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_parts.Count
            End Get
        End Property

        ''' <summary>Part index (a Path or Ring): the live part, so changes to it change this geometry.</summary>
        Public ReadOnly Property Geometry(index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_parts(index)
            End Get
        End Property

        ''' <summary>Adds copies of the parts of inGeometry (a path, ring, segment, polyline, polygon or envelope).</summary>
        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            Dim parts = PartsFrom(inGeometry)
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            Dim index = If(b >= 0, b, If(a >= 0, a + 1, m_parts.Count))
            index = Math.Max(0, Math.Min(m_parts.Count, index))
            m_parts.InsertRange(index, parts)
            m_knownSimple = False
        End Sub

        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            If count > 0 AndAlso newGeometries IsNot Nothing Then AddGeometry(newGeometries)
        End Sub

        Public Sub AddGeometryCollection(newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            Dim items As New List(Of IGeometry)
            For i = 0 To newGeometries.GeometryCount - 1
                items.Add(newGeometries.Geometry(i))
            Next
            For Each g In items
                AddGeometry(g)
            Next
        End Sub

        ''' <summary>The parts were changed through references: the shape is no longer known to be simple.</summary>
        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
            m_knownSimple = False
            For Each p In m_parts
                Adopt(p)
            Next
        End Sub

        ' ---- IZ ----

        Public Sub SetConstantZ(zLevel As Double) Implements IZ.SetConstantZ
            SetAllZ(zLevel)
        End Sub

        ' ---- IPolycurve, IPolycurve2 ----

        ''' <summary>Replaces every segment by straight lines no longer than maxSegmentLength; curves deviate at most maxDeviation.</summary>
        Public Sub Densify(maxSegmentLength As Double, maxDeviation As Double) Implements IPolycurve.Densify
            DensifyCore(maxSegmentLength, maxDeviation, 0)
        End Sub

        ''' <summary>As Densify, with curves split so that no piece turns by more than maxDeviationAngle (radians).</summary>
        Public Sub DensifyByAngle(maxSegmentLength As Double, maxDeviationAngle As Double) Implements IPolycurve2.DensifyByAngle
            DensifyCore(maxSegmentLength, 0, maxDeviationAngle)
        End Sub

        Private Sub DensifyCore(maxLength As Double, maxDeviation As Double, maxAngle As Double)
            For Each part In m_parts
                Dim segs As New List(Of SegmentBase)
                For Each s In part.m_segs
                    Dim n = s.DensifyCount(maxLength, maxDeviation, maxAngle)
                    If TypeOf s Is Line AndAlso n = 1 Then
                        segs.Add(s)
                        Continue For
                    End If
                    Dim pts = s.EvenPoints(n)
                    For i = 0 To n - 1
                        Dim ln As New Line()
                        ln.m_from = pts(i) : ln.m_to = If(i = n - 1, pts(i + 1), CopyPoint(pts(i + 1)))
                        segs.Add(ln)
                    Next
                Next
                part.m_segs.Clear()
                part.m_segs.AddRange(segs)
            Next
        End Sub

        ''' <summary>Douglas-Peucker generalization of each part (curves become lines).</summary>
        Public Sub Generalize(maxAllowableOffset As Double) Implements IPolycurve.Generalize
            For Each part In m_parts
                If part.m_segs.Count = 0 Then Continue For
                Dim coords = NtsConvert.PartCoordinates(part, True)
                Dim simple = NetTopologySuite.Simplify.DouglasPeuckerLineSimplifier.Simplify(coords, Math.Max(0, maxAllowableOffset))
                If TypeOf part Is Ring AndAlso simple.Length < 4 Then Continue For
                If simple.Length < 2 Then Continue For
                part.ReplacePoints(NtsConvert.PointsFromCoordinates(simple))
            Next
            m_knownSimple = False
        End Sub

        ''' <summary>
        ''' Adds a vertex where splitPoint projects onto the curve (at the projection, or at splitPoint itself
        ''' when projectOnto is False). createPart also cuts a polyline part in two there. splitHappened is
        ''' False when the place is an existing vertex and no part was cut. newSegmentIndex is the index, in
        ''' its part, of the segment that starts at the split.
        ''' </summary>
        Public Sub SplitAtPoint(splitPoint As IPoint, projectOnto As Boolean, createPart As Boolean,
                                ByRef splitHappened As Boolean, ByRef newPartIndex As Integer, ByRef newSegmentIndex As Integer) Implements IPolycurve.SplitAtPoint
            splitHappened = False
            Dim loc = ProjectPoint(splitPoint.X, splitPoint.Y, esriSegmentExtension.esriNoExtension)
            If loc Is Nothing OrElse loc.Seg Is Nothing Then Return
            Dim part = m_parts(loc.Part)
            Dim seg = loc.Seg
            Dim sl = seg.SegLength
            Dim tol = Tolerance(Me)
            newPartIndex = loc.Part
            Dim cutAt As Integer
            If loc.SegAlong <= tol OrElse loc.SegAlong >= sl - tol Then
                cutAt = If(loc.SegAlong <= tol, loc.Index, loc.Index + 1)
                newSegmentIndex = cutAt
            Else
                Dim np As Pt
                If projectOnto Then
                    np = CopyPoint(loc.At)
                Else
                    np = CopyPoint(splitPoint)
                    If Double.IsNaN(np.m_z) Then np.m_z = loc.At.m_z
                    If Double.IsNaN(np.m_m) Then np.m_m = loc.At.m_m
                End If
                Dim a = seg.SubSegment(0, loc.SegAlong)
                Dim b = seg.SubSegment(loc.SegAlong, sl)
                a.SetEnds(Nothing, np)
                b.SetEnds(CopyPoint(np), Nothing)
                part.m_segs(loc.Index) = a
                part.m_segs.Insert(loc.Index + 1, b)
                cutAt = loc.Index + 1
                newSegmentIndex = cutAt
                splitHappened = True
            End If
            If createPart AndAlso TypeOf Me Is Polyline AndAlso cutAt > 0 AndAlso cutAt < part.m_segs.Count Then
                Dim tail = Adopt(NewPart())
                tail.m_segs.AddRange(part.m_segs.GetRange(cutAt, part.m_segs.Count - cutAt))
                part.m_segs.RemoveRange(cutAt, part.m_segs.Count - cutAt)
                m_parts.Insert(loc.Part + 1, tail)
                newPartIndex = loc.Part + 1
                newSegmentIndex = 0
                splitHappened = True
            End If
            If splitHappened Then m_knownSimple = False
        End Sub

        ' ---- IConstructCurve ----

        ''' <summary>
        ''' Makes this geometry the offset of inCurve: positive offsets lie to the right of the curve's
        ''' direction. offsetHow is a set of flags, as the offset tools pass it (their mitre, bevel and round
        ''' options are 2, 4 and 8, with 1 added): 2 mitred corners, 4 bevelled, anything else rounded;
        ''' bevelRatio is the mitre limit.
        ''' </summary>
        Public Sub ConstructOffset(inCurve As IPolycurve, offset As Double, Optional ByRef offsetHow As Object = Nothing, Optional ByRef bevelRatio As Object = Nothing) Implements IConstructCurve.ConstructOffset
            Dim src = TryCast(inCurve, GeometryBase)
            If src Is Nothing Then Throw New ArgumentNullException("inCurve")
            If offset = 0 Then
                SetPartsFromCurves(PartsFrom(inCurve))
            Else
                Dim how = OptionalIndex(offsetHow)
                Dim join = NetTopologySuite.Operation.Buffer.JoinStyle.Round
                If (how And 2) <> 0 Then
                    join = NetTopologySuite.Operation.Buffer.JoinStyle.Mitre
                ElseIf (how And 4) <> 0 Then
                    join = NetTopologySuite.Operation.Buffer.JoinStyle.Bevel
                End If
                Dim limit = 10.0
                If bevelRatio IsNot Nothing AndAlso IsNumeric(bevelRatio) AndAlso CDbl(bevelRatio) > 0 Then limit = CDbl(bevelRatio)
                Dim g = NtsConvert.ToNts(inCurve)
                Dim res = NetTopologySuite.Operation.Buffer.OffsetCurve.GetCurve(g, -offset, 16, join, limit)
                Dim pl = CType(NtsConvert.FromNts(res, 1), Polyline)
                SetPartsFromCurves(pl.m_parts)
            End If
            SpatialReference = src.m_spatialReference
            ZAware = src.m_zAware
            MAware = src.m_mAware
            m_knownSimple = False
        End Sub

        ''' <summary>Removes zero-length segments (full circles stay) and then empty parts.</summary>
        Friend Sub DropDegenerate()
            For Each part In m_parts
                part.m_segs.RemoveAll(Function(s) Not (TypeOf s Is CircularArc AndAlso CType(s, CircularArc).m_full) AndAlso
                                                  (s.IsEmpty OrElse SameXY(s.m_from, s.m_to) AndAlso s.SegLength <= Tolerance(Me) * 0.000001))
            Next
            m_parts.RemoveAll(Function(p) p.m_segs.Count = 0)
        End Sub
    End Class

    ' ---- Polyline --------------------------------------------------------------------------------------

    Public Class Polyline
        Inherits PolycurveBase
        Implements IPolyline5

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        Friend Overrides Function NewPart() As Path
            Return New Path()
        End Function

        ''' <summary>Reverses the direction: every part runs the other way and the parts come in reverse order.</summary>
        Public Overrides Sub ReverseOrientation()
            m_parts.Reverse()
            For Each p In m_parts
                p.ReverseCore()
            Next
        End Sub

        ''' <summary>
        ''' Drops zero-length segments and empty parts, then splits the parts where they cross or touch
        ''' themselves or each other (a polyline's simplify is planar); parts that meet nothing keep their
        ''' segments.
        ''' </summary>
        Friend Overrides Sub SimplifyCore()
            DropDegenerate()
            If m_parts.Count = 0 Then Return
            Dim lines = m_parts.Select(Function(p) NtsConvert.NtsFactory.CreateLineString(NtsConvert.PartCoordinates(p, True))).ToArray()
            Dim all As Nts.Geometry = NtsConvert.NtsFactory.CreateMultiLineString(lines)
            If all.IsSimple Then Return
            Dim noded = NetTopologySuite.Operation.OverlayNG.OverlayNGRobust.Union(all)
            Dim pieces = CType(NtsConvert.FromNts(noded, 1), Polyline)
            m_parts.Clear()
            m_parts.AddRange(pieces.m_parts)
        End Sub

        ''' <summary>
        ''' Replaces the stretch of a part between the first and last crossings with reshapePath. With
        ''' one crossing, the end of the part on the side the path runs to is replaced by the rest of the
        ''' path. False when the path does not cross the polyline.
        ''' </summary>
        Public Function Reshape(reshapePath As IPath) As Boolean Implements IPolyline.Reshape
            Dim rp = TryCast(reshapePath, Path)
            If rp Is Nothing OrElse rp.m_segs.Count = 0 Then Return False
            Dim rLine = NtsConvert.ToNts(rp)
            For pi = 0 To m_parts.Count - 1
                Dim part = m_parts(pi)
                If part.m_segs.Count = 0 Then Continue For
                Dim inter = NtsConvert.ToNts(part).Intersection(rLine)
                Dim crossings As New List(Of Nts.Coordinate)
                For Each c In inter.Coordinates
                    crossings.Add(c)
                Next
                If crossings.Count = 0 Then Continue For
                ' Order the crossings along the reshape path.
                Dim onR As New List(Of Double), onL As New List(Of Double)
                For Each c In crossings
                    onR.Add(rp.ProjectPoint(c.X, c.Y, esriSegmentExtension.esriNoExtension).Along)
                Next
                Dim order = Enumerable.Range(0, crossings.Count).OrderBy(Function(i) onR(i)).ToList()
                Dim first = order(0), last = order(order.Count - 1)
                Dim lLen = part.Length, rLen = rp.Length
                Dim newSegs As New List(Of SegmentBase)
                If onR(last) - onR(first) > Tolerance(Me) Then
                    Dim l1 = part.ProjectPoint(crossings(first).X, crossings(first).Y, esriSegmentExtension.esriNoExtension).Along
                    Dim l2 = part.ProjectPoint(crossings(last).X, crossings(last).Y, esriSegmentExtension.esriNoExtension).Along
                    Dim middle = SubSegs(rp, onR(first), onR(last))
                    If l1 > l2 Then
                        Dim t = l1 : l1 = l2 : l2 = t
                        ReverseSegs(middle)
                    End If
                    newSegs.AddRange(SubSegs(part, 0, l1))
                    newSegs.AddRange(middle)
                    newSegs.AddRange(SubSegs(part, l2, lLen))
                Else
                    ' One crossing: the longer end of the path replaces the end of the part it runs toward.
                    Dim rAt = onR(first)
                    Dim lAt = part.ProjectPoint(crossings(first).X, crossings(first).Y, esriSegmentExtension.esriNoExtension).Along
                    Dim tail As List(Of SegmentBase)
                    If rLen - rAt >= rAt Then
                        tail = SubSegs(rp, rAt, rLen)
                    Else
                        tail = SubSegs(rp, 0, rAt)
                        ReverseSegs(tail)
                    End If
                    If tail.Count = 0 Then Return False
                    Dim tailEnd = tail(tail.Count - 1).m_to
                    Dim toFrom = Dist(tailEnd, part.m_segs(0).m_from)
                    Dim toEnd = Dist(tailEnd, part.m_segs(part.m_segs.Count - 1).m_to)
                    If toEnd <= toFrom Then
                        newSegs.AddRange(SubSegs(part, 0, lAt))
                        newSegs.AddRange(tail)
                    Else
                        ReverseSegs(tail)
                        newSegs.AddRange(tail)
                        newSegs.AddRange(SubSegs(part, lAt, lLen))
                    End If
                End If
                ' Join the pieces exactly.
                For i = 1 To newSegs.Count - 1
                    If Not SameXY(newSegs(i - 1).m_to, newSegs(i).m_from) Then
                        newSegs(i).SetEnds(CopyPoint(newSegs(i - 1).m_to), Nothing)
                    End If
                Next
                newSegs.RemoveAll(Function(s) s.SegLength = 0)
                If newSegs.Count = 0 Then Return False
                part.m_segs.Clear()
                part.m_segs.AddRange(newSegs)
                m_knownSimple = False
                Return True
            Next
            Return False
        End Function

        Private Shared Function SubSegs(p As Path, d0 As Double, d1 As Double) As List(Of SegmentBase)
            If d1 - d0 <= 0 Then Return New List(Of SegmentBase)
            Dim c As ICurve = Nothing
            p.GetSubcurve(d0, d1, False, c)
            Return New List(Of SegmentBase)(CType(c, Path).m_segs)
        End Function

        Private Shared Sub ReverseSegs(segs As List(Of SegmentBase))
            segs.Reverse()
            For Each s In segs
                s.ReverseCore()
            Next
        End Sub
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    ' ---- Polygon ---------------------------------------------------------------------------------------

    ''' <summary>A polygon: rings, exterior rings clockwise and interior rings counter-clockwise once simple.</summary>
    Public Class Polygon
        Inherits PolycurveBase
        Implements IPolygon4, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Friend Overrides Function NewPart() As Path
            Return New Ring()
        End Function

        ''' <summary>Reverses every ring (the ring order stays).</summary>
        Public Overrides Sub ReverseOrientation()
            For Each p In m_parts
                p.ReverseCore()
            Next
        End Sub

        ''' <summary>Exterior rings count positive (clockwise), interior rings negative.</summary>
        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Dim a = 0.0
                For Each p In m_parts
                    a -= Path.SignedArea(p.m_segs)
                Next
                Return a
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Dim p = OwnedCopy(New Pt(), Me)
                If IsEmpty Then Return p
                Dim c = NtsConvert.ToNts(Me).Centroid
                If Not c.IsEmpty Then p.m_x = c.X : p.m_y = c.Y
                Return p
            End Get
        End Property

        ''' <summary>The rings as paths of a polyline (curves kept).</summary>
        Public Overrides ReadOnly Property Boundary As IGeometry
            Get
                Dim pl As New Polyline()
                pl.m_spatialReference = m_spatialReference
                pl.m_zAware = m_zAware : pl.m_mAware = m_mAware
                For Each r In m_parts
                    If r.m_segs.Count = 0 Then Continue For
                    Dim p As New Path()
                    p.CopyPartFrom(r)
                    If Not SameXY(p.m_segs(0).m_from, p.m_segs(p.m_segs.Count - 1).m_to) Then
                        Dim ln As New Line()
                        ln.m_from = CopyPoint(p.m_segs(p.m_segs.Count - 1).m_to) : ln.m_to = CopyPoint(p.m_segs(0).m_from)
                        p.m_segs.Add(ln)
                    End If
                    pl.m_parts.Add(pl.Adopt(p))
                Next
                Return pl
            End Get
        End Property

        Public Sub SimplifyPreserveFromTo() Implements IPolygon.SimplifyPreserveFromTo
            Simplify()
        End Sub

        ''' <summary>
        ''' Closes rings, drops zero-length segments and empty rings. A valid shape keeps its true curves and
        ''' has its rings oriented (exterior clockwise, interior counter-clockwise) and ordered (each exterior
        ''' ring followed by its holes); an invalid one is repaired by NetTopologySuite's GeometryFixer.
        ''' </summary>
        Friend Overrides Sub SimplifyCore()
            DropDegenerate()
            For Each r In m_parts
                CType(r, Ring).Close()
            Next
            m_parts.RemoveAll(Function(r) EnclosesNothing(r))
            If m_parts.Count = 0 Then Return
            Dim nts = NtsConvert.ToNts(Me)
            If nts.IsValid Then
                Dim polys = m_parts.Select(Function(r) NtsConvert.RingToNtsPolygon(r)).ToList()
                Dim depth(m_parts.Count - 1) As Integer
                Dim parent(m_parts.Count - 1) As Integer
                For i = 0 To m_parts.Count - 1
                    parent(i) = -1
                    Dim inside = polys(i).InteriorPoint
                    Dim bestArea = Double.MaxValue
                    For j = 0 To m_parts.Count - 1
                        If i = j Then Continue For
                        If polys(j).Area > polys(i).Area AndAlso polys(j).Contains(inside) Then
                            depth(i) += 1
                            If polys(j).Area < bestArea Then bestArea = polys(j).Area : parent(i) = j
                        End If
                    Next
                Next
                For i = 0 To m_parts.Count - 1
                    Dim signed = Path.SignedArea(m_parts(i).m_segs)
                    Dim exterior = depth(i) Mod 2 = 0
                    If (exterior AndAlso signed > 0) OrElse (Not exterior AndAlso signed < 0) Then m_parts(i).ReverseCore()
                Next
                Dim ordered As New List(Of Path)
                For i = 0 To m_parts.Count - 1
                    If depth(i) Mod 2 <> 0 Then Continue For
                    ordered.Add(m_parts(i))
                    For j = 0 To m_parts.Count - 1
                        If depth(j) Mod 2 <> 0 AndAlso parent(j) = i Then ordered.Add(m_parts(j))
                    Next
                Next
                For j = 0 To m_parts.Count - 1
                    If Not ordered.Contains(m_parts(j)) Then ordered.Add(m_parts(j))
                Next
                m_parts.Clear()
                m_parts.AddRange(ordered)
            Else
                Dim starts = m_parts.Select(Function(r) CopyPoint(r.GetVertex(0))).ToList()
                Dim fixedShape = NetTopologySuite.Geometries.Utilities.GeometryFixer.Fix(nts)
                Dim pg = CType(NtsConvert.FromNts(fixedShape, 2), Polygon)
                SetPartsFromCurves(pg.m_parts)
                ' Keep the old start vertices where the repaired rings still pass through them.
                For Each r In m_parts
                    RotateToStart(r, starts)
                Next
            End If
        End Sub

        ''' <summary>True for a ring whose points all lie on one line (it encloses no area at all).</summary>
        Private Shared Function EnclosesNothing(r As Path) As Boolean
            Dim c = NtsConvert.PartCoordinates(r, False)
            If c.Length < 3 Then Return True
            Dim fan = 0.0
            For i = 1 To c.Length - 2
                fan += Math.Abs((c(i).X - c(0).X) * (c(i + 1).Y - c(0).Y) - (c(i + 1).X - c(0).X) * (c(i).Y - c(0).Y))
            Next
            Dim env = r.Envelope
            Dim size = Math.Max(env.Width, env.Height)
            Return fan <= 0.000000000001 * size * size
        End Function

        Private Shared Sub RotateToStart(r As Path, starts As List(Of Pt))
            For Each s In starts
                For k = 1 To r.m_segs.Count - 1
                    If SameXY(r.m_segs(k).m_from, s) Then
                        Dim head = r.m_segs.GetRange(0, k)
                        r.m_segs.RemoveRange(0, k)
                        r.m_segs.AddRange(head)
                        Return
                    End If
                Next
            Next
        End Sub

        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            If CoversPoint(p) Then Return OwnedCopy(CopyPoint(p), Me)
            Return MyBase.ReturnNearestPoint(p, esriSegmentExtension.esriNoExtension)
        End Function

        Public Overrides Function ReturnDistance(other As IGeometry) As Double
            Dim p = TryCast(other, Pt)
            If p IsNot Nothing AndAlso CoversPoint(p) Then Return 0
            If p IsNot Nothing Then Return MyBase.ReturnDistance(other)
            Return NtsConvert.ToNts(Me).Distance(NtsConvert.ToNts(other))
        End Function

        Private Function CoversPoint(p As IPoint) As Boolean
            If IsEmpty OrElse p Is Nothing OrElse p.IsEmpty Then Return False
            Return NtsConvert.ToNts(Me).Covers(NtsConvert.ToNts(p))
        End Function
    End Class

    Public Class PolygonClass
        Inherits Polygon
    End Class

End Namespace
