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

        ''' <summary>
        ''' A byte array of the given length made from the text: the SHA-1 hash of its Unicode bytes, cut
        ''' to the length or padded with zeros. The same text always gives the same bytes.
        ''' </summary>
        Private Function ml(ByVal key As String, ByVal length As Integer) As Byte()
            Using sha1 As New SHA1CryptoServiceProvider
                Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
                Dim hash() As Byte = sha1.ComputeHash(keyBytes)
                ReDim Preserve hash(length - 1)
                Return hash
            End Using
        End Function
    End Class
End Namespace
