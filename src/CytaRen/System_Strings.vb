Namespace CytaRen
    ''' <summary>
    ''' System texts of the Bezier smoothing tool (ETSmoothBezier): its registry key, the texts of
    ''' its smoothness prompt and messages, the filters it hands to LayerUtilities and the states
    ''' of its one refresh after drawing. Prompt texts and messages belong to the hidden strings,
    ''' which this build does not ship, so they are empty like them.
    ''' </summary>
    Friend Module System_Strings

        ''' <summary>The registry key of a COM class, formatted with its CLSID.</summary>
        Friend Const CLSID_KEY As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"

        ''' <summary>
        ''' The prompt caption, also handed to PolylineOperations.ET_SmoothRun as the curve type,
        ''' which, like the other smoothing tools' hidden curve-type strings, is empty.
        ''' </summary>
        Friend Const CS_Parallel_Interval_Caption As String = ""
        Friend Const CS_Parallel_ProfileLineHelp As String = ""
        Friend Const CS_Parallel_ProfileLineDef As String = ""

        ''' <summary>Name shown in the error messages, and message texts.</summary>
        Friend Const Commands_ETContourSm_Name As String = ""
        Friend Const Err_Msg_InvalidRefVal As String = ""
        Friend Const Err_TryAgain As String = ""

        ''' <summary>The shape field of the smoothing search. Empty: the class's own shape field.</summary>
        Friend Const FL_Longest As String = ""

        ''' <summary>The fields the smoothing cursor reads. Empty: all fields.</summary>
        Friend Const AddLower As String = ""

        ''' <summary>
        ''' The refresh states: a fresh tool holds no state, which is Param_NoDisplay, so the first
        ''' draw refreshes the view once and then switches to Param_AddDisplay.
        ''' </summary>
        Friend Const Param_NoDisplay As String = ""
        Friend Const Param_AddDisplay As String = "AddDisplay"

    End Module
End Namespace
