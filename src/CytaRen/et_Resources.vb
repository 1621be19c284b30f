Namespace CytaRen
    ''' <summary>
    ''' Resources of the split-at-vertex tool (ETSplitVertex). Category, caption, message, tooltip
    ''' and undo-operation name belong to the hidden strings, which this build does not ship, so
    ''' they are empty like them.
    ''' </summary>
    Friend Module et_Resources

        ''' <summary>The registry key of a COM class, formatted with its CLSID.</summary>
        Friend Const ET_RENSTR As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"

        Friend Const ET_GEOTOOLS As String = ""
        Friend Const ET_SPLITVERTICES_CAP As String = ""
        Friend Const ET_SPLITVERTICES_MES As String = ""
        Friend Const ET_SPLITVERTICES_TIP As String = ""
        Friend Const ET_SPLITVERTICES_STOP As String = ""

        ''' <summary>The command name (unique id, not localised).</summary>
        Friend Const ET_SPLITVERTICES_NAME As String = "CytaRen_ETSplitVertex"

        ''' <summary>
        ''' The layer kinds the tool edits, as LayerUtilities.IsValidEditLayer takes them. Empty:
        ''' every kind passes.
        ''' </summary>
        Friend Const ET_SPLITVERTICES As String = ""

        ''' <summary>
        ''' The split option handed to PolylineSplitter.ET_SplitInPoint2, which compares it with its
        ''' hidden option strings; empty like them.
        ''' </summary>
        Friend Const SPLIT_LINE_AT_VERTEX As String = ""

        ''' <summary>
        ''' The refresh states: a fresh tool holds no state, which is ET_REFRESH, so the first draw
        ''' refreshes the view once and then switches to ET_PENDING.
        ''' </summary>
        Friend Const ET_REFRESH As String = ""
        Friend Const ET_PENDING As String = "Pending"

    End Module
End Namespace
