' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The topological, relational and proximity operations, handed to NetTopologySuite: overlay
' (OverlayNGRobust), buffer, boundary, predicates and distances. Results carry the spatial reference and
' Z/M awareness of the geometry the operation was called on.

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point
Imports NG = NetTopologySuite.Geometries
Imports NetTopologySuite.Operation.OverlayNG
Imports SpatialFunction = NetTopologySuite.Operation.Overlay.SpatialFunction

Namespace ESRI.ArcGIS.Geometry

    Friend Module TopoOps

        Public Enum OverlayKind
            Union
            Difference
            Intersection
        End Enum

        ''' <summary>Buffers approximate each quarter circle with this many segments.</summary>
        Private Const BufferQuadrantSegments As Integer = 64

        Private Function Finish(result As IGeometry, src As GeometryBase) As IGeometry
            Dim g = TryCast(result, GeometryBase)
            If g Is Nothing Then Return result
            g.SpatialReference = src.m_spatialReference
            g.ZAware = src.m_zAware
            g.MAware = src.m_mAware
            Dim bag = TryCast(g, GeometryBag)
            If bag IsNot Nothing Then
                For Each item In bag.m_items
                    Finish(item, src)
                Next
            End If
            Return g
        End Function

        Private Function NtsOf(g As IGeometry) As NG.Geometry
            Dim n = NtsConvert.ToNts(g)
            If n Is Nothing Then Return NtsConvert.NtsFactory.CreateGeometryCollection()
            Return n
        End Function

        Private Function Run(a As NG.Geometry, b As NG.Geometry, kind As OverlayKind) As NG.Geometry
            Select Case kind
                Case OverlayKind.Union : Return OverlayNGRobust.Overlay(a, b, SpatialFunction.Union)
                Case OverlayKind.Difference : Return OverlayNGRobust.Overlay(a, b, SpatialFunction.Difference)
                Case Else : Return OverlayNGRobust.Overlay(a, b, SpatialFunction.Intersection)
            End Select
        End Function

        ''' <summary>Union or difference, keeping the parts of dimension dimWanted.</summary>
        Public Function Overlay(a As GeometryBase, b As IGeometry, kind As OverlayKind, dimWanted As Integer) As IGeometry
            Dim r = Run(NtsOf(a), NtsOf(b), kind)
            Return Finish(NtsConvert.FromNts(r, Math.Max(0, dimWanted)), a)
        End Function

        ''' <summary>
        ''' The intersection of the requested dimension: 0 gives a Multipoint of the points where the
        ''' linework of the two geometries (polygon boundaries, lines) crosses or touches; 1 a Polyline
        ''' (shared boundary stretches for two polygons); 2 a Polygon.
        ''' </summary>
        Public Function Intersect(a As GeometryBase, b As IGeometry, dimWanted As Integer) As IGeometry
            Dim da = DimensionOf(a), db = DimensionOf(b)
            If dimWanted < 0 Then dimWanted = Math.Max(0, Math.Min(da, db))
            Dim na = NtsOf(a), nb = NtsOf(b)
            Dim r As NG.Geometry
            If dimWanted = 0 AndAlso da >= 1 AndAlso db >= 1 Then
                r = Run(Linework(na, da), Linework(nb, db), OverlayKind.Intersection)
            ElseIf dimWanted = 1 AndAlso da = 2 AndAlso db = 2 Then
                r = Run(na.Boundary, nb.Boundary, OverlayKind.Intersection)
            Else
                r = Run(na, nb, OverlayKind.Intersection)
            End If
            Return Finish(NtsConvert.FromNts(r, dimWanted), a)
        End Function

        Private Function Linework(g As NG.Geometry, dimension As Integer) As NG.Geometry
            Return If(dimension = 2, g.Boundary, g)
        End Function

        Public Function Buffer(a As GeometryBase, distance As Double) As IGeometry
            Dim r = NtsOf(a).Buffer(distance, BufferQuadrantSegments)
            Return Finish(NtsConvert.FromNts(r, 2), a)
        End Function

        ''' <summary>The boundary one dimension down: a polyline's end points as a Multipoint, and so on.</summary>
        Public Function Boundary(a As GeometryBase) As IGeometry
            Dim r = NtsOf(a).Boundary
            Return Finish(NtsConvert.FromNts(r, Math.Max(0, DimensionOf(a) - 1)), a)
        End Function

        Public Function Contains(a As GeometryBase, b As IGeometry) As Boolean
            If b Is Nothing OrElse b.IsEmpty OrElse a.IsEmpty Then Return False
            Return NtsOf(a).Contains(NtsOf(b))
        End Function

        Public Function Disjoint(a As GeometryBase, b As IGeometry) As Boolean
            If b Is Nothing OrElse b.IsEmpty OrElse a.IsEmpty Then Return True
            Return NtsOf(a).Disjoint(NtsOf(b))
        End Function

        Public Function Distance(a As GeometryBase, b As IGeometry) As Double
            If b Is Nothing OrElse b.IsEmpty OrElse a.IsEmpty Then Return 0
            Return NetTopologySuite.Operation.Distance.DistanceOp.Distance(NtsOf(a), NtsOf(b))
        End Function

        Public Function NearestPoint(a As GeometryBase, p As IPoint) As IPoint
            Dim result = OwnedCopy(New Pt(), a)
            If p Is Nothing OrElse p.IsEmpty OrElse a.IsEmpty Then Return result
            Dim near = NetTopologySuite.Operation.Distance.DistanceOp.NearestPoints(NtsOf(a), NtsOf(p))
            result.m_x = near(0).X
            result.m_y = near(0).Y
            result.m_z = near(0).Z
            Return result
        End Function

    End Module

End Namespace
