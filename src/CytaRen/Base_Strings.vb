Namespace CytaRen
    ''' <summary>
    ''' Base texts of the Bezier smoothing tool (ETSmoothBezier): category, caption, message,
    ''' tooltip, command name and the parts of its error message. The texts belong to the hidden
    ''' strings, which this build does not ship, so they are empty like them; only the line break
    ''' between the parts of an error message is kept.
    ''' </summary>
    Friend Module Base_Strings

        Friend Const Tool_Map_Editor_Category As String = ""
        Friend Const Tool_ETMakeParallelCurve_Caption As String = ""
        Friend Const Tool_ETMakeParallelCurve_Message As String = ""
        Friend Const Tool_ETMakeParallelCurve_ToolTip As String = ""

        ''' <summary>Command name and undo-operation name.</summary>
        Friend Const Commands_ETSmoothBezier_Name As String = ""

        ''' <summary>The start and end of an error message, and the break between its parts.</summary>
        Friend Const Err_Msg_Start As String = ""
        Friend Const Err_Msg_End As String = ""
        Friend Const Err_Msg_NxtLn As String = vbCrLf

    End Module
End Namespace
