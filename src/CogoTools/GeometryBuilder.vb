Imports System.Math
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    ''' <summary>
    ''' Builds geometry from geometry: shapes around points (circles, donuts, hulls, bounding
    ''' circles and rectangles), measures along lines, parts split out of multipart shapes, and the
    ''' noded line work that polygons are built from.
    ''' </summary>
    Module GeometryBuilder

        ''' <summary>
        ''' The distance along the curve of the place nearest to pPoint, as a ratio of the curve's
        ''' length (0 at its start, 1 at its end) when bAsRatio, otherwise in map units.
        ''' eExtension lets the curve run on past its ends along their tangents (then a ratio may lie
        ''' outside 0 to 1). sOperation names the caller in the message shown on an error, after
        ''' which 0 is returned. Example: on (0,0)-(10,0) the point (2.5, 3) gives 0.25, or 2.5.
        ''' </summary>
        Public Function ET_GetFraction(ByVal pCurve As ICurve, ByVal pPoint As IPoint, ByVal eExtension As esriSegmentExtension, _
                                       ByVal bAsRatio As Boolean, Optional ByVal sOperation As String = "") As Double

            Try
                Dim pOutPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                Dim dAlong As Double
                Dim dFrom As Double
                Dim bRight As Boolean
                pCurve.QueryPointAndDistance(eExtension, pPoint, bAsRatio, pOutPoint, dAlong, dFrom, bRight)
                Return dAlong
            Catch ex As Exception
                MsgBox(Err.Description & sOperation, MsgBoxStyle.OkOnly)
                Return 0
            End Try

        End Function

        ''' <summary>The straight-line distance between the two points.</summary>
        Public Function ET_GetLengthSimple(ByVal pPoint1 As IPoint, ByVal pPoint2 As IPoint) As Double

            Return Sqrt((pPoint2.X - pPoint1.X) ^ 2 + (pPoint2.Y - pPoint1.Y) ^ 2)

        End Function

        ''' <summary>
        ''' A circle of radius dRadius around pCenter: one ring holding a single true circular arc,
        ''' clockwise, in the centre's spatial reference. Example: radius 10 gives an area of
        ''' 314.16 and a length of 62.83. Nothing for a radius not above 0 or an empty centre.
        ''' </summary>
        Public Function CreateCircle(ByVal pCenter As IPoint, ByVal dRadius As Double) As IPolygon

            Try
                If pCenter Is Nothing Then Return Nothing
                If pCenter.IsEmpty Or dRadius <= 0 Then Return Nothing

                Dim pGC As IGeometryCollection = New Polygon
                pGC.AddGeometry(CircleRing(pCenter, dRadius, False))
                Dim pPolygon As IPolygon = pGC
                pPolygon.SpatialReference = pCenter.SpatialReference
                Return pPolygon
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' A donut around pCenter: the circle of radius dRadius with a hole of radius dRadius -
        ''' dWidth, as ETDrawCircleDonut stores it. With a width of 0, or one not below the radius,
        ''' there is no hole and the plain circle comes back. Example: radius 10, width 3 gives an
        ''' area of pi (100 - 49) = 160.22. Nothing for a radius not above 0 or an empty centre.
        ''' </summary>
        Public Function drawCircle(ByVal pCenter As IPoint, ByVal dRadius As Double, ByVal dWidth As Double) As IPolygon

            Try
                If pCenter Is Nothing Then Return Nothing
                If pCenter.IsEmpty Or dRadius <= 0 Then Return Nothing

                Dim pGC As IGeometryCollection = New Polygon
                pGC.AddGeometry(CircleRing(pCenter, dRadius, False))
                If dWidth > 0 And dWidth < dRadius Then
                    ' The hole runs counter-clockwise, as an inner ring does.
                    pGC.AddGeometry(CircleRing(pCenter, dRadius - dWidth, True))
                End If
                Dim pPolygon As IPolygon = pGC
                pPolygon.SpatialReference = pCenter.SpatialReference
                Return pPolygon
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The convex hull of the points: the smallest convex polygon that holds them all, one
        ''' clockwise ring through the outer points (points on its edges are left out). Nothing when
        ''' fewer than three points do not lie on one line.
        ''' </summary>
        Public Function ET_CalcConvexHull(ByVal pPoints As IPointCollection) As IPolygon

            Try
                Dim pts As List(Of Double()) = DistinctXY(pPoints)
                Dim hull As List(Of Double()) = HullOf(pts)
                If hull.Count < 3 Then Return Nothing
                Return PolygonFromXY(hull, SpatialReferenceOf(pPoints))
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>The envelope as a polygon: one clockwise ring through its four corners.</summary>
        Public Function ET_Envelop2Polygon(ByVal pEnvelope As IEnvelope) As IPolygon

            Try
                If pEnvelope Is Nothing Then Return Nothing
                If pEnvelope.IsEmpty Then Return Nothing

                Dim corners As New List(Of Double()) From {
                    New Double() {pEnvelope.XMin, pEnvelope.YMin}, New Double() {pEnvelope.XMin, pEnvelope.YMax},
                    New Double() {pEnvelope.XMax, pEnvelope.YMax}, New Double() {pEnvelope.XMax, pEnvelope.YMin}}
                Return PolygonFromXY(corners, pEnvelope.SpatialReference)
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The smallest circle that holds all the points (a true circle), with its radius in
        ''' dRadius. Example: (0,0), (10,0), (5,1) give the circle of radius 5 around (5,0).
        ''' Nothing, with dRadius 0, when there are fewer than two distinct points.
        ''' </summary>
        Public Function ET_GetBoundingCircle(ByVal pPoints As IPointCollection, ByRef dRadius As Double) As IPolygon

            dRadius = 0
            Try
                Dim pts As List(Of Double()) = DistinctXY(pPoints)
                If pts.Count < 2 Then Return Nothing

                ' The incremental method: whenever a point falls outside the circle so far, the
                ' circle is rebuilt with that point on its edge.
                Dim cx As Double = pts(0)(0), cy As Double = pts(0)(1), r As Double = 0
                For i As Integer = 1 To pts.Count - 1
                    If Not InCircle(pts(i), cx, cy, r) Then
                        cx = pts(i)(0) : cy = pts(i)(1) : r = 0
                        For j As Integer = 0 To i - 1
                            If Not InCircle(pts(j), cx, cy, r) Then
                                cx = (pts(i)(0) + pts(j)(0)) / 2 : cy = (pts(i)(1) + pts(j)(1)) / 2
                                r = Dist(pts(i), cx, cy)
                                For k As Integer = 0 To j - 1
                                    If Not InCircle(pts(k), cx, cy, r) Then
                                        CircleThrough(pts(i), pts(j), pts(k), cx, cy, r)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

                Dim pCenter As IPoint = New ESRI.ArcGIS.Geometry.Point
                pCenter.PutCoords(cx, cy)
                pCenter.SpatialReference = SpatialReferenceOf(pPoints)
                dRadius = r
                Return CreateCircle(pCenter, r)
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The rectangle of least area that holds the curve (arcs included), with its longer side in
        ''' dLength and its shorter side in dWidth. One side of that rectangle lies along an edge of
        ''' the convex hull, so every hull edge direction is tried. sMethod names the measure to
        ''' minimise; the one the callers name (18173) is the area. Example: the square (0,0)-(10,10)
        ''' turned by 30 degrees gives itself, 10 by 10. Nothing for a curve without an area-like
        ''' extent (all points on one line).
        ''' </summary>
        Public Function ET_GetBoundingRectangle(ByVal pCurve As IPolycurve, ByVal sMethod As String, _
                                                ByRef dLength As Double, ByRef dWidth As Double) As IPolygon

            dLength = 0
            dWidth = 0
            Try
                Dim pCopy As IPolycurve = CType(CType(pCurve, IClone).Clone, IPolycurve)
                ' Curves are replaced by short chords so that an arc's bulge counts.
                pCopy.Densify(0, 0)
                Dim hull As List(Of Double()) = HullOf(DistinctXY(CType(pCopy, IPointCollection)))
                If hull.Count < 3 Then Return Nothing

                Dim dBestArea As Double = Double.MaxValue
                Dim best() As Double = Nothing
                For i As Integer = 0 To hull.Count - 1
                    Dim p0() As Double = hull(i)
                    Dim p1() As Double = hull((i + 1) Mod hull.Count)
                    Dim dLen As Double = Sqrt((p1(0) - p0(0)) ^ 2 + (p1(1) - p0(1)) ^ 2)
                    If dLen = 0 Then Continue For
                    ' The unit vectors along and across the edge.
                    Dim ux As Double = (p1(0) - p0(0)) / dLen, uy As Double = (p1(1) - p0(1)) / dLen
                    Dim vx As Double = -uy, vy As Double = ux
                    Dim a0 As Double = Double.MaxValue, a1 As Double = Double.MinValue
                    Dim b0 As Double = Double.MaxValue, b1 As Double = Double.MinValue
                    For Each q() As Double In hull
                        Dim a As Double = q(0) * ux + q(1) * uy
                        Dim b As Double = q(0) * vx + q(1) * vy
                        a0 = Min(a0, a) : a1 = Max(a1, a)
                        b0 = Min(b0, b) : b1 = Max(b1, b)
                    Next
                    Dim dArea As Double = (a1 - a0) * (b1 - b0)
                    If dArea < dBestArea Then
                        dBestArea = dArea
                        best = New Double() {ux, uy, vx, vy, a0, a1, b0, b1}
                    End If
                Next
                If best Is Nothing Then Return Nothing

                Dim corners As New List(Of Double())
                For Each ab() As Double In New Double()() {New Double() {best(4), best(6)}, New Double() {best(4), best(7)}, _
                                                          New Double() {best(5), best(7)}, New Double() {best(5), best(6)}}
                    corners.Add(New Double() {ab(0) * best(0) + ab(1) * best(2), ab(0) * best(1) + ab(1) * best(3)})
                Next
                Dim dSideA As Double = best(5) - best(4)
                Dim dSideB As Double = best(7) - best(6)
                dLength = Max(dSideA, dSideB)
                dWidth = Min(dSideA, dSideB)

                Dim pPolygon As IPolygon = PolygonFromXY(corners, pCurve.SpatialReference)
                ' The corners may run either way round; Simplify turns the ring clockwise.
                CType(pPolygon, ITopologicalOperator).Simplify()
                Return pPolygon
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The circle with the same area as the geometry, around its centroid: radius
        ''' sqrt(area / pi). Example: a 10 by 10 square gives radius 5.64 around its middle. Nothing
        ''' for a geometry without an area.
        ''' </summary>
        Public Function ET_GetEACircle(ByVal pGeometry As IGeometry) As IPolygon

            Try
                Dim pArea As IArea = TryCast(pGeometry, IArea)
                If pArea Is Nothing Then Return Nothing
                Dim dArea As Double = Abs(pArea.Area)
                If dArea <= 0 Then Return Nothing
                Dim pCenter As IPoint = pArea.Centroid
                pCenter.SpatialReference = pGeometry.SpatialReference
                Return CreateCircle(pCenter, Sqrt(dArea / PI))
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The polygon through the points in their order, with repeated points and points that lie
        ''' on the line between their neighbours (redundant vertices) dropped, closed and simplified.
        ''' Nothing when fewer than three vertices are left or the result has no area (all points on
        ''' one line).
        ''' </summary>
        Public Function ET_GetRedundantPointFromShape2(ByVal pPoints As IPointCollection) As IPolygon

            Try
                Dim pts As List(Of Double()) = DistinctXY(pPoints)
                ' Drop each vertex whose neighbours make a straight line through it, until none is
                ' left; the ring wraps round, so the first and last points are neighbours.
                Dim bDropped As Boolean = True
                Do While bDropped And pts.Count >= 3
                    bDropped = False
                    For i As Integer = 0 To pts.Count - 1
                        Dim pPrev() As Double = pts((i + pts.Count - 1) Mod pts.Count)
                        Dim pNext() As Double = pts((i + 1) Mod pts.Count)
                        Dim dCross As Double = (pts(i)(0) - pPrev(0)) * (pNext(1) - pts(i)(1)) - (pts(i)(1) - pPrev(1)) * (pNext(0) - pts(i)(0))
                        If dCross = 0 Then
                            pts.RemoveAt(i)
                            bDropped = True
                            Exit For
                        End If
                    Next
                Loop
                If pts.Count < 3 Then Return Nothing

                Dim pPolygon As IPolygon = PolygonFromXY(pts, SpatialReferenceOf(pPoints))
                Dim pTopo As ITopologicalOperator = pPolygon
                pTopo.IsKnownSimple = False
                pTopo.Simplify()
                If pPolygon.IsEmpty Then Return Nothing
                If CType(pPolygon, IArea).Area <= 0 Then Return Nothing
                Return pPolygon
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' One single-part polygon around all the points: the convex hull of the points each widened
        ''' to a disc of radius dTolerance. It has an area even for points on one line, and its
        ''' centroid lies among the points. Nothing for no points or a tolerance not above 0.
        ''' </summary>
        Public Function ET_SinglePatchShape3(ByVal pPoints As IPointCollection, ByVal dTolerance As Double) As IPolygon

            Try
                If dTolerance <= 0 Then Return Nothing
                Dim pMP As IPointCollection = New Multipoint
                pMP.AddPointCollection(pPoints)
                If pMP.PointCount = 0 Then Return Nothing
                CType(pMP, IGeometry).SpatialReference = SpatialReferenceOf(pPoints)
                Dim pBuffer As IGeometry = CType(pMP, ITopologicalOperator).Buffer(dTolerance)
                Return ET_CalcConvexHull(CType(pBuffer, IPointCollection))
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The parts of a multipart shape as single-part shapes of the same kind, in a bag: each path
        ''' of a polyline as a polyline, and each outer ring of a polygon, with the holes inside it,
        ''' as a polygon. Spatial reference and Z and M awareness are kept. Nothing on error.
        ''' </summary>
        Public Function ET_GetSinglePL_MS_2(ByVal pGeometry As IGeometry) As IGeometryCollection

            Try
                Dim pBag As IGeometryCollection = New GeometryBag
                Dim bZ As Boolean = CType(pGeometry, IZAware).ZAware
                Dim bM As Boolean = CType(pGeometry, IMAware).MAware

                If pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    Dim pCopy As IPolygon = CType(CType(pGeometry, IClone).Clone, IPolygon)
                    ' Simplify puts each outer (clockwise) ring before its holes.
                    CType(pCopy, ITopologicalOperator).Simplify()
                    Dim pParts As IGeometryCollection = pCopy
                    Dim pCurrent As IGeometryCollection = Nothing
                    For i As Integer = 0 To pParts.GeometryCount - 1
                        Dim pRing As IGeometry = pParts.Geometry(i)
                        If CType(pRing, IArea).Area > 0 Or pCurrent Is Nothing Then
                            pCurrent = New Polygon
                            CType(pCurrent, IZAware).ZAware = bZ
                            CType(pCurrent, IMAware).MAware = bM
                            CType(pCurrent, IGeometry).SpatialReference = pGeometry.SpatialReference
                            pBag.AddGeometry(CType(pCurrent, IGeometry))
                        End If
                        pCurrent.AddGeometry(pRing)
                    Next
                Else
                    Dim pParts As IGeometryCollection = pGeometry
                    For i As Integer = 0 To pParts.GeometryCount - 1
                        Dim pPart As IGeometryCollection = New Polyline
                        CType(pPart, IZAware).ZAware = bZ
                        CType(pPart, IMAware).MAware = bM
                        pPart.AddGeometry(pParts.Geometry(i))
                        CType(pPart, IGeometry).SpatialReference = pGeometry.SpatialReference
                        pBag.AddGeometry(CType(pPart, IGeometry))
                    Next
                End If

                Return pBag
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The parts of a polyline (paths) or polygon (rings) as copies in a bag, in their own order
        ''' and direction.
        ''' </summary>
        Public Function ET_ReorderSegFalse(ByVal pCurve As IPolycurve) As IGeometryCollection

            Try
                Dim pBag As IGeometryCollection = New GeometryBag
                Dim pParts As IGeometryCollection = pCurve
                For i As Integer = 0 To pParts.GeometryCount - 1
                    pBag.AddGeometry(CType(CType(pParts.Geometry(i), IClone).Clone, IGeometry))
                Next
                Return pBag
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' A ring through the points in their order (a point equal to the one before it is left
        ''' out), closed back to the first one. The order, and so the segment numbering, is kept.
        ''' </summary>
        Public Function ET_SimplifyPgFromPgPts(ByVal pPoints As IPointCollection) As IRing

            Try
                Dim pRingPC As IPointCollection = New Ring
                Dim pLast As IPoint = Nothing
                For i As Integer = 0 To pPoints.PointCount - 1
                    Dim pPt As IPoint = pPoints.Point(i)
                    If pLast Is Nothing OrElse pLast.X <> pPt.X OrElse pLast.Y <> pPt.Y Then
                        pRingPC.AddPoint(pPt)
                        pLast = pPt
                    End If
                Next
                Dim pRing As IRing = pRingPC
                pRing.Close()
                Return pRing
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' An area converted from the unit named sUnitIn to the one named sUnitOut. Units are named
        ''' in words, in any case, as area units (square metres, hectares, acres, square feet ...) or
        ''' as the length units of a map (metres, feet ...), which mean their squares. A name that is
        ''' not known, or empty, counts as the other unit, so nothing is converted. Example: 2
        ''' hectares in square meters gives 20000.
        ''' </summary>
        Public Function ETConvertArea(ByVal dValue As Double, ByVal sUnitIn As String, ByVal sUnitOut As String) As Double

            Dim dIn As Double = SquareMetresPer(sUnitIn)
            Dim dOut As Double = SquareMetresPer(sUnitOut)
            If dIn = 0 Or dOut = 0 Then Return dValue
            Return dValue * dIn / dOut

        End Function

        ''' <summary>
        ''' A point inside the polygon, as far from its boundary (holes included) as the search finds:
        ''' the middle of the widest inside stretch of each of 31 horizontal lines across the
        ''' polygon, the one farthest from the boundary. Unlike the centroid it always lies inside,
        ''' so a search with it finds this polygon and not a neighbour. With bCentroid the centroid
        ''' itself is returned. Nothing for an empty polygon.
        ''' </summary>
        Public Function ETGetMostDistantPointGeometryFromPoint_ALT1(ByVal pPolygon As IPolygon, ByVal bCentroid As Boolean) As IPoint

            Try
                If pPolygon Is Nothing Then Return Nothing
                If pPolygon.IsEmpty Then Return Nothing
                If bCentroid Then Return CType(pPolygon, IArea).Centroid

                Dim pEnv As IEnvelope = pPolygon.Envelope
                Dim pBoundary As IProximityOperator = CType(CType(pPolygon, ITopologicalOperator).Boundary, IProximityOperator)
                Dim pTopo As ITopologicalOperator = pPolygon
                Dim pBest As IPoint = Nothing
                Dim dBest As Double = -1
                Const iLines As Integer = 31

                For k As Integer = 1 To iLines
                    Dim dY As Double = pEnv.YMin + pEnv.Height * k / (iLines + 1)
                    Dim pLine As IPointCollection = New Polyline
                    Dim p0 As IPoint = New ESRI.ArcGIS.Geometry.Point
                    Dim p1 As IPoint = New ESRI.ArcGIS.Geometry.Point
                    p0.PutCoords(pEnv.XMin - 1, dY)
                    p1.PutCoords(pEnv.XMax + 1, dY)
                    pLine.AddPoint(p0)
                    pLine.AddPoint(p1)
                    CType(pLine, IGeometry).SpatialReference = pPolygon.SpatialReference

                    Dim pInside As IGeometryCollection = TryCast(pTopo.Intersect(CType(pLine, IGeometry), esriGeometryDimension.esriGeometry1Dimension), IGeometryCollection)
                    If pInside Is Nothing Then Continue For
                    For i As Integer = 0 To pInside.GeometryCount - 1
                        Dim pPiece As ICurve = pInside.Geometry(i)
                        Dim pMid As IPoint = New ESRI.ArcGIS.Geometry.Point
                        pPiece.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pMid)
                        Dim dDist As Double = pBoundary.ReturnDistance(pMid)
                        If dDist > dBest Then
                            dBest = dDist
                            pBest = pMid
                        End If
                    Next
                Next

                If pBest Is Nothing Then Return CType(pPolygon, IArea).Centroid
                pBest.SpatialReference = pPolygon.SpatialReference
                Return pBest
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The lines of the cursor's features (the selected lines of pLayer) noded: all of them are
        ''' unioned, which splits them wherever they cross or touch, and each resulting line between
        ''' two nodes comes back as its own single-part polyline in a bag, in the layer's spatial
        ''' reference. These are the edges that ArcGeometryConverter.ET_ConvertGeometries builds
        ''' polygons from. Nothing on error.
        ''' </summary>
        Public Function BuildPolygonsFromSelectLines2(ByVal pLayer As IFeatureLayer, ByVal pCursor As IFeatureCursor) As IGeometryCollection

            Try
                Dim pGeoDataset As IGeoDataset = pLayer.FeatureClass
                Dim pSRef As ISpatialReference = pGeoDataset.SpatialReference

                Dim pUnion As IGeometry = New Polyline
                pUnion.SpatialReference = pSRef
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        Dim pShape As IGeometry = pFeature.ShapeCopy
                        If Not pShape.IsEmpty And pShape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                            pUnion = CType(pUnion, ITopologicalOperator).Union(pShape)
                        End If
                    End If
                    pFeature = pCursor.NextFeature
                Loop

                Dim pBag As IGeometryCollection = New GeometryBag
                Dim pParts As IGeometryCollection = pUnion
                For i As Integer = 0 To pParts.GeometryCount - 1
                    Dim pEdge As IGeometryCollection = New Polyline
                    pEdge.AddGeometry(pParts.Geometry(i))
                    CType(pEdge, IGeometry).SpatialReference = pSRef
                    pBag.AddGeometry(CType(pEdge, IGeometry))
                Next
                Return pBag
            Catch
                Return Nothing
            End Try

        End Function

        ' ---- helpers ----------------------------------------------------------------------------

        ''' <summary>A ring of one full circular arc around pCenter, clockwise unless bCCW.</summary>
        Private Function CircleRing(ByVal pCenter As IPoint, ByVal dRadius As Double, ByVal bCCW As Boolean) As IRing
            Dim pArc As IConstructCircularArc = New CircularArc
            pArc.ConstructCircle(pCenter, dRadius, bCCW)
            Dim pRing As ISegmentCollection = New Ring
            pRing.AddSegment(CType(pArc, ISegment))
            Return CType(pRing, IRing)
        End Function

        ''' <summary>The X/Y pairs of the non-empty points, each distinct pair once, in order.</summary>
        Private Function DistinctXY(ByVal pPoints As IPointCollection) As List(Of Double())
            Dim pts As New List(Of Double())
            Dim seen As New HashSet(Of String)
            For i As Integer = 0 To pPoints.PointCount - 1
                Dim p As IPoint = pPoints.Point(i)
                If p.IsEmpty Then Continue For
                If seen.Add(p.X.ToString("R") & " " & p.Y.ToString("R")) Then pts.Add(New Double() {p.X, p.Y})
            Next
            Return pts
        End Function

        ''' <summary>The convex hull (monotone chain), clockwise, without points on its edges.</summary>
        Private Function HullOf(ByVal pts As List(Of Double())) As List(Of Double())
            Dim sorted As List(Of Double()) = pts.OrderBy(Function(p) p(0)).ThenBy(Function(p) p(1)).ToList()
            If sorted.Count < 3 Then Return sorted
            Dim lower As New List(Of Double())
            For Each p() As Double In sorted
                Do While lower.Count >= 2 AndAlso Cross(lower(lower.Count - 2), lower(lower.Count - 1), p) <= 0
                    lower.RemoveAt(lower.Count - 1)
                Loop
                lower.Add(p)
            Next
            Dim upper As New List(Of Double())
            For i As Integer = sorted.Count - 1 To 0 Step -1
                Dim p() As Double = sorted(i)
                Do While upper.Count >= 2 AndAlso Cross(upper(upper.Count - 2), upper(upper.Count - 1), p) <= 0
                    upper.RemoveAt(upper.Count - 1)
                Loop
                upper.Add(p)
            Next
            lower.RemoveAt(lower.Count - 1)
            upper.RemoveAt(upper.Count - 1)
            lower.AddRange(upper)
            ' The chain runs counter-clockwise; an outer ring runs clockwise.
            lower.Reverse()
            Return lower
        End Function

        ''' <summary>The cross product of (b - a) and (c - b): positive for a left turn.</summary>
        Private Function Cross(ByVal a() As Double, ByVal b() As Double, ByVal c() As Double) As Double
            Return (b(0) - a(0)) * (c(1) - b(1)) - (b(1) - a(1)) * (c(0) - b(0))
        End Function

        ''' <summary>A polygon of one ring through the X/Y pairs, closed, in the spatial reference.</summary>
        Private Function PolygonFromXY(ByVal pts As List(Of Double()), ByVal pSRef As ISpatialReference) As IPolygon
            Dim pRingPC As IPointCollection = New Ring
            For Each xy() As Double In pts
                Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
                p.PutCoords(xy(0), xy(1))
                pRingPC.AddPoint(p)
            Next
            CType(pRingPC, IRing).Close()
            Dim pGC As IGeometryCollection = New Polygon
            pGC.AddGeometry(CType(pRingPC, IGeometry))
            Dim pPolygon As IPolygon = pGC
            pPolygon.SpatialReference = pSRef
            Return pPolygon
        End Function

        ''' <summary>The spatial reference of a point collection that is a geometry; Nothing otherwise.</summary>
        Private Function SpatialReferenceOf(ByVal pPoints As IPointCollection) As ISpatialReference
            Dim pGeometry As IGeometry = TryCast(pPoints, IGeometry)
            If pGeometry Is Nothing Then Return Nothing
            Return pGeometry.SpatialReference
        End Function

        Private Function Dist(ByVal p() As Double, ByVal cx As Double, ByVal cy As Double) As Double
            Return Sqrt((p(0) - cx) ^ 2 + (p(1) - cy) ^ 2)
        End Function

        ''' <summary>True when p lies in the circle, allowing for rounding.</summary>
        Private Function InCircle(ByVal p() As Double, ByVal cx As Double, ByVal cy As Double, ByVal r As Double) As Boolean
            Return Dist(p, cx, cy) <= r * (1 + 0.0000000001) + 0.0000000001
        End Function

        ''' <summary>
        ''' The circle through three points; for three points on one line, the circle on the two
        ''' farthest apart.
        ''' </summary>
        Private Sub CircleThrough(ByVal a() As Double, ByVal b() As Double, ByVal c() As Double, ByRef cx As Double, ByRef cy As Double, ByRef r As Double)
            Dim d As Double = 2 * (a(0) * (b(1) - c(1)) + b(0) * (c(1) - a(1)) + c(0) * (a(1) - b(1)))
            If d = 0 Then
                Dim pairs()() As Double = {a, b, b, c, a, c}
                Dim dMax As Double = -1
                For i As Integer = 0 To 4 Step 2
                    Dim dd As Double = Sqrt((pairs(i)(0) - pairs(i + 1)(0)) ^ 2 + (pairs(i)(1) - pairs(i + 1)(1)) ^ 2)
                    If dd > dMax Then
                        dMax = dd
                        cx = (pairs(i)(0) + pairs(i + 1)(0)) / 2
                        cy = (pairs(i)(1) + pairs(i + 1)(1)) / 2
                        r = dd / 2
                    End If
                Next
                Exit Sub
            End If
            Dim a2 As Double = a(0) ^ 2 + a(1) ^ 2, b2 As Double = b(0) ^ 2 + b(1) ^ 2, c2 As Double = c(0) ^ 2 + c(1) ^ 2
            cx = (a2 * (b(1) - c(1)) + b2 * (c(1) - a(1)) + c2 * (a(1) - b(1))) / d
            cy = (a2 * (c(0) - b(0)) + b2 * (a(0) - c(0)) + c2 * (b(0) - a(0))) / d
            r = Dist(a, cx, cy)
        End Sub

        ''' <summary>
        ''' Square metres in one unit of the named area unit, or in the square of the named length
        ''' unit; 0 for a name that is not known.
        ''' </summary>
        Private Function SquareMetresPer(ByVal sUnit As String) As Double
            If sUnit Is Nothing Then Return 0
            Dim sKey As String = ""
            For Each ch As Char In sUnit.ToLowerInvariant()
                If Char.IsLetter(ch) Then sKey &= ch
            Next
            sKey = sKey.Replace("metre", "meter").Replace("feet", "foot").Replace("inches", "inch")
            If sKey.EndsWith("s") Then sKey = sKey.Substring(0, sKey.Length - 1)
            Dim bSquare As Boolean = sKey.StartsWith("square")
            If bSquare Then sKey = sKey.Substring(6)
            Select Case sKey
                Case "hectare" : Return 10000
                Case "are" : Return 100
                Case "acre" : Return 4046.8564224
                Case "meter" : Return 1
                Case "kilometer" : Return 1000000
                Case "centimeter" : Return 0.0001
                Case "millimeter" : Return 0.000001
                Case "foot" : Return 0.09290304
                Case "yard" : Return 0.83612736
                Case "mile" : Return 2589988.110336
                Case "inch" : Return 0.00064516
                Case Else : Return 0
            End Select
        End Function

    End Module
End Namespace
