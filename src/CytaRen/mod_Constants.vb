Namespace CytaRen
    ''' <summary>
    ''' Constants of the split-polygon-by-area tool (ETSplitPolygonByArea). Category, caption,
    ''' message and tooltip belong to the hidden strings, which this build does not ship, so they
    ''' are empty like them.
    ''' </summary>
    Friend Module mod_Constants

        Friend Const TOOL_CATEGORY_M As String = ""
        Friend Const CytaRen_SplitPolygonByArea_CAPTION As String = ""
        Friend Const CytaRen_SplitPolygonByArea_MESSAGE As String = ""
        Friend Const CytaRen_SplitPolygonByArea_TOOLTIP As String = ""

        ''' <summary>
        ''' The layer kinds the tool edits, as LayerUtilities.IsValidEditLayer takes them. Empty:
        ''' every kind passes.
        ''' </summary>
        Friend Const EXTENSION_Name As String = ""

    End Module
End Namespace
