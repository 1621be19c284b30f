' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' Paths and rings: one connected run of segments. The point view (vertices) and the segment view are two
' views of the same segment list: vertex 0 is the from point of segment 0, vertex i the to point of
' segment i - 1. A path with one vertex and no segment keeps that vertex on its own.

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point

Namespace ESRI.ArcGIS.Geometry

    Public Class Path
        Inherits CurveBase
        Implements IPath, IPointCollection, ISegmentCollection, IZ

        Friend m_segs As New List(Of SegmentBase)
        Friend m_lone As Pt

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPath
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_segs.Count = 0 AndAlso m_lone Is Nothing
            End Get
        End Property

        ' ---- the vertex and segment primitives (used by the polycurves too) ----

        Friend ReadOnly Property VertexCount As Integer
            Get
                If m_segs.Count > 0 Then Return m_segs.Count + 1
                Return If(m_lone Is Nothing, 0, 1)
            End Get
        End Property

        ''' <summary>The live vertex i.</summary>
        Friend Function GetVertex(i As Integer) As Pt
            If i < 0 OrElse i >= VertexCount Then Throw New ArgumentOutOfRangeException("index", "There is no vertex " & i & ".")
            If m_segs.Count = 0 Then Return m_lone
            If i = 0 Then Return m_segs(0).m_from
            Return m_segs(i - 1).m_to
        End Function

        ''' <summary>Moves vertex i to p (p is kept, so pass a copy); the segments on both sides follow.</summary>
        Friend Sub SetVertex(i As Integer, p As Pt)
            If i < 0 OrElse i >= VertexCount Then Throw New ArgumentOutOfRangeException("index", "There is no vertex " & i & ".")
            If m_segs.Count = 0 Then
                m_lone = p
                Return
            End If
            If i > 0 Then m_segs(i - 1).SetEnds(Nothing, If(i < m_segs.Count, CopyPoint(p), p))
            If i < m_segs.Count Then m_segs(i).SetEnds(p, Nothing)
        End Sub

        ''' <summary>Adds a vertex at the end, joined by a straight line.</summary>
        Friend Sub AppendVertex(p As Pt)
            If m_segs.Count = 0 Then
                If m_lone Is Nothing Then
                    m_lone = p
                Else
                    Dim ln As New Line()
                    ln.m_from = m_lone : ln.m_to = p
                    m_segs.Add(ln)
                    m_lone = Nothing
                End If
                Return
            End If
            Dim l2 As New Line()
            l2.m_from = CopyPoint(m_segs(m_segs.Count - 1).m_to) : l2.m_to = p
            m_segs.Add(l2)
        End Sub

        ''' <summary>Inserts a vertex before vertex i; the segment that spanned the place becomes two lines.</summary>
        Friend Sub InsertVertex(i As Integer, p As Pt)
            Dim n = VertexCount
            If i >= n OrElse i < 0 Then
                AppendVertex(p)
                Return
            End If
            If m_segs.Count = 0 Then
                ' One lone vertex: p comes first.
                Dim ln As New Line()
                ln.m_from = p : ln.m_to = m_lone
                m_segs.Add(ln)
                m_lone = Nothing
                Return
            End If
            If i = 0 Then
                Dim ln As New Line()
                ln.m_from = p : ln.m_to = CopyPoint(m_segs(0).m_from)
                m_segs.Insert(0, ln)
                Return
            End If
            Dim old = m_segs(i - 1)
            Dim a As New Line(), b As New Line()
            a.m_from = CopyPoint(old.m_from) : a.m_to = p
            b.m_from = CopyPoint(p) : b.m_to = CopyPoint(old.m_to)
            m_segs(i - 1) = a
            m_segs.Insert(i, b)
        End Sub

        Friend Sub AppendSegment(seg As SegmentBase)
            m_lone = Nothing
            m_segs.Add(seg)
        End Sub

        Friend Sub InsertSegments(index As Integer, segs As List(Of SegmentBase))
            If segs.Count = 0 Then Return
            m_lone = Nothing
            index = Math.Max(0, Math.Min(m_segs.Count, index))
            m_segs.InsertRange(index, segs)
        End Sub

        ''' <summary>Removes count segments from fromIndex; closeGap joins the neighbours across the gap.</summary>
        Friend Sub RemoveSegmentsAt(fromIndex As Integer, count As Integer, closeGap As Boolean)
            If count <= 0 Then Return
            If fromIndex < 0 OrElse fromIndex + count > m_segs.Count Then Throw New ArgumentOutOfRangeException("fromIndex")
            Dim firstRemoved = m_segs(fromIndex)
            m_segs.RemoveRange(fromIndex, count)
            If m_segs.Count = 0 Then
                m_lone = CopyPoint(firstRemoved.m_from)
                Return
            End If
            If closeGap AndAlso fromIndex > 0 AndAlso fromIndex < m_segs.Count Then
                Dim prev = m_segs(fromIndex - 1), nxt = m_segs(fromIndex)
                If Not SameXY(prev.m_to, nxt.m_from) Then nxt.SetEnds(CopyPoint(prev.m_to), Nothing)
            End If
        End Sub

        ''' <summary>Replaces the whole path by straight lines through the points.</summary>
        Friend Sub ReplacePoints(pts As List(Of Pt))
            m_segs.Clear()
            m_lone = Nothing
            For Each p In pts
                AppendVertex(p)
            Next
        End Sub

        Friend Sub ReverseCore()
            m_segs.Reverse()
            For Each s In m_segs
                s.ReverseCore()
            Next
        End Sub

        Friend Sub CopyPartFrom(o As Path)
            m_segs.Clear()
            For Each s In o.m_segs
                m_segs.Add(CType(s.Clone(), SegmentBase))
            Next
            m_lone = If(o.m_lone Is Nothing, Nothing, CopyPoint(o.m_lone))
        End Sub

        ' ---- CurveBase ----

        Friend Overrides Function CurveParts() As List(Of List(Of SegmentBase))
            Return New List(Of List(Of SegmentBase)) From {m_segs}
        End Function

        Friend Overrides Function WrapSubcurve(parts As List(Of List(Of SegmentBase))) As ICurve
            Dim p As New Path()
            For Each part In parts
                p.m_segs.AddRange(part)
            Next
            Return p
        End Function

        Friend Overrides Function FirstVertex() As Pt
            Return If(VertexCount = 0, Nothing, GetVertex(0))
        End Function

        Friend Overrides Function LastVertex() As Pt
            Return If(VertexCount = 0, Nothing, GetVertex(VertexCount - 1))
        End Function

        Friend Overrides Sub SetFirstVertex(p As IPoint)
            If VertexCount = 1 Then InsertVertex(0, CopyPoint(p)) Else If VertexCount = 0 Then AppendVertex(CopyPoint(p)) Else SetVertex(0, CopyPoint(p))
        End Sub

        Friend Overrides Sub SetLastVertex(p As IPoint)
            If VertexCount <= 1 Then AppendVertex(CopyPoint(p)) Else SetVertex(VertexCount - 1, CopyPoint(p))
        End Sub

        Public Overrides Sub ReverseOrientation()
            ReverseCore()
        End Sub

        Friend Overrides Sub ExtendBounds(b As Bounds)
            For Each s In m_segs
                s.ExtendBounds(b)
            Next
            If m_lone IsNot Nothing Then b.Add(m_lone.m_x, m_lone.m_y)
        End Sub

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            For Each s In m_segs
                s.VisitPoints(action)
            Next
            If m_lone IsNot Nothing Then action(m_lone)
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            CopyPartFrom(CType(other, Path))
        End Sub

        Friend Overrides Function StructureKey() As String
            Return String.Join(",", m_segs.Select(Function(s) s.StructureKey())) & If(m_lone Is Nothing, "", "lone")
        End Function

        ' ---- IPointCollection ----

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return VertexCount
            End Get
        End Property

        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return OwnedCopy(GetVertex(i), Me)
            End Get
        End Property

        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            If b >= 0 Then
                InsertVertex(b, CopyPoint(inPoint))
            ElseIf a >= 0 Then
                InsertVertex(a + 1, CopyPoint(inPoint))
            Else
                AppendVertex(CopyPoint(inPoint))
            End If
        End Sub

        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            Dim n = newPoints.PointCount
            For i = 0 To n - 1
                AppendVertex(CopyPoint(newPoints.Point(i)))
            Next
        End Sub

        Public Sub UpdatePoint(i As Integer, p As IPoint) Implements IPointCollection.UpdatePoint
            SetVertex(i, CopyPoint(p))
        End Sub

        ' ---- ISegmentCollection ----

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Return m_segs.Count
            End Get
        End Property

        Public ReadOnly Property Segment(i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                Return m_segs(i)
            End Get
        End Property

        Public Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            Dim s = CopySegment(inSegment)
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            If b >= 0 Then
                InsertSegments(b, New List(Of SegmentBase) From {s})
            ElseIf a >= 0 Then
                InsertSegments(a + 1, New List(Of SegmentBase) From {s})
            Else
                AppendSegment(s)
            End If
        End Sub

        Public Sub AddSegmentCollection(newSegments As ISegmentCollection) Implements ISegmentCollection.AddSegmentCollection
            For Each s In SegmentsOf(newSegments)
                AppendSegment(s)
            Next
        End Sub

        Public Sub InsertSegmentCollection(index As Integer, newSegments As ISegmentCollection) Implements ISegmentCollection.InsertSegmentCollection
            InsertSegments(index, SegmentsOf(newSegments))
        End Sub

        Public Sub RemoveSegments(fromIndex As Integer, count As Integer, closeGap As Boolean) Implements ISegmentCollection.RemoveSegments
            RemoveSegmentsAt(fromIndex, count, closeGap)
        End Sub

        ''' <summary>Copies of the segments of a segment collection (taken before any change to this one).</summary>
        Friend Shared Function SegmentsOf(sc As ISegmentCollection) As List(Of SegmentBase)
            Dim list As New List(Of SegmentBase)
            If sc Is Nothing Then Return list
            Dim n = sc.SegmentCount
            For i = 0 To n - 1
                list.Add(CopySegment(sc.Segment(i)))
            Next
            Return list
        End Function

        Public Sub SetConstantZ(zLevel As Double) Implements IZ.SetConstantZ
            SetAllZ(zLevel)
        End Sub

        ''' <summary>The signed area enclosed by the segments, closed by a chord; counter-clockwise positive.</summary>
        Friend Shared Function SignedArea(segs As List(Of SegmentBase)) As Double
            If segs.Count = 0 Then Return 0
            Dim ox = segs(0).m_from.m_x, oy = segs(0).m_from.m_y
            Dim s = 0.0
            For Each seg In segs
                Dim x0 = seg.m_from.m_x - ox, y0 = seg.m_from.m_y - oy
                Dim x1 = seg.m_to.m_x - ox, y1 = seg.m_to.m_y - oy
                s += (x0 * y1 - x1 * y0) / 2 + seg.BulgeArea()
            Next
            ' The closing chord from the last to point back to the origin adds nothing relative to it.
            Return s
        End Function
    End Class

    Public Class PathClass
        Inherits Path
    End Class

    ''' <summary>A closed path, the part of a polygon. Its area is positive when it runs clockwise.</summary>
    Public Class Ring
        Inherits Path
        Implements IRing, IArea

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryRing
            End Get
        End Property

        ''' <summary>Adds a straight closing segment when the last point is not the first.</summary>
        Public Sub Close() Implements IRing.Close
            If m_segs.Count = 0 Then Return
            Dim first = m_segs(0).m_from, last = m_segs(m_segs.Count - 1).m_to
            If SameXY(first, last) Then Return
            Dim ln As New Line()
            ln.m_from = CopyPoint(last) : ln.m_to = CopyPoint(first)
            m_segs.Add(ln)
        End Sub

        ''' <summary>A clockwise ring, the orientation of an outer ring.</summary>
        Public ReadOnly Property IsExterior As Boolean Implements IRing.IsExterior
            Get
                Return Area > 0
            End Get
        End Property

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return -SignedArea(m_segs)
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Dim c = NtsConvert.RingToNtsPolygon(Me).Centroid
                Dim p = OwnedCopy(New Pt(), Me)
                If Not c.IsEmpty Then p.m_x = c.X : p.m_y = c.Y
                Return p
            End Get
        End Property
    End Class

    Public Class RingClass
        Inherits Ring
    End Class

End Namespace
