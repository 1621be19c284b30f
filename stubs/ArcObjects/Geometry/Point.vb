' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The point: X, Y, Z, M and ID. A new point is empty (NaN coordinates); Z and M stay NaN until set.

Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry

    Public Class Point
        Inherits OperableGeometryBase
        Implements IPoint, IConstructPoint

        Friend m_x As Double = Double.NaN
        Friend m_y As Double = Double.NaN
        Friend m_z As Double = Double.NaN
        Friend m_m As Double = Double.NaN
        Friend m_id As Integer

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_x) OrElse Double.IsNaN(m_y)
            End Get
        End Property

        Public Property X As Double Implements IPoint.X
            Get
                Return m_x
            End Get
            Set(value As Double)
                m_x = value
            End Set
        End Property

        Public Property Y As Double Implements IPoint.Y
            Get
                Return m_y
            End Get
            Set(value As Double)
                m_y = value
            End Set
        End Property

        Public Property Z As Double Implements IPoint.Z
            Get
                Return m_z
            End Get
            Set(value As Double)
                m_z = value
            End Set
        End Property

        Public Property M As Double Implements IPoint.M
            Get
                Return m_m
            End Get
            Set(value As Double)
                m_m = value
            End Set
        End Property

        Public Property ID As Integer Implements IPoint.ID
            Get
                Return m_id
            End Get
            Set(value As Integer)
                m_id = value
            End Set
        End Property

        Public Sub PutCoords(X As Double, Y As Double) Implements IPoint.PutCoords
            m_x = X
            m_y = Y
        End Sub

        ''' <summary>Places this point at distance from p, at inAngle radians counter-clockwise from the +X axis.</summary>
        Public Sub ConstructAngleDistance(p As IPoint, inAngle As Double, distance As Double) Implements IConstructPoint.ConstructAngleDistance
            Dim px = p.X, py = p.Y, pz = p.Z, pm = p.M
            m_x = px + distance * Math.Cos(inAngle)
            m_y = py + distance * Math.Sin(inAngle)
            m_z = pz
            m_m = pm
        End Sub

        Friend Overrides Sub ExtendBounds(b As Bounds)
            b.Add(m_x, m_y)
        End Sub

        Friend Overrides Sub VisitPoints(action As Action(Of Point))
            action(Me)
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, Point)
            m_x = o.m_x : m_y = o.m_y : m_z = o.m_z : m_m = o.m_m : m_id = o.m_id
        End Sub

        Public Overrides ReadOnly Property Boundary As IGeometry
            Get
                Dim mp As New Multipoint()
                mp.m_spatialReference = m_spatialReference
                Return mp
            End Get
        End Property

        Public Overrides Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint
            Return OwnedCopy(Me, Me)
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "Point({0}, {1}, {2}, {3})", m_x, m_y, m_z, m_m)
        End Function
    End Class

    Public Class PointClass
        Inherits Point
    End Class

End Namespace
