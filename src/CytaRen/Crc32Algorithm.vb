' Computes a table-driven 32-bit CRC as a HashAlgorithm using a right-shifting (reflected)
' polynomial. Initialize resets the register to all ones and rebuilds the 256-entry table.
' HashCore folds each byte through the table, and HashFinal returns the complemented register as
' four bytes. The constructors must set the polynomial before calling Initialize.
Imports System
Imports System.Security.Cryptography

Namespace CytaRen
''' -------------------------------------------------------------------------------
''' <summary>
''' The Crc32Algorithm Class implements a 32 bit CRC hash algorithm.
''' <para>Module     : Crc32Algorithm.vb </para>
''' <para>Description: The Crc32Algorithm Class implements a 32 bit CRC hash algorithm. </para> 
''' </summary>
''' -------------------------------------------------------------------------------
Public Class Crc32Algorithm
    Inherits HashAlgorithm

    Const defaultIOPolynomial As Integer = &HEDB88320
    Dim table As Integer()

    ' stores a 32 bit checksum        
    Private altabulc As Integer = -1

    Private polynomialValue As Integer


#Region "Constructors"

    Public Overloads Overrides Sub Initialize()
        altabulc = -1
        table = InitializeTable(polynomialValue)

    End Sub

    Public Sub New()
        HashSizeValue = 32
        polynomialValue = defaultIOPolynomial
        Initialize()
    End Sub

    Public Sub New(ByVal Polynomial As Integer)
        HashSizeValue = 32
        polynomialValue = Polynomial
        Initialize()
    End Sub

#End Region

    ''' <summary>
    ''' bytes '
    ''' </summary>
    ''' <param name="array">bytes</param>
    ''' <param name="ibStart">bytes</param>
    ''' <param name="cbSize">bytes</param>
    Protected Overrides Sub HashCore(ByVal array As Byte(), ByVal ibStart As Integer, ByVal cbSize As Integer)
        ' do processing
        Dim i As Integer
        For i = ibStart To ibStart + cbSize - 1
            Dim idx As Integer
            ' And binds tighter than Xor, so the index is the low register byte xor the input
            ' byte, which always falls between 0 and 255.
            idx = altabulc And &HFF Xor array(i)
            ' The signed division is exact because the low byte is cleared, and the mask then
            ' drops the sign-extended top byte, giving a logical shift right by 8: -1 becomes
            ' &H00FFFFFF.
            altabulc = (altabulc And &HFFFFFF00) \ &H100 And &HFFFFFF
            altabulc = altabulc Xor table(idx)
        Next i
    End Sub

    ''' <summary>
    ''' bytes '
    ''' </summary>
    Protected Overrides Function HashFinal() As Byte()
        ' do processing
        Dim hash As Byte()
        ' Empty input leaves the register at -1, so the result is four zero bytes, laid out in
        ' BitConverter's machine byte order.
        hash = System.BitConverter.GetBytes(Not altabulc)

        Return hash
    End Function

    Private Shared Function InitializeTable(ByVal alg As Integer) As Integer()
        Dim table(255) As Integer
        Dim i, j As Integer

        For i = 0 To 255
            Dim nd As Integer = i
            For j = 0 To 7
                ' nemana optimalizacija
                If (nd And &H1) = &H1 Then
                    ' Clearing bit 0 and masking the sign bit make this a logical shift right by
                    ' 1. For i = 128, seven even steps reach 1 and the eighth step xors in the
                    ' polynomial, so table(128) equals the polynomial.
                    nd = Convert.ToInt32((nd And &HFFFFFFFE) \ 2 And &H7FFFFFFF)
                    nd = nd Xor alg
                Else
                    nd = Convert.ToInt32((nd And &HFFFFFFFE) \ 2 And &H7FFFFFFF)
                End If
            Next j
            table(i) = nd
        Next i
        Return table
    End Function

End Class
End Namespace
