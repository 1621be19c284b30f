' Repairs the geometry of a feature class with a topology graph: ET_TopoCleanPl fixes line
' features and ET_TopoCleanPg fixes polygons. Each function first checks the feature count against
' the licence, then opens a progress dialog. It builds a graph over the dataset extent using the
' dFuzzy tolerance, reads edges from it, and passes them with updateDic to a TopologyHelper
' cleanup routine. Afterwards it invalidates the full extent on the editor display so the map
' redraws. The Finally block closes the progress dialog and releases the graph on every exit,
' including early returns and exceptions.
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem


Namespace CogoTools
Module TopologyCleanup
#Region "TopoCleanX -- 修补要素数据集中要素的几何关系"

    ''' <summary>
    ''' Returns the result of ET_TopoGetCleanPl, or False when the graph cannot be built, when the
    ''' edge dictionaries cannot be filled, or when any exception occurs.
    ''' </summary>
    Public Function ET_TopoCleanPl(ByVal pFeatureClass As IFeatureClass, ByVal dFuzzy As Double, ByVal updateDic As Dictionary(Of String, AppContext.attRulesX)) As Boolean
        Dim bInit As Boolean
        Dim bReturn As Boolean
        Dim bReturn1 As Boolean
        Dim pUID As ESRI.ArcGIS.esriSystem.UID
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTopoGraph As ITopologyGraph
        Dim pTrackCancel As ITrackCancel = Nothing
        pTopoGraph = Nothing
        pUID = New UIDClass
        Try
            ' 检查要素个数
            Dim ipolygonCount As Integer
            ipolygonCount = pFeatureClass.FeatureCount(Nothing)

            ' The size limit applies only when the licence check fails. For example, a class with
            ' 99 features proceeds, while one with 100 shows the message and returns False.
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If (ipolygonCount >= 100) Then
                    Dim msgResult As MsgBoxResult = _
                    MsgBox("图形实体数超过100个，请在编辑状态下进行修改，否则记录较多，影响系统性能！", _
                            MsgBoxStyle.OkOnly, Nothing)
                    Return False
                End If
            End If

            ' The editor supplies only its Display for invalidation here; this line version does
            ' not check the edit state.
            Dim pEditor As IEditor = EditorAccess.GetEditor()
            Dim pEnv As IEnvelope
            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pFeatureClass
            Dim pSpaRef As ISpatialReference = pGeoDataset.SpatialReference

            Dim pEdgeIds As New Dictionary(Of Integer, String)
            Dim pPolylineColl As New Dictionary(Of Integer, IPolyline)
            Dim pTypeIds As New Dictionary(Of Integer, String)
            ' The extent is tagged with the dataset's spatial reference before it defines both the
            ' graph area and the redraw area.
            pEnv = pGeoDataset.Extent
            pEnv.SpatialReference = pSpaRef

            ' 开始拓扑处理
            Dim sMessage As String
            Dim sTitle As String = "检查数据集中是否需要补点"
            sMessage = "正在修补线..."
            ' The dialog, step progressor and cancel tracker are filled by reference here and must
            ' be handed back to ET_KillProgDlg in Finally.
            bInit = ArcObjectHelpers.ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, 2, 1, sTitle, sMessage, True)

            pStepPro.Step()

            pTopoGraph = TopologyHelper.ET_GetTopoGraph(pFeatureClass, Nothing, pEnv, dFuzzy)
            If pTopoGraph Is Nothing Then
                Return False
            End If

            ' Fills the edge-id, polyline and type-id dictionaries from the graph, all keyed by
            ' integer.
            bReturn = TopologyHelper.ET_GetTopoDics(pTopoGraph, pEdgeIds, pPolylineColl, pTypeIds)

            If bReturn = True Then
                pInvalidArea = New InvalidAreaClass
                pInvalidArea.Display = pEditor.Display

                ' The cleanup works from the edge ids and polylines gathered above; its Boolean
                ' becomes this function's result.
                bReturn1 = TopologyHelper.ET_TopoGetCleanPl(pFeatureClass, pEdgeIds, pPolylineColl, updateDic) ' 补点

                ' The whole dataset extent is invalidated across all screen caches, whatever the
                ' cleanup actually changed.
                pInvalidArea.Add(pEnv)
                pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

                Return bReturn1
            Else
                Return False
            End If

        Catch ex As Exception
            ' Exceptions are swallowed without a message and reported only as False.
            Return False
        Finally
            ' Finally runs even after the early Return statements above, so the dialog is always
            ' closed and the graph released.
            bInit = ArcObjectHelpers.ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)
            ArcObjectHelpers.ET_ReleaseObject(CObj(pTopoGraph))   '  释放内存 
        End Try

    End Function


    Public Function ET_TopoCleanPg(ByVal pFeatureClass As IFeatureClass, ByVal dFuzzy As Double, ByVal iPrec As Integer, ByVal updateDic As Dictionary(Of String, AppContext.attRulesX)) As Boolean
        Dim iStep As Integer
        Dim bInit As Boolean
        Dim bReturn1 As Boolean
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTopoGraph As ITopologyGraph
        Dim pTrackCancel As ITrackCancel = Nothing
        pTopoGraph = Nothing
        Try
            Dim pApp As IApplication = AppContext.MxApplication

            ' 检查要素个数
            Dim ipolygonCount As Integer
            ipolygonCount = pFeatureClass.FeatureCount(Nothing)

            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If (ipolygonCount >= 100) Then
                    Dim msgResult As MsgBoxResult = _
                    MsgBox("图形实体数超过100个，请在编辑状态下进行修改，否则记录较多，影响系统性能！", _
                            MsgBoxStyle.OkOnly, Nothing)
                    Return False
                End If
            End If

            Dim pEditor As IEditor = EditorAccess.GetEditor()

            Dim pEnv As IEnvelope
            Dim pPolygons As Dictionary(Of Integer, IGeometryCollection)
            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pFeatureClass
            Dim pSpaRef As ISpatialReference = pGeoDataset.SpatialReference

            Dim pTypeIds As New Dictionary(Of Integer, String)
            Dim pEdgeIds As New Dictionary(Of Integer, String)
            pEnv = pGeoDataset.Extent
            pEnv.SpatialReference = pSpaRef

            ' 开始拓扑处理
            Dim pGeoColls As Dictionary(Of Integer, IGeometryCollection)
            Dim sMessage As String
            Dim sTitle As String = "检查数据集是否有重叠的面要素"
            sMessage = "正在修补面..."
            bInit = ArcObjectHelpers.ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, 2, 1, sTitle, sMessage, True)
            pStepPro.Step()
            pTopoGraph = TopologyHelper.ET_GetTopoGraph(pFeatureClass, Nothing, pEnv, dFuzzy)
            If pTopoGraph Is Nothing Then Return False

            ' Without an active edit session the function returns False silently, after a graph
            ' has already been built.
            If pEditor.EditState <> esriEditState.esriStateEditing Then Return False

            pTopoGraph = TopologyHelper.ET_GetTopoGraph(pFeatureClass, Nothing, pEnv, dFuzzy)
            If pTopoGraph Is Nothing Then Return False

            ' The dialog is hidden before edge extraction, but it is still destroyed in Finally.
            pProgDlg.HideDialog()

            ' iStep records the stage reached and is shown in the error message. For example, a
            ' failure inside ET_TopoGetCleanPg reports 51.
            iStep = 4
            pGeoColls = TopologyHelper.ET_GetPolygonEdges(pTopoGraph)
            If pGeoColls Is Nothing Then Return False

            ' Rebuilds polygon geometry collections from the graph's edge collections against the
            ' feature class.
            pPolygons = TopologyHelper.ET_PolygonsFromEdges(pGeoColls, pFeatureClass)
            iStep = 5
            If pPolygons IsNot Nothing Then
                ' 开始处理无效区域
                pInvalidArea = New InvalidAreaClass
                pInvalidArea.Display = pEditor.Display

                iStep = 51
                ' The polygons are cleaned and written back using updateDic; the Boolean result is
                ' returned after the redraw.
                bReturn1 = TopologyHelper.ET_TopoGetCleanPg(pFeatureClass, pPolygons, updateDic)
                iStep = 52
                pInvalidArea.Add(pEnv)
                pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

                Return bReturn1
            Else
                ' A Nothing polygon set is reported to the user as having no crossings, yet it
                ' returns False just like a failure.
                Dim msgResult As MsgBoxResult = MsgBox("面域中没有交叉情况！", MsgBoxStyle.OkOnly, Nothing)
                Return False
            End If

        Catch ex As Exception
            ' Err.Description carries the exception text, and the stage number from iStep is
            ' appended to it.
            Dim msgResult As MsgBoxResult = MsgBox(Err.Description & "发生于 " & CStr(iStep), MsgBoxStyle.OkOnly, Nothing)
            Return False
        Finally
            bInit = ArcObjectHelpers.ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)
            ArcObjectHelpers.ET_ReleaseObject(CObj(pTopoGraph))   '  释放内存 
        End Try
    End Function


#End Region

End Module
End Namespace
