Namespace CytaRen
    ''' <summary>Configuration of the split-at-vertex tool (ETSplitVertex).</summary>
    Friend Module et_Config

        ''' <summary>The shape field of the split search. Empty: the class's own shape field.</summary>
        Friend Const SplitError3 As String = ""

    End Module
End Namespace
