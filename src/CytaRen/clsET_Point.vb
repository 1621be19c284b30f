Namespace CytaRen
    ''' <summary>
    ''' One vertex of a line or ring in the topology lists: its coordinates and its type (0 a plain
    ''' vertex, otherwise a point of a circular arc).
    ''' </summary>
    Public Class clsET_Point
        Protected _x As Double
        Protected _y As Double
        Protected _z As Double
        Protected _t As Short

        Public Sub New(ByVal xCoor As Double, ByVal yCoor As Double, ByVal zCoor As Double, ByVal pType As Short)
            _x = xCoor
            _y = yCoor
            _z = zCoor
            _t = pType
        End Sub

        Public Property x() As Double
            Get
                Return _x
            End Get
            Set(ByVal value As Double)
                _x = value
            End Set
        End Property

        Public Property y() As Double
            Get
                Return _y
            End Get
            Set(ByVal value As Double)
                _y = value
            End Set
        End Property

        Public Property z() As Double
            Get
                Return _z
            End Get
            Set(ByVal value As Double)
                _z = value
            End Set
        End Property

        Public Property t() As Short
            Get
                Return _t
            End Get
            Set(ByVal value As Short)
                _t = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One line part of a feature for the topology builder: the feature's OID and its vertices in order.
    ''' </summary>
    Public Class clsET_Pline
        Protected _featureOID As Integer
        Protected _pnts As List(Of clsET_Point)

        Public Sub New(ByVal fOID As Integer, ByVal points As List(Of clsET_Point))
            _featureOID = fOID
            _pnts = points
        End Sub

        Public Property featureOID() As Integer
            Get
                Return _featureOID
            End Get
            Set(ByVal value As Integer)
                _featureOID = value
            End Set
        End Property

        Public ReadOnly Property numPoints() As Integer
            Get
                Return _pnts.Count
            End Get
        End Property

        Public ReadOnly Property Pnts() As List(Of clsET_Point)
            Get
                Return _pnts
            End Get
        End Property
    End Class
End Namespace
