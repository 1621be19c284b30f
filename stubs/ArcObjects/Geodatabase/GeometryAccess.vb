' Part of the stand-in for ArcObjects: the one place where the host-side parts (geodatabase, map,
' display, editor) build and read geometries of ESRI.ArcGIS.Geometry. Written for this project; not
' ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geodatabase

    Friend Module GeometryAccess

        ''' <summary>The NetTopologySuite geometry of g (arcs densified), or Nothing.</summary>
        Public Function ToNts(g As IGeometry) As NetTopologySuite.Geometries.Geometry
            If g Is Nothing Then Return Nothing
            Return NtsConvert.ToNts(g)
        End Function

        ''' <summary>A deep copy (IClone), or the geometry itself when it cannot be cloned.</summary>
        Public Function CloneGeometry(g As IGeometry) As IGeometry
            Dim c = TryCast(g, ESRI.ArcGIS.esriSystem.IClone)
            If c Is Nothing Then Return g
            Return DirectCast(c.Clone(), IGeometry)
        End Function

        Public Function MakePoint(x As Double, y As Double, sr As ISpatialReference) As IPoint
            Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point()
            p.PutCoords(x, y)
            If sr IsNot Nothing Then p.SpatialReference = sr
            Return p
        End Function

        Public Function CopyPoint(p As IPoint) As IPoint
            Return DirectCast(CloneGeometry(p), IPoint)
        End Function

        Public Sub PointXY(p As IPoint, ByRef x As Double, ByRef y As Double)
            x = p.X
            y = p.Y
        End Sub

        Public Function MakeEnvelope(xmin As Double, ymin As Double, xmax As Double, ymax As Double, sr As ISpatialReference) As IEnvelope
            Dim e As IEnvelope = New ESRI.ArcGIS.Geometry.Envelope()
            e.PutCoords(xmin, ymin, xmax, ymax)
            If sr IsNot Nothing Then e.SpatialReference = sr
            Return e
        End Function

        ''' <summary>An envelope of the NTS envelope (an empty envelope for a null one).</summary>
        Public Function MakeEnvelope(env As NetTopologySuite.Geometries.Envelope, sr As ISpatialReference) As IEnvelope
            If env Is Nothing OrElse env.IsNull Then
                Dim e As IEnvelope = New ESRI.ArcGIS.Geometry.Envelope()
                If sr IsNot Nothing Then e.SpatialReference = sr
                Return e
            End If
            Return MakeEnvelope(env.MinX, env.MinY, env.MaxX, env.MaxY, sr)
        End Function

        ''' <summary>The bounds of an envelope (a null NTS envelope for an empty one).</summary>
        Public Function EnvelopeBounds(e As IEnvelope) As NetTopologySuite.Geometries.Envelope
            If e Is Nothing OrElse e.IsEmpty Then Return New NetTopologySuite.Geometries.Envelope()
            Return New NetTopologySuite.Geometries.Envelope(e.XMin, e.XMax, e.YMin, e.YMax)
        End Function

        Public Function MakePolyline(points As IList(Of IPoint), sr As ISpatialReference) As IPolyline
            Dim pl As IPolyline = New ESRI.ArcGIS.Geometry.Polyline()
            Dim pc = DirectCast(pl, IPointCollection)
            For Each p In points
                pc.AddPoint(CopyPoint(p))
            Next
            If sr IsNot Nothing Then pl.SpatialReference = sr
            Return pl
        End Function

        ''' <summary>A polygon with one ring through the points (closed; ArcObjects orientation after Simplify).</summary>
        Public Function MakePolygon(points As IList(Of IPoint), sr As ISpatialReference) As IPolygon
            Dim pg As IPolygon = New ESRI.ArcGIS.Geometry.Polygon()
            Dim pc = DirectCast(pg, IPointCollection)
            For Each p In points
                pc.AddPoint(CopyPoint(p))
            Next
            Dim f = points(0)
            Dim l = points(points.Count - 1)
            If f.X <> l.X OrElse f.Y <> l.Y Then pc.AddPoint(CopyPoint(f))
            If sr IsNot Nothing Then pg.SpatialReference = sr
            Dim topo = TryCast(pg, ITopologicalOperator)
            If topo IsNot Nothing Then
                topo.IsKnownSimple = False
                topo.Simplify()
            End If
            Return pg
        End Function

        ''' <summary>A full circle (a closed circular arc) around center.</summary>
        Public Function MakeCircle(center As IPoint, radius As Double, sr As ISpatialReference) As ICircularArc
            Dim arc As ICircularArc = New ESRI.ArcGIS.Geometry.CircularArc()
            DirectCast(arc, IConstructCircularArc).ConstructCircle(CopyPoint(center), radius, False)
            If sr IsNot Nothing Then arc.SpatialReference = sr
            Return arc
        End Function

        ''' <summary>
        ''' A smooth curve through the points: one cubic Bezier span between each pair of neighbours,
        ''' tangents from the neighbours (Catmull-Rom), kept as Bezier segments of a polyline.
        ''' </summary>
        Public Function MakeBezierPolyline(points As IList(Of IPoint), sr As ISpatialReference) As IPolyline
            Dim pl As IPolyline = New ESRI.ArcGIS.Geometry.Polyline()
            Dim sc = DirectCast(pl, ISegmentCollection)
            Dim n As Integer = points.Count
            For i As Integer = 0 To n - 2
                Dim p0 = points(Math.Max(i - 1, 0)), p1 = points(i), p2 = points(i + 1), p3 = points(Math.Min(i + 2, n - 1))
                Dim c1 = MakePoint(p1.X + (p2.X - p0.X) / 6, p1.Y + (p2.Y - p0.Y) / 6, Nothing)
                Dim c2 = MakePoint(p2.X - (p3.X - p1.X) / 6, p2.Y - (p3.Y - p1.Y) / 6, Nothing)
                Dim bz As IBezierCurve = New ESRI.ArcGIS.Geometry.BezierCurve()
                bz.PutCoord(0, CopyPoint(p1))
                bz.PutCoord(1, c1)
                bz.PutCoord(2, c2)
                bz.PutCoord(3, CopyPoint(p2))
                sc.AddSegment(DirectCast(bz, ISegment))
            Next
            If sr IsNot Nothing Then pl.SpatialReference = sr
            Return pl
        End Function

        ''' <summary>A copy of g moved by (dx, dy).</summary>
        Public Function Translate(g As IGeometry, dx As Double, dy As Double) As IGeometry
            Dim c = CloneGeometry(g)
            Dim t = TryCast(c, ITransform2D)
            If t IsNot Nothing Then t.Move(dx, dy)
            Return c
        End Function

        ''' <summary>The geometry of an NTS geometry (a LineString becomes a Polyline).</summary>
        Public Function FromNts(n As NetTopologySuite.Geometries.Geometry, sr As ISpatialReference) As IGeometry
            Return NtsConvert.FromNts(n, sr)
        End Function

    End Module

End Namespace
