' Holds one edge between two endpoints keyed by strings, along with a segment ID, an angle, a
' direction flag, a polygon ID, and references to a next edge and a twin edge. These references
' let edges be chained and paired into linked structures. The constructor fills only the endpoint
' keys and the segment ID, so the calling code must set the links afterward through nextE and
' twinE.
Namespace CytaRen
Public Class clsTopEdge
    Protected _n1 As String
    Protected _n2 As String
    Protected _segmentID As Integer
    Protected _angle As Double
    Protected _nextE As clsTopEdge
    Protected _twinE As clsTopEdge
    Protected _edgeDirection As Boolean
    Protected _polyID As Integer

    'constructors
    Public Sub New(ByVal ver1 As String, ByVal ver2 As String, ByVal segID As Integer)
        _n1 = ver1
        _n2 = ver2
        _segmentID = segID
        _angle = 0
        _nextE = Nothing
        _twinE = Nothing
        _edgeDirection = True
        ' Assigning Nothing to an Integer gives 0, so polyID starts at 0, just as _angle does.
        _polyID = Nothing
    End Sub 'New

#Region "properties"
    Public Property n1() As String
        Get
            Return _n1
        End Get
        Set(ByVal value As String)
            _n1 = value
        End Set
    End Property

    Public Property n2() As String
        Get
            Return _n2
        End Get
        Set(ByVal value As String)
            _n2 = value
        End Set
    End Property

    Public Property segmentID() As Integer
        Get
            Return _segmentID
        End Get
        Set(ByVal value As Integer)
            _segmentID = value
        End Set
    End Property

    Public Property segAngle() As Double
        Get
            Return _angle
        End Get
        Set(ByVal value As Double)
            _angle = value
        End Set
    End Property

    ''' <summary>
    ''' nextE and twinE hold references to other clsTopEdge objects, so linked edges are shared
    ''' objects. A change made to a linked edge is seen through every edge that points at it.
    ''' </summary>
    Public Property nextE() As clsTopEdge
        Get
            Return _nextE
        End Get
        Set(ByVal value As clsTopEdge)
            _nextE = value
        End Set
    End Property

    Public Property twinE() As clsTopEdge
        Get
            Return _twinE
        End Get
        Set(ByVal value As clsTopEdge)
            _twinE = value
        End Set
    End Property

    Public Property edgeDirection() As Boolean
        Get
            Return _edgeDirection
        End Get
        Set(ByVal value As Boolean)
            _edgeDirection = value
        End Set
    End Property

    Public Property polyID() As Integer
        Get
            Return _polyID
        End Get
        Set(ByVal value As Integer)
            _polyID = value
        End Set
    End Property
#End Region '"properties"

End Class
End Namespace
