' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' Conversion between the stand-in's geometries and NetTopologySuite geometries, which do the computing.
' ToNts densifies arcs (one-degree steps) and Bezier curves; Z goes into the coordinates' Z.
' FromNts builds points, multipoints, polylines, polygons (exterior rings clockwise) or bags.

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point
Imports NG = NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Friend Module NtsConvert

        ''' <summary>The factory for every NTS geometry made here (floating precision, no SRID).</summary>
        Public ReadOnly NtsFactory As New NG.GeometryFactory()

        ''' <summary>
        ''' The NTS form of a geometry: Point, MultiPoint, LineString/MultiLineString (polylines, paths,
        ''' rings, segments), Polygon/MultiPolygon (polygons, envelopes), GeometryCollection (bags).
        ''' Nothing gives Nothing.
        ''' </summary>
        Public Function ToNts(g As IGeometry) As NG.Geometry
            If g Is Nothing Then Return Nothing
            If TypeOf g Is Pt Then
                Dim p = CType(g, Pt)
                If p.IsEmpty Then Return NtsFactory.CreatePoint()
                Return NtsFactory.CreatePoint(MakeCoordinate(p, False))
            End If
            If TypeOf g Is Multipoint Then
                Dim pts = CType(g, Multipoint).m_points.Where(Function(p) Not p.IsEmpty).
                          Select(Function(p) NtsFactory.CreatePoint(MakeCoordinate(p, False))).ToArray()
                Return NtsFactory.CreateMultiPoint(pts)
            End If
            If TypeOf g Is Envelope Then
                Dim e = CType(g, Envelope)
                If e.IsEmpty Then Return NtsFactory.CreatePolygon()
                Return NtsFactory.CreatePolygon(New NG.Coordinate() {
                    New NG.CoordinateZ(e.m_xmin, e.m_ymin, Double.NaN), New NG.CoordinateZ(e.m_xmin, e.m_ymax, Double.NaN),
                    New NG.CoordinateZ(e.m_xmax, e.m_ymax, Double.NaN), New NG.CoordinateZ(e.m_xmax, e.m_ymin, Double.NaN),
                    New NG.CoordinateZ(e.m_xmin, e.m_ymin, Double.NaN)})
            End If
            If TypeOf g Is Polygon Then Return PolygonToNts(CType(g, Polygon))
            If TypeOf g Is PolycurveBase Then
                Dim lines = CType(g, PolycurveBase).m_parts.Where(Function(p) p.m_segs.Count > 0).
                            Select(Function(p) NtsFactory.CreateLineString(PartCoordinates(p, False))).ToArray()
                If lines.Length = 1 Then Return lines(0)
                Return NtsFactory.CreateMultiLineString(lines)
            End If
            If TypeOf g Is Path Then
                Dim p = CType(g, Path)
                If p.m_segs.Count = 0 Then Return NtsFactory.CreateLineString()
                Return NtsFactory.CreateLineString(PartCoordinates(p, False))
            End If
            If TypeOf g Is SegmentBase Then
                Dim s = CType(g, SegmentBase)
                If s.IsEmpty Then Return NtsFactory.CreateLineString()
                Return NtsFactory.CreateLineString(s.ApproxPoints().Select(Function(p) MakeCoordinate(p, False)).ToArray())
            End If
            If TypeOf g Is GeometryBag Then
                Return NtsFactory.CreateGeometryCollection(CType(g, GeometryBag).m_items.Select(Function(x) ToNts(x)).Where(Function(x) x IsNot Nothing).ToArray())
            End If
            Throw New ArgumentException("ToNts cannot convert a " & g.GeometryType.ToString() & ".")
        End Function

        Private Function MakeCoordinate(p As Pt, withM As Boolean) As NG.Coordinate
            If withM Then Return New NG.CoordinateZM(p.m_x, p.m_y, p.m_z, p.m_m)
            Return New NG.CoordinateZ(p.m_x, p.m_y, p.m_z)
        End Function

        ''' <summary>The coordinates along a part, curves densified (withM keeps M values too).</summary>
        Public Function PartCoordinates(part As Path, withM As Boolean) As NG.Coordinate()
            Dim list As New List(Of NG.Coordinate)
            For Each s In part.m_segs
                Dim pts = s.ApproxPoints()
                For i = If(list.Count = 0, 0, 1) To pts.Count - 1
                    list.Add(MakeCoordinate(pts(i), withM))
                Next
            Next
            If list.Count = 0 AndAlso part.m_lone IsNot Nothing Then list.Add(MakeCoordinate(part.m_lone, withM))
            Return list.ToArray()
        End Function

        ''' <summary>The closed coordinate ring of a part, or Nothing when it has too few points.</summary>
        Private Function RingCoordinates(part As Path) As NG.Coordinate()
            Dim c = PartCoordinates(part, False).ToList()
            If c.Count = 0 Then Return Nothing
            If Not c(0).Equals2D(c(c.Count - 1)) Then c.Add(c(0).Copy())
            If c.Count < 4 Then Return Nothing
            Return c.ToArray()
        End Function

        ''' <summary>The area a single ring encloses, as an NTS polygon (empty when degenerate).</summary>
        Public Function RingToNtsPolygon(part As Path) As NG.Polygon
            Dim c = RingCoordinates(part)
            If c Is Nothing Then Return NtsFactory.CreatePolygon()
            Return NtsFactory.CreatePolygon(c)
        End Function

        ''' <summary>
        ''' A polygon's rings as NTS polygons: a ring inside an even number of others is an exterior ring,
        ''' one inside an odd number is a hole of the smallest ring around it.
        ''' </summary>
        Private Function PolygonToNts(pg As Polygon) As NG.Geometry
            Dim rings As New List(Of NG.Coordinate())
            For Each part In pg.m_parts
                Dim c = RingCoordinates(part)
                If c IsNot Nothing Then rings.Add(c)
            Next
            If rings.Count = 0 Then Return NtsFactory.CreatePolygon()
            If rings.Count = 1 Then Return NtsFactory.CreatePolygon(rings(0))
            Dim simple = rings.Select(Function(c) NtsFactory.CreatePolygon(c)).ToList()
            Dim n = rings.Count
            Dim depth(n - 1) As Integer, parent(n - 1) As Integer
            For i = 0 To n - 1
                parent(i) = -1
                Dim inside = simple(i).InteriorPoint
                Dim best = Double.MaxValue
                For j = 0 To n - 1
                    If i = j OrElse Not (simple(j).Area > simple(i).Area) Then Continue For
                    If simple(j).Contains(inside) Then
                        depth(i) += 1
                        If simple(j).Area < best Then best = simple(j).Area : parent(i) = j
                    End If
                Next
            Next
            Dim polys As New List(Of NG.Polygon)
            For i = 0 To n - 1
                If depth(i) Mod 2 <> 0 Then Continue For
                Dim holes As New List(Of NG.LinearRing)
                For j = 0 To n - 1
                    If depth(j) Mod 2 <> 0 AndAlso parent(j) = i Then holes.Add(NtsFactory.CreateLinearRing(rings(j)))
                Next
                polys.Add(NtsFactory.CreatePolygon(NtsFactory.CreateLinearRing(rings(i)), holes.ToArray()))
            Next
            If polys.Count = 1 Then Return polys(0)
            Return NtsFactory.CreateMultiPolygon(polys.ToArray())
        End Function

        ''' <summary>Points for NTS coordinates, with Z and M where the coordinates have them.</summary>
        Public Function PointsFromCoordinates(coords As IEnumerable(Of NG.Coordinate)) As List(Of Pt)
            Dim list As New List(Of Pt)
            For Each c In coords
                Dim p = NewXY(c.X, c.Y)
                p.m_z = c.Z
                p.m_m = c.M
                list.Add(p)
            Next
            Return list
        End Function

        Private Sub Collect(g As NG.Geometry, pts As List(Of NG.Point), lines As List(Of NG.LineString), polys As List(Of NG.Polygon))
            If g Is Nothing OrElse g.IsEmpty Then Return
            If TypeOf g Is NG.Point Then
                pts.Add(CType(g, NG.Point))
            ElseIf TypeOf g Is NG.LineString Then
                lines.Add(CType(g, NG.LineString))
            ElseIf TypeOf g Is NG.Polygon Then
                polys.Add(CType(g, NG.Polygon))
            ElseIf TypeOf g Is NG.GeometryCollection Then
                For i = 0 To g.NumGeometries - 1
                    Collect(g.GetGeometryN(i), pts, lines, polys)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The stand-in geometry for an NTS geometry. dimensionWanted 0, 1 or 2 keeps only the parts of
        ''' that dimension and returns a Multipoint, Polyline or Polygon (possibly empty); -1 takes the
        ''' geometry as it comes (Point, Multipoint, Polyline, Polygon, or a GeometryBag for mixed ones).
        ''' </summary>
        Public Function FromNts(g As NG.Geometry, Optional dimensionWanted As Integer = -1) As IGeometry
            If g Is Nothing Then Return Nothing
            Dim pts As New List(Of NG.Point), lines As New List(Of NG.LineString), polys As New List(Of NG.Polygon)
            Collect(g, pts, lines, polys)
            Select Case dimensionWanted
                Case 0 : Return MakeMultipoint(pts)
                Case 1 : Return MakePolyline(lines)
                Case 2 : Return MakePolygon(polys)
            End Select
            Dim kinds = If(pts.Count > 0, 1, 0) + If(lines.Count > 0, 1, 0) + If(polys.Count > 0, 1, 0)
            If kinds = 0 Then
                If TypeOf g Is NG.Point Then Return New Pt()
                If TypeOf g Is NG.MultiPoint Then Return New Multipoint()
                If TypeOf g Is NG.LineString OrElse TypeOf g Is NG.MultiLineString Then Return New Polyline()
                If TypeOf g Is NG.Polygon OrElse TypeOf g Is NG.MultiPolygon Then Return New Polygon()
                Return New GeometryBag()
            End If
            If kinds > 1 Then
                Dim bag As New GeometryBag()
                If pts.Count > 0 Then bag.m_items.Add(MakeMultipoint(pts))
                If lines.Count > 0 Then bag.m_items.Add(MakePolyline(lines))
                If polys.Count > 0 Then bag.m_items.Add(MakePolygon(polys))
                Return bag
            End If
            If pts.Count > 0 Then
                If TypeOf g Is NG.Point Then Return PointsFromCoordinates(New NG.Coordinate() {g.Coordinate})(0)
                Return MakeMultipoint(pts)
            End If
            If lines.Count > 0 Then Return MakePolyline(lines)
            Return MakePolygon(polys)
        End Function

        ''' <summary>As FromNts(g, dimensionWanted), with sr stamped on the result (and on a bag's members).</summary>
        Public Function FromNts(g As NG.Geometry, sr As ISpatialReference, Optional dimensionWanted As Integer = -1) As IGeometry
            Dim r = FromNts(g, dimensionWanted)
            Dim gb = TryCast(r, GeometryBase)
            If gb IsNot Nothing Then gb.SpatialReference = sr
            Dim bag = TryCast(r, GeometryBag)
            If bag IsNot Nothing Then
                For Each item In bag.m_items
                    CType(item, GeometryBase).SpatialReference = sr
                Next
            End If
            Return r
        End Function

        Private Function MakeMultipoint(pts As List(Of NG.Point)) As Multipoint
            Dim mp As New Multipoint()
            mp.m_points.AddRange(PointsFromCoordinates(pts.Select(Function(p) p.Coordinate)))
            Return mp
        End Function

        Private Function MakePolyline(lines As List(Of NG.LineString)) As Polyline
            Dim pl As New Polyline()
            For Each ls In lines
                Dim part As New Path()
                part.ReplacePoints(PointsFromCoordinates(ls.Coordinates))
                pl.m_parts.Add(part)
            Next
            Return pl
        End Function

        Private Function MakePolygon(polys As List(Of NG.Polygon)) As Polygon
            Dim pg As New Polygon()
            For Each p In polys
                pg.m_parts.Add(MakeRing(p.ExteriorRing.Coordinates, False))
                For Each hole In p.InteriorRings
                    pg.m_parts.Add(MakeRing(hole.Coordinates, True))
                Next
            Next
            pg.m_knownSimple = True
            Return pg
        End Function

        ''' <summary>A ring from closed coordinates: clockwise for an exterior ring, counter-clockwise for a hole.</summary>
        Private Function MakeRing(coords As NG.Coordinate(), hole As Boolean) As Ring
            Dim c = CType(coords.Clone(), NG.Coordinate())
            Dim ccw = NetTopologySuite.Algorithm.Orientation.IsCCW(c)
            If ccw <> hole Then Array.Reverse(c)
            Dim r As New Ring()
            r.ReplacePoints(PointsFromCoordinates(c))
            Return r
        End Function

    End Module

End Namespace
