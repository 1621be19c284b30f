' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' Multipoints, geometry bags and the geometry environment (IGeometryBridge2.SetWKSPoints).

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>A set of points. Point(i) gives copies; Geometry(i) gives the live point.</summary>
    Public Class Multipoint
        Inherits OperableGeometryBase
        Implements IMultipoint, IPointCollection, IGeometryCollection, IZ

        Friend m_points As New List(Of Pt)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_points.Count = 0
            End Get
        End Property

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Point(i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return OwnedCopy(m_points(i), Me)
            End Get
        End Property

        Public Sub AddPoint(inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            InsertAt(CopyPoint(inPoint), before, after)
        End Sub

        Private Sub InsertAt(p As Pt, before As Object, after As Object)
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            Dim index = If(b >= 0, b, If(a >= 0, a + 1, m_points.Count))
            m_points.Insert(Math.Max(0, Math.Min(m_points.Count, index)), p)
            m_knownSimple = False
        End Sub

        Public Sub AddPointCollection(newPoints As IPointCollection) Implements IPointCollection.AddPointCollection
            Dim pts As New List(Of Pt)
            For i = 0 To newPoints.PointCount - 1
                pts.Add(CopyPoint(newPoints.Point(i)))
            Next
            m_points.AddRange(pts)
            m_knownSimple = False
        End Sub

        Public Sub UpdatePoint(i As Integer, p As IPoint) Implements IPointCollection.UpdatePoint
            m_points(i) = CopyPoint(p)
            m_knownSimple = False
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_points.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Dim p = m_points(index)
                p.m_zAware = m_zAware : p.m_mAware = m_mAware : p.m_spatialReference = m_spatialReference
                Return p
            End Get
        End Property

        ''' <summary>Adds a point, or every point of a point collection.</summary>
        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            If TypeOf inGeometry Is IPoint Then
                InsertAt(CopyPoint(CType(inGeometry, IPoint)), before, after)
            ElseIf TypeOf inGeometry Is IPointCollection Then
                AddPointCollection(CType(inGeometry, IPointCollection))
            Else
                Throw New ArgumentException("Only points can be added to a multipoint.")
            End If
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

        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
            m_knownSimple = False
        End Sub

        Public Sub SetConstantZ(zLevel As Double) Implements IZ.SetConstantZ
            SetAllZ(zLevel)
        End Sub

        ''' <summary>Removes points that repeat an earlier one.</summary>
        Friend Overrides Sub SimplifyCore()
            Dim kept As New List(Of Pt)
            For Each p In m_points
                If p.IsEmpty Then Continue For
                If Not kept.Any(Function(k) SameXY(k, p)) Then kept.Add(p)
            Next
            m_points = kept
        End Sub

        ''' <summary>The nearest of the points.</summary>
        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            Dim best As Pt = Nothing, bestD = Double.MaxValue
            For Each q In m_points
                Dim d = Dist(q.m_x, q.m_y, p.X, p.Y)
                If d < bestD Then bestD = d : best = q
            Next
            Return OwnedCopy(If(best, New Pt()), Me)
        End Function

        Friend Overrides Sub ExtendBounds(b As Bounds)
            For Each p In m_points
                b.Add(p.m_x, p.m_y)
            Next
        End Sub

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            For Each p In m_points
                action(p)
            Next
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, Multipoint)
            m_points = o.m_points.Select(Function(p) CopyPoint(p)).ToList()
        End Sub

        ''' <summary>Replaces all points (used by SetWKSPoints).</summary>
        Friend Sub ReplacePoints(pts As List(Of Pt))
            m_points = New List(Of Pt)(pts)
        End Sub
    End Class

    Public Class MultipointClass
        Inherits Multipoint
    End Class

    ''' <summary>A bag of geometries of any kind. It holds the geometries it is given (references).</summary>
    Public Class GeometryBag
        Inherits GeometryBase
        Implements IGeometryBag, IGeometryCollection

        Friend m_items As New List(Of IGeometry)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_items.Count = 0
            End Get
        End Property

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_items(index)
            End Get
        End Property

        Public Sub AddGeometry(inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            If inGeometry Is Nothing Then Throw New ArgumentNullException("inGeometry")
            Dim b = OptionalIndex(before), a = OptionalIndex(after)
            Dim index = If(b >= 0, b, If(a >= 0, a + 1, m_items.Count))
            m_items.Insert(Math.Max(0, Math.Min(m_items.Count, index)), inGeometry)
        End Sub

        Public Sub AddGeometries(count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            If count > 0 AndAlso newGeometries IsNot Nothing Then AddGeometry(newGeometries)
        End Sub

        Public Sub AddGeometryCollection(newGeometries As IGeometryCollection) Implements IGeometryCollection.AddGeometryCollection
            Dim items As New List(Of IGeometry)
            For i = 0 To newGeometries.GeometryCount - 1
                items.Add(newGeometries.Geometry(i))
            Next
            m_items.AddRange(items)
        End Sub

        ''' <summary>Drops members that are no longer geometries (Nothing).</summary>
        Public Sub GeometriesChanged() Implements IGeometryCollection.GeometriesChanged
            m_items.RemoveAll(Function(g) g Is Nothing)
        End Sub

        Friend Overrides Sub ExtendBounds(b As Bounds)
            For Each g In m_items
                Dim gb = TryCast(g, GeometryBase)
                If gb IsNot Nothing AndAlso Not gb.IsEmpty Then gb.ExtendBounds(b)
            Next
        End Sub

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            For Each g In m_items
                Dim gb = TryCast(g, GeometryBase)
                If gb IsNot Nothing Then gb.VisitPoints(action)
            Next
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, GeometryBag)
            m_items = o.m_items.Select(Function(g) CType(CType(g, IClone).Clone(), IGeometry)).ToList()
        End Sub
    End Class

    Public Class GeometryBagClass
        Inherits GeometryBag
    End Class

    ''' <summary>Geometry services; here only SetWKSPoints.</summary>
    Public Class GeometryEnvironment
        Implements IGeometryBridge2

        ''' <summary>Replaces all points of the collection by withPoints (one part, straight lines).</summary>
        Public Sub SetWKSPoints(pointCollection As IPointCollection, ByRef withPoints() As WKSPoint) Implements IGeometryBridge2.SetWKSPoints
            Dim pts As New List(Of Pt)
            If withPoints IsNot Nothing Then
                For Each w In withPoints
                    pts.Add(NewXY(w.X, w.Y))
                Next
            End If
            If TypeOf pointCollection Is Path Then
                CType(pointCollection, Path).ReplacePoints(pts)
            ElseIf TypeOf pointCollection Is PolycurveBase Then
                Dim pc = CType(pointCollection, PolycurveBase)
                Dim part = pc.NewPart()
                part.ReplacePoints(pts)
                pc.m_parts.Clear()
                If pts.Count > 0 Then pc.m_parts.Add(pc.Adopt(part))
                pc.m_knownSimple = False
            ElseIf TypeOf pointCollection Is Multipoint Then
                CType(pointCollection, Multipoint).ReplacePoints(pts)
            Else
                Throw New ArgumentException("SetWKSPoints needs a point collection of this library.")
            End If
        End Sub
    End Class

End Namespace
