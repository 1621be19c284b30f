Namespace ETGTCommonApp
    ''' <summary>
    ''' Routines that the product's common library (not part of this build) gives the tools that
    ''' import ETGTCommonApp.ETCommon.
    ''' </summary>
    Friend Module ETCommon

        ''' <summary>
        ''' The licence gate of the tools of this library: True when the licence grants the check
        ''' values, that is when the weighted sum of the IntTableA entries that
        ''' CogoTools.StringTables.Initialize fills is 28, as every other OnCreate tests. lCode names
        ''' the product feature asked for; the one licence answers for every feature.
        ''' </summary>
        Friend Function Licence_ET_GT(ByVal lCode As Integer) As Boolean
            CogoTools.StringTables.Initialize()
            Dim checkValue As Integer = (2 * CogoTools.StringTables.IntTableA(5)) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + (2 * CogoTools.StringTables.IntTableA(8))
            Return checkValue = 28
        End Function

    End Module

    ''' <summary>
    ''' Constants of the product's common library used by the tools that import ETGTCommonApp or
    ''' ETGTCommonApp.ETConstants. Category texts belong to the hidden strings, which this build
    ''' does not ship, so they are empty like them.
    ''' </summary>
    Friend Module ETConstants

        ''' <summary>The registry key of a COM class, formatted with its CLSID.</summary>
        Friend Const gcs_ComCatIdMxCommand As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"

        ''' <summary>Command category text.</summary>
        Friend Const gc_CommandMenuName_GE As String = ""

        ''' <summary>
        ''' The layer kinds the densify-by-angle tool edits, as LayerUtilities.IsValidEditLayer takes
        ''' them. Empty: every kind passes.
        ''' </summary>
        Friend Const Const_edit_layername As String = ""

        ''' <summary>
        ''' The two box-selection modes of the quick delete tool, passed to the LayerUtilities searches
        ''' in place of the shape field (no class has a field of either name, so both search the
        ''' class's shape field): the left button's EINSCHLI takes what the box meets, the other
        ''' buttons' INDEM only what lies within the box.
        ''' </summary>
        Friend Const Shape_Element_EINSCHLI As String = "EINSCHLI"
        Friend Const Shape_Element_INDEM As String = "INDEM"

        ''' <summary>The fields the quick delete cursor reads. Empty: all fields.</summary>
        Friend Const PF_FeatureCursor As String = ""

        ''' <summary>
        ''' The geometry type name of point classes, as LayerUtilities.GetGeometryTypeName returns
        ''' it, and the type code handed on for every other class.
        ''' </summary>
        Friend Const pntTypeC As String = "esriGeometryPoint"
        Friend Const fTypeC As String = "Feature"

    End Module

    ''' <summary>
    ''' Global names of the product's common library used by the flip tools. The category text
    ''' belongs to the hidden strings and is empty like them.
    ''' </summary>
    Friend Module ETGlobal

        ''' <summary>Command category text.</summary>
        Friend Const c_ET As String = ""

    End Module
End Namespace
