Namespace CytaRen
    ''' <summary>The id of the OnMouseDown routine of the chamfer-all tool (ETChamferAll).</summary>
    Friend Module B

        Friend Const cOnMouseDown As Integer = 1

    End Module
End Namespace
