Namespace CytaRen
    ''' <summary>
    ''' Global names of the product's main library that the donut tool (ETDrawCircleDonut) imports.
    ''' Category, captions, messages and undo-operation names belong to the hidden strings, which
    ''' this build does not ship, so they are empty like them.
    ''' </summary>
    Friend Module GlobalFunctions

        Friend Const glApp As String = ""
        Friend Const glETDrawCircle As String = ""
        Friend Const glETDrawCircleMessage As String = ""
        Friend Const glETDrawCircleToolTip As String = ""
        Friend Const glInvalidNumChar As String = ""
        Friend Const glComplexEnviromentError As String = ""
        Friend Const GTEERadiusNeedamt As String = ""
        Friend Const GTEECordiantesNeed As String = ""
        Friend Const glError As String = ""

        ''' <summary>Prefix of the command names (m_name) of the product's tools.</summary>
        Friend Const glEDPrefix As String = "CytaRen_"

        ''' <summary>The registry key of a COM class, formatted with its CLSID.</summary>
        Friend Const glKeyFormat As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"

        ''' <summary>
        ''' The layer kinds the donut tool edits (lines, or points/annotation), as
        ''' LayerUtilities.IsValidEditLayer takes them. Empty: every kind passes.
        ''' </summary>
        Friend Const GT_LAYERS As String = ""
        Friend Const glAnno_point As String = ""

        ''' <summary>The shape field of the donut search. Empty: the class's own shape field.</summary>
        Friend Const glCartoICat As String = ""

        ''' <summary>The value type of a prompt box that takes its text as typed (no type).</summary>
        Friend Const glNull As String = ""

        ''' <summary>
        ''' The polygon actions of the Pl_PolygonAction setting. The setting's default, "Add", is the
        ''' boundary action, which the donut tool also reports when the setting matches none.
        ''' </summary>
        Friend Const glPl_PolygonBoundary As String = "Add"
        Friend Const glPl_PolygonArea As String = "PolygonArea"
        Friend Const glPl_Polygon_1to1 As String = "Polygon_1to1"
        Friend Const glPl_Polygon_2to2 As String = "Polygon_2to2"
        Friend Const glPl_Polygon_2to1 As String = "Polygon_2to1"

    End Module

    ''' <summary>
    ''' Names of the product's geo-function library that the clean-overlaps tool and command
    ''' import.
    ''' </summary>
    Friend Module ET_GeoFunctionTools

        ''' <summary>
        ''' The layer kinds the clean-overlaps tools edit, as LayerUtilities.IsValidEditLayer takes
        ''' them. Empty: every kind passes.
        ''' </summary>
        Friend Const g_CSTR_Authorisation As String = ""

    End Module

    ''' <summary>
    ''' Names of the product's engine library that the T-spline tool (ETSmoothTSpline) imports.
    ''' Error-message labels, prompt captions, messages and undo-operation names belong to the
    ''' hidden strings, which this build does not ship, so they are empty like them.
    ''' </summary>
    Friend Module ETGlobalsLink

        Friend Const ENG_ErrorText As String = ""
        Friend Const ENG_ErrorDesc As String = ""
        Friend Const ENG_ErrorSub As String = ""
        Friend Const ENG_GeneratorTSDesc As String = ""
        Friend Const ENG_GeneratorTSMaxNum As String = ""
        Friend Const ENG_GeneratorTSMinNum As String = ""
        Friend Const ENG_NOvalidinput As String = ""

        ''' <summary>The shape field of the smoothing search. Empty: the class's own shape field.</summary>
        Friend Const ENG_GeneratorFLSearchPattern As String = ""

        ''' <summary>
        ''' The fields the smoothing cursor reads (empty: all fields), also handed to
        ''' PolylineOperations.ET_SmoothRun as the curve type, which, like the other smoothing
        ''' tools' hidden curve-type strings, is empty in this build.
        ''' </summary>
        Friend Const ENG_LC_asjmap As String = ""

    End Module
End Namespace
