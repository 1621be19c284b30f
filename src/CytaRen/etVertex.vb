' Defines a plain value holder for one vertex: X, Y, Z and M coordinates, a Double position value
' and an Integer feature ID. It does no validation or computation.
Namespace CytaRen
Public Class etVertex
    Protected _X As Double
    Protected _Y As Double
    Protected _Z As Double
    Protected _M As Double
    Protected _Pos As Double
    Protected _FID As Integer

    ''' <summary>
    ''' Leaves every field at zero.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets all six fields at once; the arguments are stored as given.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Z As Double, ByVal M As Double, ByVal Pos As Double, ByVal FID As Integer)
        _X = x
        _Y = y
        _Z = Z
        _M = M
        _Pos = Pos
        _FID = FID
    End Sub

    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal Value As Double)
            _X = Value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal Value As Double)
            _Y = Value
        End Set
    End Property

    Public Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal Value As Double)
            _Z = Value
        End Set
    End Property

    Public Property M() As Double
        Get
            Return _M
        End Get
        Set(ByVal Value As Double)
            _M = Value
        End Set
    End Property

    Public Property Pos() As Double
        Get
            Return _Pos
        End Get
        Set(ByVal Value As Double)
            _Pos = Value
        End Set
    End Property

    Public Property FID() As Integer
        Get
            Return _FID
        End Get
        Set(ByVal Value As Integer)
            _FID = Value
        End Set
    End Property
End Class
End Namespace
