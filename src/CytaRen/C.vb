Namespace CytaRen
    ''' <summary>
    ''' Parts of the error messages of the chamfer-all tool (ETChamferAll): the labels of the
    ''' error number, description, source and routine, which belong to the hidden strings and are
    ''' empty like them, and the id of its OnMouseMove routine.
    ''' </summary>
    Friend Module C

        Friend Const cERR As String = ""
        Friend Const cDes As String = ""
        Friend Const cSrc As String = ""
        Friend Const cFld As String = ""

        Friend Const cOnMouseMove As Integer = 2

    End Module
End Namespace
