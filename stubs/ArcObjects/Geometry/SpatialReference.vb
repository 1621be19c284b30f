' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' Spatial references. There is one coordinate space only: projecting a geometry just stamps the new
' spatial reference on it. The XY resolution is what SnapToSpatialReference rounds to; the XY tolerance
' is what the geometry operations treat as "the same place". Z and M domains exist once they are set.

Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geometry

    ''' <summary>What the three kinds of spatial reference share. Create one of the classes below.</summary>
    Public MustInherit Class SpatialReference
        Implements ISpatialReference, ISpatialReferenceTolerance, ISpatialReferenceResolution, IClone

        Private m_resolution As Double = 0.0001
        Private m_zDomain As Double() = Nothing
        Private m_mDomain As Double() = Nothing

        Protected Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property Name As String Implements ISpatialReference.Name

        Public Property XYTolerance As Double = 0.001 Implements ISpatialReferenceTolerance.XYTolerance

        Public Property XYResolution(standardUnits As Boolean) As Double Implements ISpatialReferenceResolution.XYResolution
            Get
                Return m_resolution
            End Get
            Set(value As Double)
                m_resolution = value
            End Set
        End Property

        ''' <summary>Gives the reference a Z domain (from zMin to zMax).</summary>
        Public Sub SetZDomain(zMin As Double, zMax As Double)
            m_zDomain = New Double() {Math.Min(zMin, zMax), Math.Max(zMin, zMax)}
        End Sub

        ''' <summary>Gives the reference an M domain (from mMin to mMax).</summary>
        Public Sub SetMDomain(mMin As Double, mMax As Double)
            m_mDomain = New Double() {Math.Min(mMin, mMax), Math.Max(mMin, mMax)}
        End Sub

        Public Function HasZPrecision() As Boolean Implements ISpatialReference.HasZPrecision
            Return m_zDomain IsNot Nothing
        End Function

        Public Function HasMPrecision() As Boolean Implements ISpatialReference.HasMPrecision
            Return m_mDomain IsNot Nothing
        End Function

        Public Sub GetZDomain(ByRef outZMin As Double, ByRef outZMax As Double) Implements ISpatialReference.GetZDomain
            If m_zDomain Is Nothing Then Throw New InvalidOperationException("The spatial reference has no Z domain.")
            outZMin = m_zDomain(0) : outZMax = m_zDomain(1)
        End Sub

        Public Sub GetMDomain(ByRef outMMin As Double, ByRef outMMax As Double) Implements ISpatialReference.GetMDomain
            If m_mDomain Is Nothing Then Throw New InvalidOperationException("The spatial reference has no M domain.")
            outMMin = m_mDomain(0) : outMMax = m_mDomain(1)
        End Sub

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CType(MemberwiseClone(), SpatialReference)
            c.m_zDomain = If(m_zDomain Is Nothing, Nothing, CType(m_zDomain.Clone(), Double()))
            c.m_mDomain = If(m_mDomain Is Nothing, Nothing, CType(m_mDomain.Clone(), Double()))
            Return c
        End Function

        Public Sub Assign(src As IClone) Implements IClone.Assign
            Dim o = TryCast(src, SpatialReference)
            If o Is Nothing OrElse o.GetType() IsNot Me.GetType() Then Throw New ArgumentException("Assign needs a spatial reference of the same kind.")
            Name = o.Name
            XYTolerance = o.XYTolerance
            m_resolution = o.m_resolution
            m_zDomain = If(o.m_zDomain Is Nothing, Nothing, CType(o.m_zDomain.Clone(), Double()))
            m_mDomain = If(o.m_mDomain Is Nothing, Nothing, CType(o.m_mDomain.Clone(), Double()))
        End Sub

        ''' <summary>Same kind, name, tolerance, resolution and domains.</summary>
        Public Function IsEqual(other As IClone) As Boolean Implements IClone.IsEqual
            Dim o = TryCast(other, SpatialReference)
            If o Is Nothing OrElse o.GetType() IsNot Me.GetType() Then Return False
            Return o.Name = Name AndAlso o.XYTolerance = XYTolerance AndAlso o.m_resolution = m_resolution AndAlso
                   SameDomain(o.m_zDomain, m_zDomain) AndAlso SameDomain(o.m_mDomain, m_mDomain)
        End Function

        Private Shared Function SameDomain(a As Double(), b As Double()) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a(0) = b(0) AndAlso a(1) = b(1)
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>No known coordinate system (nothing can be projected from or to it).</summary>
    Public Class UnknownCoordinateSystem
        Inherits SpatialReference
        Implements IUnknownCoordinateSystem

        Public Sub New()
            MyBase.New("Unknown")
        End Sub
    End Class

    ''' <summary>A projected coordinate system (planar map units, e.g. metres or feet).</summary>
    Public Class ProjectedCoordinateSystem
        Inherits SpatialReference
        Implements IProjectedCoordinateSystem

        Public Sub New()
            Me.New("Projected")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub
    End Class

    ''' <summary>A geographic coordinate system (degrees). Tolerance and resolution are in degrees.</summary>
    Public Class GeographicCoordinateSystem
        Inherits SpatialReference
        Implements IGeographicCoordinateSystem

        Public Sub New()
            Me.New("GCS_WGS_1984")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
            XYTolerance = 0.0000000089831528411952133
            XYResolution(True) = 0.000000001
        End Sub
    End Class

End Namespace
