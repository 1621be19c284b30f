Namespace CogoTools
    ''' <summary>
    ''' Texts of the topology routines (TopologyHelper): messages by string id, progress-message
    ''' fragments and the separator of the edge-number lists.
    ''' </summary>
    Friend Module ET_Globals

        ''' <summary>
        ''' Separates the edge numbers in the per-feature lists ("3,7"), so Split can take them apart.
        ''' </summary>
        Friend ReadOnly sep As String = ","

        ' Progress-message fragments and the dialog label. Their text belongs to the hidden string
        ' table, which this build does not ship, so they are empty like every entry of it.
        Friend ReadOnly eventStr_4 As String = String.Empty
        Friend ReadOnly eventStr_10 As String = String.Empty
        Friend ReadOnly eventStr_11 As String = String.Empty
        Friend ReadOnly eventStr_12 As String = String.Empty
        Friend ReadOnly eventStr_13 As String = String.Empty
        Friend ReadOnly Label_1 As String = String.Empty

        ''' <summary>
        ''' Message text number id of the hidden string table: what StringTable.GetString returns for
        ''' it, which is String.Empty in this build.
        ''' </summary>
        Friend Function Translate(ByVal id As Integer) As String
            Return StringTable.GetString(id)
        End Function

    End Module
End Namespace
