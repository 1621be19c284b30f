' Stores one polygon feature as plain data: an outer ring of clsET_Point objects, a list of inner
' rings that are each their own point list, and an ID, ring count, name and label. Nothing is
' computed here, and the properties hand out the stored lists directly, so callers that edit them
' change the polygon itself.
Namespace CytaRen
Public Class clsET_Polygon
    Protected _featureOID As Integer = 0
    Protected _numRings As Integer = 0
    Protected _name As String = String.Empty
    Protected _outerRing As New List(Of clsET_Point)
    Protected _innerRings As New System.Collections.Generic.List(Of System.Collections.Generic.List(Of clsET_Point))
    Protected _label As String = String.Empty

    ''' <summary>
    ''' The parameterless constructor leaves numRings at 0, while outerRing and innerRings already
    ''' exist as empty lists.
    ''' </summary>
    Public Sub New()
        'do nothing for now
    End Sub

    ''' <summary>
    ''' ringPoints is kept by reference, not copied, so later changes the caller makes to that list
    ''' show up in outerRing. numRings starts at 1 because only the outer ring is known.
    ''' </summary>
    Public Sub New(ByVal fOID As Integer, ByRef ringPoints As System.Collections.Generic.List(Of clsET_Point))
        _featureOID = fOID
        _numRings = 1
        _name = String.Empty
        _outerRing = ringPoints 'store list of points for outer ring
        _innerRings = New System.Collections.Generic.List(Of System.Collections.Generic.List(Of clsET_Point)) 'create, but empty
        _label = String.Empty
    End Sub

#Region "Properties"
    Public Property featureOID() As Integer
        Get
            Return _featureOID
        End Get
        Set(ByVal value As Integer)
            _featureOID = value
        End Set
    End Property

    ''' <summary>
    ''' numRings is a plain field, and adding rings through innerRings does not update it, so
    ''' callers must keep it in step themselves.
    ''' </summary>
    Public Property numRings() As Integer
        Get
            Return _numRings
        End Get
        Set(ByVal value As Integer)
            _numRings = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    Public Property outerRing() As System.Collections.Generic.List(Of clsET_Point)
        Get
            Return _outerRing
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of clsET_Point))
            _outerRing = value
        End Set
    End Property

    Public Property innerRings() As System.Collections.Generic.List(Of System.Collections.Generic.List(Of clsET_Point))
        Get
            Return _innerRings
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of System.Collections.Generic.List(Of clsET_Point)))
            _innerRings = value
        End Set
    End Property

    Public Property Label() As String
        Get
            Return _label
        End Get
        Set(ByVal value As String)
            _label = value
        End Set
    End Property
#End Region '"Properties"

End Class
End Namespace
