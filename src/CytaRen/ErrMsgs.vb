Namespace CytaRen
    ''' <summary>
    ''' The message table of the chamfer-all tool (ETChamferAll): texts by language and string id.
    ''' </summary>
    Friend Module ErrMsgs

        ''' <summary>The language of the messages: the first (and only) one.</summary>
        Friend ReadOnly Lang As Integer = 0

        ''' <summary>
        ''' The text of the given string id in language iLang: the entry of the hidden string table,
        ''' empty in this build.
        ''' </summary>
        Friend Function gERRMSGS(ByVal iLang As Integer, ByVal lId As Integer) As String
            Return CogoTools.StringTable.GetString(lId)
        End Function

    End Module
End Namespace
