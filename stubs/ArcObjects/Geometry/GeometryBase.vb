' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The base classes shared by every geometry class: spatial reference, Z/M awareness, envelope, cloning and
' moving (GeometryBase), and the topological, relational and proximity operators (OperableGeometryBase).

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point
Imports Env = ESRI.ArcGIS.Geometry.Envelope

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>Collects an XY extent.</summary>
    Friend Class Bounds
        Public XMin As Double = Double.PositiveInfinity
        Public YMin As Double = Double.PositiveInfinity
        Public XMax As Double = Double.NegativeInfinity
        Public YMax As Double = Double.NegativeInfinity

        Public Sub Add(x As Double, y As Double)
            If Double.IsNaN(x) OrElse Double.IsNaN(y) Then Return
            If x < XMin Then XMin = x
            If x > XMax Then XMax = x
            If y < YMin Then YMin = y
            If y > YMax Then YMax = y
        End Sub

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return XMin > XMax
            End Get
        End Property
    End Class

    ''' <summary>Small helpers used across the geometry classes.</summary>
    Friend Module GeoUtil

        ''' <summary>A new point with the coordinates, Z, M and ID of p (an empty point for Nothing).</summary>
        Public Function CopyPoint(p As IPoint) As Pt
            Dim c As New Pt()
            If p Is Nothing Then Return c
            Dim src = TryCast(p, Pt)
            If src IsNot Nothing Then
                c.m_x = src.m_x : c.m_y = src.m_y : c.m_z = src.m_z : c.m_m = src.m_m : c.m_id = src.m_id
                c.m_zAware = src.m_zAware : c.m_mAware = src.m_mAware
                c.m_spatialReference = src.m_spatialReference
            Else
                c.m_x = p.X : c.m_y = p.Y : c.m_z = p.Z : c.m_m = p.M : c.m_id = p.ID
            End If
            Return c
        End Function

        ''' <summary>Writes the coordinates, Z, M and ID of src into target, which keeps its identity.</summary>
        Public Sub WritePoint(src As Pt, target As IPoint, owner As GeometryBase)
            If target Is Nothing Then Return
            Dim t = TryCast(target, Pt)
            If t IsNot Nothing Then
                If src Is Nothing Then
                    t.m_x = Double.NaN : t.m_y = Double.NaN : t.m_z = Double.NaN : t.m_m = Double.NaN : t.m_id = 0
                Else
                    t.m_x = src.m_x : t.m_y = src.m_y : t.m_z = src.m_z : t.m_m = src.m_m : t.m_id = src.m_id
                End If
                If owner IsNot Nothing Then
                    t.m_zAware = owner.m_zAware : t.m_mAware = owner.m_mAware
                    t.m_spatialReference = owner.m_spatialReference
                End If
            ElseIf src IsNot Nothing Then
                target.X = src.m_x : target.Y = src.m_y : target.Z = src.m_z : target.M = src.m_m
            End If
        End Sub

        ''' <summary>A copy of p carrying the awareness and spatial reference of its owner.</summary>
        Public Function OwnedCopy(p As Pt, owner As GeometryBase) As Pt
            Dim c = CopyPoint(p)
            c.m_zAware = owner.m_zAware : c.m_mAware = owner.m_mAware
            c.m_spatialReference = owner.m_spatialReference
            Return c
        End Function

        Public Function NewXY(x As Double, y As Double) As Pt
            Dim p As New Pt()
            p.m_x = x : p.m_y = y
            Return p
        End Function

        Public Function Dist(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
            Dim dx = x2 - x1, dy = y2 - y1
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        Public Function Dist(a As Pt, b As Pt) As Double
            Return Dist(a.m_x, a.m_y, b.m_x, b.m_y)
        End Function

        ''' <summary>True when two points coincide up to rounding noise.</summary>
        Public Function SameXY(a As Pt, b As Pt) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return False
            Dim scale = 1.0 + Math.Max(Math.Max(Math.Abs(a.m_x), Math.Abs(a.m_y)), Math.Max(Math.Abs(b.m_x), Math.Abs(b.m_y)))
            Return Dist(a, b) <= 0.000000001 * scale
        End Function

        ''' <summary>The XY tolerance of the geometry's spatial reference, or a tiny value without one.</summary>
        Public Function Tolerance(g As GeometryBase) As Double
            Dim t = TryCast(g.m_spatialReference, ISpatialReferenceTolerance)
            If t IsNot Nothing AndAlso t.XYTolerance > 0 Then Return t.XYTolerance
            Return 0.000000001
        End Function

        ''' <summary>An index passed as an Optional Object (Before/After), or -1 when none was given.</summary>
        Public Function OptionalIndex(v As Object) As Integer
            If v Is Nothing OrElse TypeOf v Is System.Reflection.Missing OrElse IsDBNull(v) Then Return -1
            Return CInt(v)
        End Function

        ''' <summary>Interpolates between a and b, keeping NaN when either side is NaN.</summary>
        Public Function Lerp(a As Double, b As Double, f As Double) As Double
            If Double.IsNaN(a) OrElse Double.IsNaN(b) Then
                If f <= 0 Then Return a
                If f >= 1 Then Return b
                Return If(Double.IsNaN(a), b, a)
            End If
            Return a + (b - a) * f
        End Function

        ''' <summary>The angle reduced to [0, 2π).</summary>
        Public Function Norm2Pi(a As Double) As Double
            Dim twoPi = 2 * Math.PI
            a = a Mod twoPi
            If a < 0 Then a += twoPi
            If a >= twoPi Then a -= twoPi
            Return a
        End Function

        ''' <summary>A deep copy of a segment given through its interface.</summary>
        Public Function CopySegment(s As ISegment) As SegmentBase
            Dim sb = TryCast(s, SegmentBase)
            If sb Is Nothing Then Throw New ArgumentException("The segment is not a geometry of this library.")
            Return CType(sb.Clone(), SegmentBase)
        End Function

        ''' <summary>The topological dimension that an esriGeometryDimension stands for (-1 for none).</summary>
        Public Function DimensionOf(d As esriGeometryDimension) As Integer
            Select Case d
                Case esriGeometryDimension.esriGeometry0Dimension : Return 0
                Case esriGeometryDimension.esriGeometry1Dimension : Return 1
                Case esriGeometryDimension.esriGeometry2Dimension : Return 2
                Case Else : Return -1
            End Select
        End Function

        ''' <summary>The topological dimension of a geometry: 0 points, 1 curves, 2 areas.</summary>
        Public Function DimensionOf(g As IGeometry) As Integer
            If g Is Nothing Then Return -1
            Select Case g.GeometryType
                Case esriGeometryType.esriGeometryPoint, esriGeometryType.esriGeometryMultipoint : Return 0
                Case esriGeometryType.esriGeometryPolygon, esriGeometryType.esriGeometryEnvelope : Return 2
                Case esriGeometryType.esriGeometryBag
                    Dim bag = CType(g, IGeometryCollection)
                    Dim d = -1
                    For i = 0 To bag.GeometryCount - 1
                        d = Math.Max(d, DimensionOf(bag.Geometry(i)))
                    Next
                    Return d
                Case Else : Return 1
            End Select
        End Function
    End Module

    ''' <summary>What every geometry has: spatial reference, awareness, envelope, copying and moving.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry, IClone, IZAware, IMAware, ITransform2D

        Friend m_spatialReference As ISpatialReference
        Friend m_zAware As Boolean
        Friend m_mAware As Boolean

        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty

        ''' <summary>Adds the XY extent of the geometry to b.</summary>
        Friend MustOverride Sub ExtendBounds(b As Bounds)

        ''' <summary>Calls action on every point that holds coordinates (vertices, arc centres, control points).</summary>
        Friend MustOverride Sub VisitPoints(action As Action(Of Pt))

        ''' <summary>Copies the shape of other (same class) into this geometry, deeply.</summary>
        Friend MustOverride Sub CopyDataFrom(other As GeometryBase)

        Public Overridable Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_spatialReference
            End Get
            Set(value As ISpatialReference)
                m_spatialReference = value
            End Set
        End Property

        Public Overridable ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim e As New Env()
                e.m_spatialReference = m_spatialReference
                e.m_zAware = m_zAware : e.m_mAware = m_mAware
                If Not IsEmpty Then
                    Dim b As New Bounds()
                    ExtendBounds(b)
                    If Not b.IsEmpty Then e.PutCoords(b.XMin, b.YMin, b.XMax, b.YMax)
                End If
                Return e
            End Get
        End Property

        ''' <summary>There is one coordinate space: projecting stamps the new spatial reference.</summary>
        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            SpatialReference = newReferenceSystem
        End Sub

        ''' <summary>Rounds every coordinate to the XY resolution of the spatial reference.</summary>
        Public Sub SnapToSpatialReference() Implements IGeometry.SnapToSpatialReference
            Dim r = TryCast(m_spatialReference, ISpatialReferenceResolution)
            If r Is Nothing Then Return
            Dim res = r.XYResolution(True)
            If Not (res > 0) Then Return
            VisitPoints(Sub(p)
                            If Not Double.IsNaN(p.m_x) Then p.m_x = Math.Round(p.m_x / res) * res
                            If Not Double.IsNaN(p.m_y) Then p.m_y = Math.Round(p.m_y / res) * res
                        End Sub)
        End Sub

        Public Overridable Property ZAware As Boolean Implements IZAware.ZAware
            Get
                Return m_zAware
            End Get
            Set(value As Boolean)
                m_zAware = value
            End Set
        End Property

        Public Overridable Property MAware As Boolean Implements IMAware.MAware
            Get
                Return m_mAware
            End Get
            Set(value As Boolean)
                m_mAware = value
            End Set
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(Activator.CreateInstance(Me.GetType()), GeometryBase)
            c.Assign(Me)
            Return c
        End Function

        Public Sub Assign(src As IClone) Implements IClone.Assign
            Dim g = TryCast(src, GeometryBase)
            If g Is Nothing Then Throw New ArgumentException("Assign needs a geometry.")
            If g Is Me Then Return
            m_spatialReference = g.m_spatialReference
            m_zAware = g.m_zAware
            m_mAware = g.m_mAware
            CopyDataFrom(g)
        End Sub

        ''' <summary>Same kind of geometry, same structure and the same coordinates, Z and M throughout.</summary>
        Public Function IsEqual(other As IClone) As Boolean Implements IClone.IsEqual
            Dim o = TryCast(other, GeometryBase)
            If o Is Nothing Then Return False
            If o Is Me Then Return True
            If o.GeometryType <> GeometryType OrElse o.StructureKey() <> StructureKey() Then Return False
            Dim a = CoordinateList(), b = o.CoordinateList()
            If a.Count <> b.Count Then Return False
            For i = 0 To a.Count - 1
                If Not (a(i) = b(i) OrElse (Double.IsNaN(a(i)) AndAlso Double.IsNaN(b(i)))) Then Return False
            Next
            Return True
        End Function

        ''' <summary>The kinds of the parts and segments, for IsEqual.</summary>
        Friend Overridable Function StructureKey() As String
            Return Me.GetType().Name
        End Function

        Private Function CoordinateList() As List(Of Double)
            Dim list As New List(Of Double)
            VisitPoints(Sub(p)
                            list.Add(p.m_x) : list.Add(p.m_y) : list.Add(p.m_z) : list.Add(p.m_m)
                        End Sub)
            Return list
        End Function

        Public Overridable Sub Move(dx As Double, dy As Double) Implements ITransform2D.Move
            VisitPoints(Sub(p)
                            p.m_x += dx
                            p.m_y += dy
                        End Sub)
        End Sub

        ''' <summary>Sets every Z to zLevel (used by the IZ implementations).</summary>
        Friend Sub SetAllZ(zLevel As Double)
            VisitPoints(Sub(p) p.m_z = zLevel)
        End Sub
    End Class

    ''' <summary>Geometries that take part in overlay, relation and proximity operations.</summary>
    Public MustInherit Class OperableGeometryBase
        Inherits GeometryBase
        Implements ITopologicalOperator2, IRelationalOperator, IProximityOperator

        Friend m_knownSimple As Boolean

        Public Property IsKnownSimple As Boolean Implements ITopologicalOperator.IsKnownSimple
            Get
                Return m_knownSimple
            End Get
            Set(value As Boolean)
                m_knownSimple = value
            End Set
        End Property

        ''' <summary>Makes the geometry topologically correct; each class does its own part.</summary>
        Public Sub Simplify() Implements ITopologicalOperator.Simplify
            SimplifyCore()
            m_knownSimple = True
        End Sub

        Friend Overridable Sub SimplifyCore()
        End Sub

        Public Overridable ReadOnly Property Boundary As IGeometry Implements ITopologicalOperator.Boundary
            Get
                Return TopoOps.Boundary(Me)
            End Get
        End Property

        Public Function Buffer(distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return TopoOps.Buffer(Me, distance)
        End Function

        Public Function Difference(other As IGeometry) As IGeometry Implements ITopologicalOperator.Difference
            Return TopoOps.Overlay(Me, other, TopoOps.OverlayKind.Difference, DimensionOf(Me))
        End Function

        Public Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Return TopoOps.Intersect(Me, other, DimensionOf(resultDimension))
        End Function

        Public Function Union(other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Return TopoOps.Overlay(Me, other, TopoOps.OverlayKind.Union, Math.Max(DimensionOf(Me), DimensionOf(other)))
        End Function

        Public Function Contains(other As IGeometry) As Boolean Implements IRelationalOperator.Contains
            Return TopoOps.Contains(Me, other)
        End Function

        Public Function Disjoint(other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return TopoOps.Disjoint(Me, other)
        End Function

        Public Overridable Function ReturnDistance(other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return TopoOps.Distance(Me, other)
        End Function

        Public Overridable Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint Implements IProximityOperator.ReturnNearestPoint
            Return TopoOps.NearestPoint(Me, p)
        End Function
    End Class

End Namespace
