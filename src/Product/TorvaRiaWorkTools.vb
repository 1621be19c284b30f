Namespace TorvaRiaWorkTools
    ''' <summary>
    ''' Names of the TorvaRia work-tools library (not part of this build) used by the fillet tool:
    ''' command texts looked up by string id, and the layer-kind and shape-field filters it hands
    ''' to LayerUtilities.
    ''' </summary>
    Friend Module basRenveTia

        ''' <summary>
        ''' The command text (category, caption, message, undo name ...) of the given string id: the
        ''' entry of the hidden string table, empty in this build.
        ''' </summary>
        Friend Function ET_GetCommandText(ByVal lId As Integer) As String
            Return CogoTools.StringTable.GetString(lId)
        End Function

        ''' <summary>The command name of the given string id, from the same table.</summary>
        Friend Function ET_GetCommandName(ByVal lId As Integer) As String
            Return CogoTools.StringTable.GetString(lId)
        End Function

        ''' <summary>
        ''' The layer kinds the fillet tool edits, as LayerUtilities.IsValidEditLayer takes them.
        ''' Empty: every kind passes.
        ''' </summary>
        Friend Const ET_Copyright As String = ""

        ''' <summary>
        ''' The shape field the fillet searches use. Empty: the class's own shape field.
        ''' </summary>
        Friend Const ET_SQLNodes As String = ""

    End Module
End Namespace
