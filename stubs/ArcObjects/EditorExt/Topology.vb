' Part of the stand-in for ArcObjects (ESRI.ArcGIS.EditorExt): the topology extension, its map topology
' and the topology graph (a small working replacement: the linework of the features is noded with
' NetTopologySuite, each edge knows the features it lies on and the polygons on each side of it).
' Written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.LinearReferencing

Namespace ESRI.ArcGIS.EditorExt

    Public Interface IMapTopology
        Sub AddClass(cls As IFeatureClass)
        Sub RemoveClass(cls As IFeatureClass)
        Sub ClearClasses()
        Property ClusterTolerance As Double
        ReadOnly Property Cache As ITopologyGraph
        ReadOnly Property ClassCount As Integer
        ReadOnly Property [Class](index As Integer) As IFeatureClass
    End Interface

    Public Interface ITopologyExtension
        ReadOnly Property MapTopology As IMapTopology
    End Interface

    Public Class TopologyExtension
        Implements ITopologyExtension

        Private ReadOnly m_mapTopology As MapTopology

        Public Sub New(Optional editor As ESRI.ArcGIS.Editor.Editor = Nothing)
            m_mapTopology = New MapTopology(editor)
        End Sub

        Public ReadOnly Property MapTopology As IMapTopology Implements ITopologyExtension.MapTopology
            Get
                Return m_mapTopology
            End Get
        End Property
    End Class

    Public Class TopologyExtensionClass
        Inherits TopologyExtension
    End Class

    ''' <summary>The feature classes taking part in the map topology, and the graph built from them.</summary>
    Public Class MapTopology
        Implements IMapTopology

        Private ReadOnly m_classes As New List(Of IFeatureClass)
        Private ReadOnly m_graph As TopologyGraph
        Private ReadOnly m_editor As ESRI.ArcGIS.Editor.Editor

        Public Sub New(Optional editor As ESRI.ArcGIS.Editor.Editor = Nothing)
            m_editor = editor
            m_graph = New TopologyGraph(Me)
        End Sub

        Public Sub AddClass(cls As IFeatureClass) Implements IMapTopology.AddClass
            If cls IsNot Nothing AndAlso Not m_classes.Contains(cls) Then m_classes.Add(cls)
        End Sub

        Public Sub RemoveClass(cls As IFeatureClass) Implements IMapTopology.RemoveClass
            m_classes.Remove(cls)
        End Sub

        Public Sub ClearClasses() Implements IMapTopology.ClearClasses
            m_classes.Clear()
        End Sub

        Public Property ClusterTolerance As Double Implements IMapTopology.ClusterTolerance

        Public ReadOnly Property Cache As ITopologyGraph Implements IMapTopology.Cache
            Get
                Return m_graph
            End Get
        End Property

        Public ReadOnly Property ClassCount As Integer Implements IMapTopology.ClassCount
            Get
                Return m_classes.Count
            End Get
        End Property

        Public ReadOnly Property [Class](index As Integer) As IFeatureClass Implements IMapTopology.Class
            Get
                Return m_classes(index)
            End Get
        End Property

        Friend ReadOnly Property Classes As List(Of IFeatureClass)
            Get
                Return m_classes
            End Get
        End Property

        Friend ReadOnly Property Editor As ESRI.ArcGIS.Editor.Editor
            Get
                Return m_editor
            End Get
        End Property
    End Class

    Public Class EnumTopologyParent
        Implements IEnumTopologyParent

        Private ReadOnly m_items As List(Of esriTopologyParent)
        Private m_pos As Integer

        Friend Sub New(items As IEnumerable(Of esriTopologyParent))
            m_items = New List(Of esriTopologyParent)(items)
        End Sub

        Public ReadOnly Property Count As Integer Implements IEnumTopologyParent.Count
            Get
                Return m_items.Count
            End Get
        End Property

        ''' <summary>The next parent; after the last, an empty one (m_pFC Nothing, m_FID -1).</summary>
        Public Function [Next]() As esriTopologyParent Implements IEnumTopologyParent.Next
            If m_pos >= m_items.Count Then Return New esriTopologyParent With {.m_FID = -1}
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumTopologyParent.Reset
            m_pos = 0
        End Sub
    End Class

    Public Class TopologyEdge
        Implements ITopologyEdge

        Private ReadOnly m_geometry As IPolyline
        Friend ReadOnly AllParents As New List(Of esriTopologyParent)
        Friend ReadOnly Lefts As New List(Of esriTopologyParent)
        Friend ReadOnly Rights As New List(Of esriTopologyParent)

        Friend Sub New(geometry As IPolyline)
            m_geometry = geometry
        End Sub

        ''' <summary>The edge as a polyline (a copy each time).</summary>
        Public ReadOnly Property Geometry As IGeometry Implements ITopologyEdge.Geometry
            Get
                Return GeometryAccess.CloneGeometry(m_geometry)
            End Get
        End Property

        Public ReadOnly Property Parents As IEnumTopologyParent Implements ITopologyEdge.Parents
            Get
                Return New EnumTopologyParent(AllParents)
            End Get
        End Property

        ''' <summary>The polygons on the left of the edge (on the right when bFollowEdgeDirection is False).</summary>
        Public ReadOnly Property LeftParents(bFollowEdgeDirection As Boolean) As IEnumTopologyParent Implements ITopologyEdge.LeftParents
            Get
                Return New EnumTopologyParent(If(bFollowEdgeDirection, Lefts, Rights))
            End Get
        End Property

        Public ReadOnly Property RightParents(bFollowEdgeDirection As Boolean) As IEnumTopologyParent Implements ITopologyEdge.RightParents
            Get
                Return New EnumTopologyParent(If(bFollowEdgeDirection, Rights, Lefts))
            End Get
        End Property
    End Class

    Public Class EnumTopologyEdge
        Implements IEnumTopologyEdge

        Private ReadOnly m_items As List(Of ITopologyEdge)
        Private m_pos As Integer

        Friend Sub New(items As IEnumerable(Of ITopologyEdge))
            m_items = New List(Of ITopologyEdge)(items)
        End Sub

        Public ReadOnly Property Count As Integer Implements IEnumTopologyEdge.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public Function [Next]() As ITopologyEdge Implements IEnumTopologyEdge.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumTopologyEdge.Reset
            m_pos = 0
        End Sub
    End Class

    ''' <summary>
    ''' The planar graph of the map topology's features in the build envelope: the lines and polygon
    ''' boundaries are noded (split where they cross, touch or end) and overlapping pieces merged; each
    ''' edge lists the features it lies on, and for polygons whether they are on its left or right.
    ''' </summary>
    Public Class TopologyGraph
        Implements ITopologyGraph

        Private ReadOnly m_owner As MapTopology
        Private ReadOnly m_edges As New List(Of ITopologyEdge)
        Private m_extent As IEnvelope

        Friend Sub New(owner As MapTopology)
            m_owner = owner
        End Sub

        Public ReadOnly Property Edges As IEnumTopologyEdge Implements ITopologyGraph.Edges
            Get
                Return New EnumTopologyEdge(m_edges)
            End Get
        End Property

        Public ReadOnly Property BuildExtent As IEnvelope Implements ITopologyGraph.BuildExtent
            Get
                Return m_extent
            End Get
        End Property

        Private Class Source
            Public FeatureClass As IFeatureClass
            Public OID As Integer
            Public Geometry As NetTopologySuite.Geometries.Geometry
            Public Linework As NetTopologySuite.Geometries.Geometry
            Public IsPolygon As Boolean
        End Class

        Public Sub Build(pEnvelope As IEnvelope, selectedOnly As Boolean) Implements ITopologyGraph.Build
            m_edges.Clear()
            m_extent = pEnvelope
            Dim factory As New GeometryFactory()
            Dim sources As New List(Of Source)
            Dim lines As New List(Of NetTopologySuite.Geometries.Geometry)
            Dim lineEnds As New HashSet(Of Coordinate)
            Dim sr As ISpatialReference = Nothing

            For Each cls In m_owner.Classes
                If sr Is Nothing AndAlso TypeOf cls Is IGeoDataset Then sr = DirectCast(cls, IGeoDataset).SpatialReference
                Dim filter As IQueryFilter = Nothing
                If pEnvelope IsNot Nothing AndAlso Not pEnvelope.IsEmpty Then
                    Dim sf As New SpatialFilter()
                    sf.Geometry = pEnvelope
                    sf.GeometryField = cls.ShapeFieldName
                    sf.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                    filter = sf
                End If
                Dim selected As HashSet(Of Integer) = Nothing
                If selectedOnly Then selected = SelectedIds(cls)
                Dim cur = cls.Search(filter, False)
                Dim f = cur.NextFeature()
                While f IsNot Nothing
                    If selected Is Nothing OrElse selected.Contains(f.OID) Then
                        Dim n = GeometryAccess.ToNts(f.Shape)
                        If n IsNot Nothing AndAlso Not n.IsEmpty AndAlso n.Dimension >= Dimension.Curve Then
                            Dim s As New Source With {.FeatureClass = cls, .OID = f.OID, .Geometry = n, .IsPolygon = (n.Dimension = Dimension.Surface)}
                            s.Linework = If(s.IsPolygon, n.Boundary, n)
                            sources.Add(s)
                            lines.Add(s.Linework)
                            If Not s.IsPolygon Then
                                For i As Integer = 0 To n.NumGeometries - 1
                                    Dim ls = TryCast(n.GetGeometryN(i), LineString)
                                    If ls IsNot Nothing AndAlso ls.NumPoints > 0 Then
                                        lineEnds.Add(ls.StartPoint.Coordinate)
                                        lineEnds.Add(ls.EndPoint.Coordinate)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    f = cur.NextFeature()
                End While
            Next
            If lines.Count = 0 Then Return

            ' Node all linework: the union splits lines where they cross and merges overlaps.
            Dim all = factory.BuildGeometry(lines)
            Dim noded As NetTopologySuite.Geometries.Geometry
            Try
                noded = NetTopologySuite.Operation.OverlayNG.OverlayNGRobust.Union(all)
            Catch ex As Exception
                noded = all.Union()
            End Try

            Dim split As New List(Of LineString)
            For i As Integer = 0 To noded.NumGeometries - 1
                Dim ls = TryCast(noded.GetGeometryN(i), LineString)
                If ls Is Nothing OrElse ls.NumPoints < 2 Then Continue For
                split.AddRange(SplitAtPoints(ls, lineEnds, factory))
            Next
            ' Edges run from node to node: pieces meeting at a point where only they meet (and no
            ' line ends) are one edge.
            Dim pieces = MergeAtPseudoNodes(split, lineEnds, factory)

            ' Parent lookup.
            Dim index As New NetTopologySuite.Index.Strtree.STRtree(Of Source)()
            For Each s In sources
                index.Insert(s.Geometry.EnvelopeInternal, s)
            Next
            Dim ext = all.EnvelopeInternal
            Dim eps As Double = Math.Max(m_owner.ClusterTolerance, 0.000000001 * Math.Max(1.0, Math.Max(ext.Width, ext.Height)))

            For Each piece In pieces
                If piece.Length <= 0 Then Continue For
                Dim pts As New List(Of IPoint)
                For Each c In piece.Coordinates
                    pts.Add(GeometryAccess.MakePoint(c.X, c.Y, Nothing))
                Next
                Dim edge As New TopologyEdge(GeometryAccess.MakePolyline(pts, sr))
                Dim lil As New LengthIndexedLine(piece)
                Dim len As Double = piece.Length
                Dim samples = New Coordinate() {lil.ExtractPoint(len * 0.25), lil.ExtractPoint(len * 0.5), lil.ExtractPoint(len * 0.75)}
                Dim mid = samples(1)
                ' Direction at the middle, and a side step to the left of it.
                Dim a = lil.ExtractPoint(Math.Max(0, len * 0.5 - len * 0.01))
                Dim b = lil.ExtractPoint(Math.Min(len, len * 0.5 + len * 0.01))
                Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
                Dim dl As Double = Math.Sqrt(dx * dx + dy * dy)
                If dl = 0 Then dl = 1
                Dim stepLen As Double = Math.Max(eps * 10, len * 0.001)
                Dim leftPt = factory.CreatePoint(New Coordinate(mid.X - dy / dl * stepLen, mid.Y + dx / dl * stepLen))
                Dim rightPt = factory.CreatePoint(New Coordinate(mid.X + dy / dl * stepLen, mid.Y - dx / dl * stepLen))

                Dim probe = piece.EnvelopeInternal.Copy()
                probe.ExpandBy(eps)
                Dim candidates As New List(Of Source)(index.Query(probe))
                candidates.Sort(Function(s1, s2)
                                    Dim c1 = m_owner.Classes.IndexOf(s1.FeatureClass).CompareTo(m_owner.Classes.IndexOf(s2.FeatureClass))
                                    If c1 <> 0 Then Return c1
                                    Return s1.OID.CompareTo(s2.OID)
                                End Function)
                For Each s In candidates
                    Dim onIt As Boolean = True
                    For Each c In samples
                        If s.Linework.Distance(factory.CreatePoint(c)) > eps Then
                            onIt = False
                            Exit For
                        End If
                    Next
                    Dim parent As New esriTopologyParent With {.m_pFC = s.FeatureClass, .m_FID = s.OID}
                    If Not onIt Then
                        ' An edge within a polygon (another polygon's boundary crossing it) parts two of
                        ' its faces: the polygon is on both sides.
                        If s.IsPolygon AndAlso s.Geometry.Contains(factory.CreatePoint(mid)) Then
                            edge.Lefts.Add(parent)
                            edge.Rights.Add(parent)
                        End If
                        Continue For
                    End If
                    edge.AllParents.Add(parent)
                    If s.IsPolygon Then
                        If s.Geometry.Covers(leftPt) Then edge.Lefts.Add(parent)
                        If s.Geometry.Covers(rightPt) Then edge.Rights.Add(parent)
                    End If
                Next
                m_edges.Add(edge)
            Next
        End Sub

        Private Function SelectedIds(cls As IFeatureClass) As HashSet(Of Integer)
            Dim ids As New HashSet(Of Integer)
            Dim ed = m_owner.Editor
            If ed Is Nothing OrElse ed.Map Is Nothing Then Return ids
            Dim map = TryCast(ed.Map, ESRI.ArcGIS.Carto.Map)
            If map Is Nothing Then Return ids
            For Each fl In map.FeatureLayers
                If fl.FeatureClass IsNot cls Then Continue For
                Dim ss = TryCast(fl.SelectionSet, SelectionSet)
                If ss IsNot Nothing Then
                    For Each id In ss.OIDs
                        ids.Add(id)
                    Next
                End If
            Next
            Return ids
        End Function

        ''' <summary>
        ''' Joins pieces through nodes of degree two that are not protected (line ends); a closed chain
        ''' of such pieces becomes one closed edge.
        ''' </summary>
        Private Shared Function MergeAtPseudoNodes(pieces As List(Of LineString), protectedPoints As HashSet(Of Coordinate), factory As GeometryFactory) As List(Of LineString)
            Dim ends As New Dictionary(Of Coordinate, List(Of Integer))
            For i As Integer = 0 To pieces.Count - 1
                For Each c In New Coordinate() {pieces(i).StartPoint.Coordinate, pieces(i).EndPoint.Coordinate}
                    Dim l As List(Of Integer) = Nothing
                    If Not ends.TryGetValue(c, l) Then
                        l = New List(Of Integer)
                        ends(c) = l
                    End If
                    l.Add(i)
                Next
            Next
            Dim isStop = Function(c As Coordinate) ends(c).Count <> 2 OrElse protectedPoints.Contains(c)
            Dim used(pieces.Count - 1) As Boolean
            Dim result As New List(Of LineString)

            Dim walk = Sub(first As Integer, reversed As Boolean)
                           Dim coords As New List(Of Coordinate)
                           Dim idx As Integer = first
                           Dim rev As Boolean = reversed
                           Dim startNode As Coordinate = If(rev, pieces(first).EndPoint.Coordinate, pieces(first).StartPoint.Coordinate)
                           Do
                               used(idx) = True
                               Dim cs = pieces(idx).Coordinates
                               If rev Then cs = CType(cs.Clone(), Coordinate())
                               If rev Then Array.Reverse(cs)
                               For k As Integer = If(coords.Count = 0, 0, 1) To cs.Length - 1
                                   coords.Add(cs(k))
                               Next
                               Dim endNode = cs(cs.Length - 1)
                               If isStop(endNode) OrElse endNode.Equals2D(startNode) Then Exit Do
                               Dim nextIdx As Integer = -1
                               For Each j In ends(endNode)
                                   If j <> idx AndAlso Not used(j) Then
                                       nextIdx = j
                                       Exit For
                                   End If
                               Next
                               If nextIdx < 0 Then Exit Do
                               rev = Not pieces(nextIdx).StartPoint.Coordinate.Equals2D(endNode)
                               idx = nextIdx
                           Loop
                           result.Add(factory.CreateLineString(coords.ToArray()))
                       End Sub

            ' Chains that start at a real node.
            For i As Integer = 0 To pieces.Count - 1
                If used(i) Then Continue For
                If isStop(pieces(i).StartPoint.Coordinate) Then
                    walk(i, False)
                ElseIf isStop(pieces(i).EndPoint.Coordinate) Then
                    walk(i, True)
                End If
            Next
            ' What is left are closed chains with no real node.
            For i As Integer = 0 To pieces.Count - 1
                If Not used(i) Then walk(i, False)
            Next
            Return result
        End Function

        ''' <summary>Splits a line at those of its inner vertices that are in the point set.</summary>
        Private Shared Function SplitAtPoints(ls As LineString, pointSet As HashSet(Of Coordinate), factory As GeometryFactory) As List(Of LineString)
            Dim result As New List(Of LineString)
            Dim coords = ls.Coordinates
            Dim current As New List(Of Coordinate) From {coords(0)}
            For i As Integer = 1 To coords.Length - 1
                current.Add(coords(i))
                If i < coords.Length - 1 AndAlso pointSet.Contains(coords(i)) AndAlso current.Count >= 2 Then
                    result.Add(factory.CreateLineString(current.ToArray()))
                    current = New List(Of Coordinate) From {coords(i)}
                End If
            Next
            If current.Count >= 2 Then result.Add(factory.CreateLineString(current.ToArray()))
            Return result
        End Function
    End Class

End Namespace
