Namespace CytaRen
''' -------------------------------------------------------------------------------
''' <summary>
''' Class for line - two points (Euclidean space) - ETLine.vb
''' <para>Name: ETLine </para>
''' </summary>
''' -------------------------------------------------------------------------------
Public Class ETLine
    ' ====================================
    ' ==== Definovanje promenljivih ======
    ' ====================================
    ' privatni podaci
    Protected _P1 As ETPoint
    ''' <summary>
    ''' The parameterless constructor leaves both points at the default value of ETPoint until P1
    ''' and P2 are assigned.
    ''' </summary>
    Protected _P2 As ETPoint


    ' ====================================
    ' ==== Definovanje konstruktora ======
    ' ====================================

    ' Konstruktor
    Public Sub New()
    End Sub
    ' Konstruktor koji formira klasu ETLine inicijalizacijom tacaka
    Public Sub New(ByVal p1 As ETPoint, ByVal p2 As ETPoint)
        ' The points are stored as given. Nothing checks that they are set or that they differ.
        _P1 = p1
        _P2 = p2
    End Sub

    ''' <summary>
    ''' promenljiva za property P1
    ''' </summary>
    Public Property P1() As ETPoint
        Get
            Return _P1
        End Get
        Set(ByVal Value As ETPoint)
            _P1 = Value
        End Set
    End Property
    ''' <summary>
    ''' promenljiva za property P2
    ''' </summary>
    Public Property P2() As ETPoint
        Get
            Return _P2
        End Get
        Set(ByVal Value As ETPoint)
            _P2 = Value
        End Set
    End Property
End Class
End Namespace
