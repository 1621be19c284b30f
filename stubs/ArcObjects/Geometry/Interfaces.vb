' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The interfaces of ESRI.ArcGIS.Geometry that the plug-in uses, with the inheritance it relies on.
' Members are declared once, on the interface that owns them; derived interfaces inherit them.

Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry

    ' ---- spatial references ------------------------------------------------------------------------

    Public Interface ISpatialReference
        ReadOnly Property Name As String
        Function HasZPrecision() As Boolean
        Function HasMPrecision() As Boolean
        Sub GetZDomain(ByRef outZMin As Double, ByRef outZMax As Double)
        Sub GetMDomain(ByRef outMMin As Double, ByRef outMMax As Double)
    End Interface

    Public Interface IUnknownCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
    End Interface

    ''' <summary>Declared by the plug-in; nothing is called on it.</summary>
    Public Interface ISpatialReferenceFactory
    End Interface

    ''' <summary>The XY tolerance of a spatial reference (map units).</summary>
    Public Interface ISpatialReferenceTolerance
        Property XYTolerance As Double
    End Interface

    ''' <summary>The XY resolution of a spatial reference (map units); SnapToSpatialReference rounds to it.</summary>
    Public Interface ISpatialReferenceResolution
        Property XYResolution(standardUnits As Boolean) As Double
    End Interface

    ' ---- geometry ------------------------------------------------------------------------------------

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property IsEmpty As Boolean
        Property SpatialReference As ISpatialReference
        ReadOnly Property Envelope As IEnvelope
        Sub Project(newReferenceSystem As ISpatialReference)
        Sub SnapToSpatialReference()
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Property Z As Double
        Property M As Double
        Property ID As Integer
        Sub PutCoords(X As Double, Y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        ReadOnly Property LowerLeft As IPoint
        ReadOnly Property LowerRight As IPoint
        ReadOnly Property UpperLeft As IPoint
        ReadOnly Property UpperRight As IPoint
        Sub PutCoords(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        Sub Expand(dx As Double, dy As Double, asRatio As Boolean)
        Sub Union(inEnvelope As IEnvelope)
    End Interface

    Public Interface IMultipoint
        Inherits IGeometry
    End Interface

    Public Interface IGeometryBag
        Inherits IGeometry
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        Property FromPoint As IPoint
        Property ToPoint As IPoint
        ReadOnly Property Length As Double
        ReadOnly Property IsClosed As Boolean
        Sub QueryFromPoint(from As IPoint)
        Sub QueryToPoint(toPoint As IPoint)
        Sub QueryPoint(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, outPoint As IPoint)
        Sub QueryPointAndDistance(extension As esriSegmentExtension, inPoint As IPoint, asRatio As Boolean, outPoint As IPoint,
                                  ByRef distanceAlongCurve As Double, ByRef distanceFromCurve As Double, ByRef bRightSide As Boolean)
        Sub GetSubcurve(fromDistance As Double, toDistance As Double, asRatio As Boolean, ByRef outSubcurve As ICurve)
        Sub QueryTangent(extension As esriSegmentExtension, distanceAlongCurve As Double, asRatio As Boolean, length As Double, tangent As ILine)
        Sub ReverseOrientation()
    End Interface

    Public Interface ISegment
        Inherits ICurve
    End Interface

    Public Interface ILine
        Inherits ISegment
        ReadOnly Property Angle As Double
        Sub PutCoords(from As IPoint, toPoint As IPoint)
    End Interface

    Public Interface ICircularArc
        Inherits ISegment
        ReadOnly Property CenterPoint As IPoint
        ReadOnly Property Radius As Double
        ''' <summary>Signed: positive for a counter-clockwise arc, negative for a clockwise one (radians).</summary>
        ReadOnly Property CentralAngle As Double
        ReadOnly Property IsCounterClockwise As Boolean
        Sub PutCoords(CenterPoint As IPoint, FromPoint As IPoint, ToPoint As IPoint, arcOrientation As esriArcOrientation)
    End Interface

    ''' <summary>A cubic Bezier segment. Control points 0..3: from point, first control, second control, to point.</summary>
    Public Interface IBezierCurve
        Inherits ISegment
        Sub PutCoord(index As Integer, p As IPoint)
        Sub QueryCoord(index As Integer, p As IPoint)
    End Interface

    Public Interface IPath
        Inherits ICurve
    End Interface

    Public Interface IRing
        Inherits IPath
        Sub Close()
        ReadOnly Property IsExterior As Boolean
    End Interface

    Public Interface IPolycurve
        Inherits ICurve
        Sub Densify(maxSegmentLength As Double, maxDeviation As Double)
        Sub Generalize(maxAllowableOffset As Double)
        Sub SplitAtPoint(splitPoint As IPoint, projectOnto As Boolean, createPart As Boolean,
                         ByRef splitHappened As Boolean, ByRef newPartIndex As Integer, ByRef newSegmentIndex As Integer)
    End Interface

    Public Interface IPolycurve2
        Inherits IPolycurve
        Sub DensifyByAngle(maxSegmentLength As Double, maxDeviationAngle As Double)
    End Interface

    Public Interface IPolyline
        Inherits IPolycurve
        Function Reshape(reshapePath As IPath) As Boolean
    End Interface

    Public Interface IPolyline4
        Inherits IPolyline
    End Interface

    Public Interface IPolyline5
        Inherits IPolyline4
    End Interface

    Public Interface IPolygon
        Inherits IPolycurve
        Sub SimplifyPreserveFromTo()
    End Interface

    Public Interface IPolygon2
        Inherits IPolygon
    End Interface

    Public Interface IPolygon4
        Inherits IPolygon2
    End Interface

    ' ---- collections ---------------------------------------------------------------------------------

    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(i As Integer) As IPoint
        Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddPointCollection(newPoints As IPointCollection)
        Sub UpdatePoint(i As Integer, p As IPoint)
    End Interface

    Public Interface ISegmentCollection
        ReadOnly Property SegmentCount As Integer
        ReadOnly Property Segment(i As Integer) As ISegment
        Sub AddSegment(inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddSegmentCollection(newSegments As ISegmentCollection)
        Sub InsertSegmentCollection(index As Integer, newSegments As ISegmentCollection)
        Sub RemoveSegments(fromIndex As Integer, count As Integer, closeGap As Boolean)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        ReadOnly Property Geometry(index As Integer) As IGeometry
        Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry)
        Sub AddGeometryCollection(newGeometries As IGeometryCollection)
        Sub GeometriesChanged()
    End Interface

    ' ---- awareness, operators, construction ---------------------------------------------------------

    Public Interface IZAware
        Property ZAware As Boolean
    End Interface

    Public Interface IMAware
        Property MAware As Boolean
    End Interface

    Public Interface IZ
        Sub SetConstantZ(zLevel As Double)
    End Interface

    Public Interface IArea
        ReadOnly Property Area As Double
        ReadOnly Property Centroid As IPoint
    End Interface

    Public Interface ITopologicalOperator
        Property IsKnownSimple As Boolean
        ReadOnly Property Boundary As IGeometry
        Sub Simplify()
        Function Buffer(distance As Double) As IGeometry
        Function Difference(other As IGeometry) As IGeometry
        Function Intersect(other As IGeometry, resultDimension As esriGeometryDimension) As IGeometry
        Function Union(other As IGeometry) As IGeometry
    End Interface

    Public Interface ITopologicalOperator2
        Inherits ITopologicalOperator
    End Interface

    Public Interface IRelationalOperator
        Function Contains(other As IGeometry) As Boolean
        Function Disjoint(other As IGeometry) As Boolean
    End Interface

    Public Interface IProximityOperator
        Function ReturnDistance(other As IGeometry) As Double
        Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
    End Interface

    Public Interface ITransform2D
        Sub Move(dx As Double, dy As Double)
    End Interface

    Public Interface IConstructPoint
        Sub ConstructAngleDistance(p As IPoint, inAngle As Double, distance As Double)
    End Interface

    Public Interface IConstructCircularArc
        Sub ConstructCircle(CenterPoint As IPoint, Radius As Double, isCCW As Boolean)
        Sub ConstructEndPointsRadius(FromPoint As IPoint, ToPoint As IPoint, isCCW As Boolean, Radius As Double, isMinor As Boolean)
        Sub ConstructEndPointsTangent(FromPoint As IPoint, ToPoint As IPoint, isCCW As Boolean, Radius As Double)
    End Interface

    Public Interface IConstructCurve
        Sub ConstructOffset(inCurve As IPolycurve, offset As Double, Optional ByRef offsetHow As Object = Nothing, Optional ByRef bevelRatio As Object = Nothing)
    End Interface

    Public Interface IGeometryBridge2
        Sub SetWKSPoints(pointCollection As IPointCollection, ByRef withPoints() As WKSPoint)
    End Interface

End Namespace
