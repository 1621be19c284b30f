' Stand-in for the licence server that grants the plug-in its check values. The real server cannot be
' had here; this one always refuses, so the plug-in's tools stay disabled (see README.md).
Namespace Licensing
    Public NotInheritable Class LicenceServer

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Asks for the check values that belong to the two string tables of a licence. Nothing means
        ''' refused, which is the only answer this stand-in gives.
        ''' </summary>
        Public Shared Function RequestCheckValues(ByVal tableA As String(), ByVal tableB As String()) As Integer()
            Return Nothing
        End Function

        ''' <summary>
        ''' Asks for the licence level granted to this installation: 1 for a regular licence, 2 for an
        ''' advanced one. 0 means refused, which is the only answer this stand-in gives.
        ''' </summary>
        Public Shared Function RequestLicenceLevel() As Integer
            Return 0
        End Function
    End Class
End Namespace
