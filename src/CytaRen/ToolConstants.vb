Namespace CytaRen
    ''' <summary>
    ''' Constants of the larger program that single tools use without naming their module, grouped
    ''' by the tool that uses them. Categories, captions, messages, tooltips, prompt labels,
    ''' error-message labels and undo-operation names belong to the hidden strings, which this build
    ''' does not ship, so they are empty like them. Layer-kind, shape-field and sub-field filters
    ''' handed to LayerUtilities are empty, which filters nothing.
    ''' </summary>
    Friend Module ToolConstants

        ' ---- shared by ETDensifyCommand and ETDrawArrows ----

        ''' <summary>The registry key of a COM class, formatted with its CLSID.</summary>
        Friend Const KeyMemo As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"
        Friend Const CRLF As String = vbCrLf
        Friend Const ETG_CAPTION_CATEGORY As String = ""
        Friend Const ERROR01 As String = ""
        Friend Const ERROR02 As String = ""
        Friend Const ERROR03 As String = ""

        ' ---- ETDensifyCommand ----

        Friend Const ETG_CAPTION_DENS As String = ""
        Friend Const ETG_CAPTION_DENS_TOL1 As String = ""
        Friend Const ETG_CAPTION_DENS_TOL2 As String = ""
        Friend Const ETG_CAPTION_DENSERR As String = ""
        Friend Const ETG_CAPTION_DENSERR01 As String = ""
        Friend Const ETG_CAPTION_DENSID As String = ""
        ''' <summary>The separator InputDialog2 puts between its two values.</summary>
        Friend Const ETGEO_DELIMITER As String = "/"

        ' ---- ETDrawArrows ----

        Friend Const ETG_CAPTION_ARROWS As String = ""
        ''' <summary>
        ''' The ArrowsLocation setting that puts the arrow at the end of the last segment (ratio 1);
        ''' the setting's default, "Middle of last segment", gives 0.5.
        ''' </summary>
        Friend Const ETG_CAPTION_ARROWSLOC01 As String = "End of last segment"
        ''' <summary>
        ''' The search mode of GeometryChecks.ET_ArrowPoints: the one the other GeometryChecks
        ''' callers pass (hidden string 17033, empty), the current extent with the MaxArrows limit.
        ''' </summary>
        Friend Const LayerFindID01 As String = ""

        ' ---- ETChamferAll ----

        Friend Const ETExtName As String = ""
        Friend Const ETExtNameEdit As String = ""

        ' ---- ETDensify ----

        Friend Const ET_UnitsIDArray0 As String = ""
        Friend Const ET_VertexLocation0 As String = ""
        ''' <summary>The value type of the two tolerance boxes: a number (not the text type).</summary>
        Friend Const ET_TrueArray As String = "Double"
        ''' <summary>The separator InputDialog2 puts between its two values.</summary>
        Friend Const ETFieldDelimiter As String = "/"
        Friend Const ET_TypeErrorTxt As String = ""
        Friend Const ET_PositiveValueTxt As String = ""
        Friend Const mzSelectionBuffer As String = ""
        Friend Const mzOID As String = ""
        ''' <summary>
        ''' The densify kind handed to PolylineOperations.ET_Densify: the one that densifies by
        ''' segment length and deviation, its hidden string str22755, empty like it.
        ''' </summary>
        Friend Const mzLayerName As String = ""
        Friend Const ET_Densification As String = ""

        ' ---- ETDrawPolygonA ----

        Friend Const ET_AnnotationClassName As String = ""
        Friend Const c_ET_AnnotationField As String = ""
        ''' <summary>The refresh request the after-draw handler answers once.</summary>
        Friend Const c_ET_ActiveViewRefresh As String = "ActiveViewRefresh"
        ''' <summary>The text shown in the attribute grid for a null value: empty.</summary>
        Friend Const c_ET_Null As String = ""

        ' ---- ETDrawSpline ----

        Friend Const msg_catalog_string As String = ""
        Friend Const spline_draw_cap As String = ""
        Friend Const spline_draw_tt As String = ""
        Friend Const AUT_EDITOR As String = ""
        Friend Const AUT_EDITOR_ADVANCED As String = ""
        Friend Const ebCrLf As String = vbCrLf
        ''' <summary>The separator InputDialog2 puts between its two values.</summary>
        Friend Const ebListDelim As String = "/"
        ''' <summary>
        ''' The Pl_PolylineAction setting that appends to the line, the setting's default "Add"
        ''' (next to "New" and "Append").
        ''' </summary>
        Friend Const spline_tr As String = "Add"

        ' ---- ETDrawVertices: the VertexMarker setting (default "Square") ----

        Friend Const c_CrossVertexMarker As String = "Cross"
        Friend Const c_SquareVertexMarker As String = "Square"
        Friend Const c_X_VerteMarker As String = "X"
        Friend Const c_DiamondVertexMarker As String = "Diamond"

        ' ---- ETGraphicsToShapes ----

        Friend Const g_gWorkspaceConnDirList As String = ""
        Friend Const g_gCadWorkspaceConnDirList As String = ""
        Friend Const g_gDWGCadWorkspaceConnDirList As String = ""

        ' ---- ETSmoothBezier ----

        Friend Const sCross_Section_Pts As String = ""
        ''' <summary>The separator RangePromptForm puts between its two values.</summary>
        Friend Const ET_SP As String = "|"

        ' ---- ETSmoothBezierCommand ----

        Friend Const c_sCategory As String = ""
        ''' <summary>
        ''' Command name, prompt caption, undo-operation name and layer kinds; also handed to
        ''' PolylineOperations.ET_SmoothRun as the curve type, which, like the other smoothing
        ''' tools' hidden curve-type strings, is empty.
        ''' </summary>
        Friend Const c_sToolBookSmoothBezier As String = ""

        ' ---- ETSplitPoint ----

        Friend Const cRenveTia3 As String = ""
        Friend Const cETSplitPts As String = ""
        Friend Const cETSplitPtMsg As String = ""
        Friend Const cETSplitPtTip As String = ""
        ''' <summary>The command name (unique id, not localised).</summary>
        Friend Const cETSplitPtName As String = "CytaRen_ETSplitPoint"
        Friend Const cGeorecordStay As String = ""
        Friend Const cFNFID As String = ""
        Friend Const cSplitPt As String = ""

        ' ---- ETSplitPolygonByArea ----

        ''' <summary>The registry key of a COM class, formatted with its CLSID.</summary>
        Friend Const sCOM_REGISTER_KEY As String = "HKEY_CLASSES_ROOT\CLSID\{{{0}}}"
        Friend Const EXTENSION_Editor_UID As String = ""
        ''' <summary>
        ''' The start sides handed to ChamferTools.ET_FindSplitAreaLine by the left, right and bottom
        ''' options (the top option also takes NR_FLD_DEM_MaxElev_N).
        ''' </summary>
        Friend Const NR_FLD_VirtNumpke_N As String = "Start West"
        Friend Const NR_FLD_DEM_MaxElev_N As String = "Start East"
        Friend Const NR_FLD_DEM_MinElev_N As String = "Start Nth"

        ' ---- s_regular, s_spline, selBox, selCircle: a bar and commands of the ETEditorTools add-in,
        ' which is not part of this build, so the host finds none of them ----

        Friend Const CUSTOM_MENU As String = "ETEditorTools_CreateBuild.CustomMenu"
        Friend Const TOOLBAR_ET_UID_HorizonalSelectionFeedback As String = "ETEditorTools_CreateBuild.HorizonalSelectionFeedback"
        Friend Const TOOLBAR_ET_UID_SetVertSplineStep As String = "ETEditorTools_CreateBuild.SetVertSplineStep"
        Friend Const TOOLBAR_ET_UID_HorizontalRegularCoudedLine1 As String = "ETEditorTools_CreateBuild.HorizontalRegularCoudedLine1"
        Friend Const TOOLBAR_ET_UID_HorizonalSpline2 As String = "ETEditorTools_CreateBuild.HorizonalSpline2"
        Friend Const TOOLBAR_ET_UID_HorizonalSpline3 As String = "ETEditorTools_CreateBuild.HorizonalSpline3"
        Friend Const TOOLBAR_ET_UID_HorizonalSpline4 As String = "ETEditorTools_CreateBuild.HorizonalSpline4"
        Friend Const TOOLBAR_ET_UID_HorizonalSpline5 As String = "ETEditorTools_CreateBuild.HorizonalSpline5"
        Friend Const TOOLBAR_ET_UID_SetHorSplineStep As String = "ETEditorTools_CreateBuild.SetHorSplineStep"
        Friend Const TOOLBAR_ET_UID_SetHor2SplineStep As String = "ETEditorTools_CreateBuild.SetHor2SplineStep"
        Friend Const TOOLBAR_ET_UID_SelectCircle As String = "ETEditorTools_CreateBuild.SelectCircle"
        Friend Const TOOLBAR_ET_UID_SelectBox As String = "ETEditorTools_CreateBuild.SelectBox"
        Friend Const TOOLBAR_ET_UID_SelectFreeHand As String = "ETEditorTools_CreateBuild.SelectFreeHand"
        Friend Const TOOLBAR_ET_UID_SelectQuadrilateral As String = "ETEditorTools_CreateBuild.SelectQuadrilateral"

    End Module
End Namespace
