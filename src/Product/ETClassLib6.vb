Namespace ETClassLib6
    ''' <summary>
    ''' Command names of the ET class library (not part of this build). The clean-overlaps tool
    ''' keeps the last action among them: entry 0 is the state before any action (no name, as a
    ''' fresh tool holds), entry 6 the state after its one refresh.
    ''' </summary>
    Friend Module ETCommandNames

        Friend ReadOnly g_CSTR_CommandName As String() = New String() {"", _
            "ETClassLib6.Command01", "ETClassLib6.Command02", "ETClassLib6.Command03", _
            "ETClassLib6.Command04", "ETClassLib6.Command05", "ETClassLib6.Command06"}

    End Module
End Namespace
