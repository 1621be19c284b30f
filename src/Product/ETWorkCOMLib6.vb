Namespace ETWorkCOMLib6
    ''' <summary>
    ''' Public texts of the ET work COM library (not part of this build) used by the clean-overlaps
    ''' tool and command: category, caption, message and undo-operation name. They belong to the
    ''' hidden strings, which this build does not ship, so they are empty like them.
    ''' </summary>
    Friend Module ETPubFunctions

        Friend Const g_CSTR_pub02 As String = ""
        Friend Const g_CSTR_pub05 As String = ""
        Friend Const g_CSTR_pub07 As String = ""
        Friend Const g_CSTR_pub08 As String = ""
        Friend Const g_CSTR_pub09 As String = ""

    End Module
End Namespace
