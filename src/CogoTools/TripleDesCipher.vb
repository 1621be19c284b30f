Imports System.Security.Cryptography

Namespace CogoTools
    Partial Friend NotInheritable Class TripleDesCipher

        Private tripleDes As TripleDESCryptoServiceProvider

        Friend Sub New(ByVal key As String)
            tripleDes = New TripleDESCryptoServiceProvider
            ' Lengths come from the provider's sizes in bytes. For example, a 192-bit key gives 24
            ' bytes and a 64-bit block gives an 8-byte IV.
            tripleDes.Key = Me.ml(key, tripleDes.KeySize \ 8)
            tripleDes.IV = Me.ml("", tripleDes.BlockSize \ 8)
        End Sub
    End Class
End Namespace
