Namespace CogoTools
    ''' <summary>
    ''' The licence level behind the 100-feature limit of the editing routines: without an advanced
    ''' licence, a routine refuses a class of 100 or more features. The level is asked of the licence
    ''' server (see stubs/Licence); a refused or failed request counts as no licence.
    ''' </summary>
    Friend Module KeyData

        ''' <summary>Licence levels as the licence server numbers them.</summary>
        Friend Enum LicenceLevel
            ''' <summary>No licence: the request was refused or failed.</summary>
            None = 0
            Regular = 1
            Advanced = 2
        End Enum

        ''' <summary>The licence level the licence server grants; None when it refuses.</summary>
        Friend Function GetLicenceLevel() As LicenceLevel
            Try
                Dim iLevel As Integer = Licensing.LicenceServer.RequestLicenceLevel()
                If [Enum].IsDefined(GetType(LicenceLevel), iLevel) Then Return CType(iLevel, LicenceLevel)
            Catch
            End Try
            Return LicenceLevel.None
        End Function

        ''' <summary>
        ''' True only for an advanced licence, which lifts the 100-feature limit.
        ''' </summary>
        Friend Function CheckLicence(ByVal eLevel As LicenceLevel) As Boolean
            Return eLevel = LicenceLevel.Advanced
        End Function

    End Module
End Namespace
