Namespace CytaRen
    ''' <summary>
    ''' Category and caption of the polygon drawing tool (ETDrawPolygonA). They belong to the hidden
    ''' strings, which this build does not ship, so they are empty like them.
    ''' </summary>
    Friend Module modCommon

        Friend Const c_sCommandCategory As String = ""
        Friend Const c_sToolName As String = ""

    End Module
End Namespace
