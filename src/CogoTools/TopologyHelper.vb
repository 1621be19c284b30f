Imports System.Windows.Forms
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog

Namespace CogoTools
''' <summary>
''' Planarizes line and polygon feature classes through the ArcMap topology extension. Every pass
''' shows a cancellable progress dialog and returns False or Nothing when it is cancelled or fails.
''' </summary>
Friend Module TopologyHelper

    ''' <summary>
    ''' Builds a topology graph over pEnv from one or two feature classes, clustered at dFuzzy.
    ''' Returns Nothing when the topology extension is not loaded or the build fails.
    ''' </summary>
    Public Function ET_GetTopoGraph(ByVal pFC1 As IFeatureClass, ByVal pFC2 As IFeatureClass, ByVal pEnv As IEnvelope, ByVal dFuzzy As Double) As ITopologyGraph

        Try

            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            Dim pUID As New UID
            pUID.Value = "esriEditorExt.TopologyExtension"

            Dim pTopoExt As ITopologyExtension = CType(pApp.FindExtensionByCLSID(pUID), ITopologyExtension)
            ' No message is shown here, so callers must test the result for Nothing.
            If pTopoExt Is Nothing Then
                ET_GetTopoGraph = Nothing
                Exit Function
            End If

            'set up the topology provider and add layers to the topology
            Dim pPrvEdit As IMapTopology = pTopoExt.MapTopology
            ' The map topology is shared, so classes left from an earlier run are cleared first;
            ' otherwise their edges would join this graph.
            pPrvEdit.ClearClasses()

            pPrvEdit.AddClass(pFC1)

            ' The second class is optional; pass Nothing to build from pFC1 alone.
            If Not pFC2 Is Nothing Then
                pPrvEdit.AddClass(pFC2)
            End If

            'set the fuzzy tolerance
            pPrvEdit.ClusterTolerance = dFuzzy

            'build the topoGraph
            Dim pTopoGraph As ITopologyGraph
            ' The graph only holds features that fall within pEnv.
            pTopoGraph = pPrvEdit.Cache
            pTopoGraph.Build(pEnv, False)

            ET_GetTopoGraph = pTopoGraph

        Catch ex As Exception

            ' On failure a message is shown and Nothing is returned in place of the exception.
            Dim msg1 As MsgBoxResult = MsgBox(Err.Description & ET_Globals.Translate(824), MsgBoxStyle.OkOnly)
            ET_GetTopoGraph = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Numbers the graph edges from 1 in enumeration order. plDic maps number to edge geometry,
    ''' idDic maps each edge's first parent FID to its edge numbers, and dupDic collects the numbers
    ''' for every later parent. plDic must not already hold these numbers, or Add throws. dupDic may
    ''' be Nothing.
    ''' </summary>
    Public Function ET_GetTopoDics(ByVal pTopoGraph As ITopologyGraph, ByRef idDic As Dictionary(Of Integer, String), _
                                   ByRef plDic As Dictionary(Of Integer, IPolyline), ByRef dupDic As Dictionary(Of Integer, String)) As Boolean

        'purpose: determinate line segments associated with polygons
        'output: dictionary per featureID listing the segments associated
        'output: dictionary per segmentID holding a pointer to the segment
        '        for use in updating polygons
        '        for paranoid sake we check each line for degnerate segments
        Dim bRes, bCont As Boolean
        Dim pFtr As IFeature
        Dim pPolyline As IPolyline
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pProgDlg As IProgressDialog2 = Nothing

        Try
            'get a count of all edges from the topology
            Dim pTopoEdge As ITopologyEdge
            Dim pEnumEdge As IEnumTopologyEdge
            pEnumEdge = pTopoGraph.Edges
            ' Count is read before Next fetches the first edge. An empty graph is reported and
            ' returns False before any dialog opens.
            Dim lTotal As Integer = pEnumEdge.Count
            pTopoEdge = pEnumEdge.Next
            If lTotal = 0 Then
                Dim msg1 As MsgBoxResult = MsgBox(ET_Globals.Translate(828))
                ET_GetTopoDics = False
                Exit Function
            End If

            'set up the progress dialog
            Dim Label As String = ET_Globals.Translate(903)
            Dim msg As String = ET_Globals.Translate(831)
            bCont = ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, lTotal, 1, Label, msg, True)

            Dim lIdx As Integer
            Dim pPolySegs As IEnumTopologyParent
            Dim pTopoParent As ESRI.ArcGIS.Geodatabase.esriTopologyParent

            'data for each polygon
            Dim pFC As IFeatureClass
            Dim lFID, i As Integer

            lIdx = 1
            While Not (pTopoEdge Is Nothing)
                pStepPro.Message = lIdx & ET_Globals.eventStr_4 & lTotal & ET_Globals.Translate(902)
                bCont = pTrackCancel.Continue
                pStepPro.Step()

                If Not bCont Then Exit While

                pPolyline = pTopoEdge.Geometry

                'add IPolyline pointer to line segment dictionary
                pPolySegs = pTopoEdge.Parents

                ' Empty or zero-length edges are skipped along with their parents, but lIdx still
                ' advances. Numbers stay tied to enumeration position, so idDic never points to a
                ' skipped number and plDic has gaps.
                If pPolyline.IsEmpty Or pPolyline.Length = 0 Then
                    GoTo HARD_ERROR
                End If

                plDic.Add(lIdx, pPolyline)

                For i = 1 To pPolySegs.Count
                    pTopoParent = pPolySegs.Next
                    pFC = pTopoParent.m_pFC
                    lFID = pTopoParent.m_FID

                    'for performance we want all of the line segments reference numbers in one string within
                    '  the dictionary per unique feature ID
                    If i = 1 Then
                        If idDic.ContainsKey(lFID) Then
                            idDic(lFID) = idDic(lFID) + ET_Globals.sep & lIdx.ToString
                        Else
                            idDic.Add(lFID, lIdx.ToString)
                        End If
                    Else
                        'check once more for degenerate polygons
                        'dup feature is a dictionary of degenerate polygons containing comma seperated dupeOID's
                        If Not dupDic Is Nothing Then
                            If dupDic.ContainsKey(lFID) Then
                                dupDic(lFID) = dupDic(lFID) + ET_Globals.sep & lIdx.ToString
                            Else
                                dupDic.Add(lFID, lIdx.ToString)
                            End If
                        End If
                    End If
                Next

HARD_ERROR:
                'go to the next line and increment the ID
                pTopoEdge = pEnumEdge.Next
                lIdx = lIdx + 1
            End While

            ' After a cancel the dictionaries stay partly filled, and the caller only sees False.
            If bCont = False Then
                ET_GetTopoDics = False
                Exit Function
            End If

            ET_GetTopoDics = True

        Catch ex As Exception

            Dim msg1 As MsgBoxResult = MsgBox(Err.Description & ET_Globals.Translate(825), MsgBoxStyle.OkOnly)
            ET_GetTopoDics = False

        Finally
            ' Runs on every exit, including the early return for an empty graph where the dialog
            ' was never opened.
            bCont = ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)
        End Try

    End Function

    ''' <summary>
    ''' Replaces each line feature that has an idDic entry with one new feature per referenced edge
    ''' in plDic. Attributes are handled by ET_InsertFeature and updateDic, and the original is then
    ''' deleted.
    ''' </summary>
    Public Function ET_TopoGetCleanPl(ByVal pInFeatureClass As IFeatureClass, _
                                      ByVal idDic As Dictionary(Of Integer, String), _
                                      ByVal plDic As Dictionary(Of Integer, IPolyline), _
                                      ByVal updateDic As Dictionary(Of String, AppContext.attRulesX)) As Boolean


        Dim bRes, bCont As Boolean
        Dim pFtr As IFeature
        Dim pGeom As IPolyline
        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pFtrCur As IFeatureCursor = Nothing
        Dim pFtrBuf As IFeatureBuffer = Nothing
        Dim pInsFtrCur As IFeatureCursor = Nothing

        Try

            Dim pGeoDs As IGeoDataset = pInFeatureClass
            Dim pInSpRef As ISpatialReference = pGeoDs.SpatialReference

            Dim lTotal As Integer = pInFeatureClass.FeatureCount(Nothing)

            Dim pLine As IPolyline
            Dim lOid As Integer

            If lTotal = 0 Then
                Dim msg1 As MsgBoxResult = MsgBox(ET_Globals.Translate(826))
                ET_TopoGetCleanPl = False
                Exit Function
            End If

            bCont = ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, lTotal, 1, ET_Globals.Translate(903), ET_Globals.eventStr_10, True)

            ' A non-recycling cursor gives each feature its own object, which is needed because
            ' the feature is deleted while the search continues.
            pFtrCur = pInFeatureClass.Search(Nothing, False)

            pFtr = pFtrCur.NextFeature
            ' The insert cursor is opened with buffering, so new rows are buffered by the cursor
            ' rather than written one by one.
            pInsFtrCur = pInFeatureClass.Insert(True)
            pFtrBuf = pInFeatureClass.CreateFeatureBuffer()

            Dim lIdx As Integer = 0
            Dim iErrorID As Integer = 1
            Dim sIDs() As String
            While Not pFtr Is Nothing

                pStepPro.Message = lIdx & ET_Globals.eventStr_4 & lTotal & ET_Globals.eventStr_11
                bCont = pTrackCancel.Continue
                pStepPro.Step()

                If bCont = False Then Exit While

                ' Features with a null or empty shape are left untouched.
                If pFtr.Shape Is Nothing Then GoTo HARD_ERROR

                pLine = pFtr.Shape

                If pLine.IsEmpty Then GoTo HARD_ERROR
                lOid = pFtr.OID

                iErrorID = 11

                'the original feature has one or more reference lines in plDic
                If idDic.ContainsKey(lOid) Then

                    iErrorID = 12
                    Dim sTmp As String = idDic(lOid)
                    ' For example, "3" & sep & "7" splits into {"3", "7"}. Each string is
                    ' converted to the Integer key for the plDic lookup.
                    sIDs = Split(sTmp, ET_Globals.sep)

                    iErrorID = 13
                    Dim i As Integer
                    For i = 0 To UBound(sIDs)

                        iErrorID = 14
                        ' A number missing from plDic produces no piece.
                        If plDic.ContainsKey(sIDs(i)) Then

                            iErrorID = 15
                            pGeom = plDic.Item(sIDs(i))

                            'make a new feature out of the planarized geometry and delete the original
                            iErrorID = 16
                            bRes = ET_InsertFeature(pInsFtrCur, pFtrBuf, pFtr, pGeom, updateDic)

                        End If

                    Next i
                    ' Deletion follows all inserts for this feature. It runs whenever the feature
                    ' is in idDic, even if none of its numbers were found in plDic.
                    pFtr.Delete()
                End If

HARD_ERROR:
                'goto the next feature
                pFtr = pFtrCur.NextFeature

                'increment the progress bar
                lIdx = lIdx + 1
            End While

            If bCont = False Then
                ET_TopoGetCleanPl = False
                Exit Function
            End If

            ET_TopoGetCleanPl = True

        Catch ex As Exception

            Dim msg1 As MsgBoxResult = MsgBox(Err.Description & ET_Globals.Translate(827), MsgBoxStyle.OkOnly)
            ET_TopoGetCleanPl = False

        Finally
            ' The buffer and insert cursor are released before the search cursor on every exit
            ' path.
            ET_ReleaseObject(pFtrBuf)
            ET_ReleaseObject(pInsFtrCur)
            ET_ReleaseObject(pFtrCur)
            bCont = ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)
        End Try
    End Function

    ''' <summary>
    ''' For every polygon FID on either side of an edge, collects its edges into a geometry bag.
    ''' Edges are numbered from 1 in enumeration order, the same way as in ET_GetTopoDics. Returns
    ''' Nothing on an empty graph, on cancel, or on error.
    ''' </summary>
    Public Function ET_GetPolygonEdges(ByVal pTopoGraph As ITopologyGraph) As Dictionary(Of Integer, IGeometryCollection)

        'purpose: determinate line segments associated with polygons
        'output: dictionary of 'to be update' polygons per featureID holding a pointer to a geometry collection
        '        of the segments that defines the polygon.
        '        for paranoid sake we check each line for degnerate segments

        Dim bRes, bCont As Boolean
        Dim pFtr As IFeature

        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pProgDlg As IProgressDialog2 = Nothing

        Try

            Dim pPgPlDic As New Dictionary(Of Integer, IGeometryCollection)
            Dim pPgGeomColl As IGeometryCollection

            'get a count of all edges from the topology
            Dim pEnumEdge As IEnumTopologyEdge
            Dim pTopoEdge As ITopologyEdge

            ' Edge numbers already added per FID, so one edge is never added twice to the same
            ' bag, for example when a polygon lies on both its left and right side.
            Dim pLineListPerPgDic As New Dictionary(Of Integer, List(Of Integer))
            pEnumEdge = pTopoGraph.Edges

            Dim lTotal As Integer = pEnumEdge.Count
            pTopoEdge = pEnumEdge.Next
            If lTotal = 0 Then
                Dim msg1 As MsgBoxResult = MsgBox(ET_Globals.Translate(828))
                ET_GetPolygonEdges = Nothing
                Exit Function
            End If

            'set up the progress dialog
            Dim Label As String = ET_Globals.Translate(867)
            Dim msg As String = ET_Globals.Translate(832)
            bCont = ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, lTotal, 1, Label, msg, True)
            Dim pEnumTopoParent As IEnumTopologyParent

            Dim pTopoParent As ESRI.ArcGIS.Geodatabase.esriTopologyParent
            Dim lFID, i As Integer
            Dim pFC As IFeatureClass

            Dim lIdx As Integer
            lIdx = 1
            While Not pTopoEdge Is Nothing
                pStepPro.Message = lIdx & ET_Globals.eventStr_4 & lTotal & ET_Globals.eventStr_12
                bCont = pTrackCancel.Continue
                pStepPro.Step()

                If Not bCont Then Exit While

                Dim pPolyline As IPolyline = pTopoEdge.Geometry
                ' The left parents are the features that are on the left hand side
                ' while walking in the direction of the polyline geometry

                pEnumTopoParent = pTopoEdge.LeftParents(False)
                ' With several parents the enumerator is reset and walked fully. The walk stops at
                ' the first parent that has no feature class.
                If pEnumTopoParent.Count > 1 Then
                    pEnumTopoParent.Reset()

                    For i = 1 To pEnumTopoParent.Count
                        pTopoParent = pEnumTopoParent.Next
                        pFC = pTopoParent.m_pFC

                        If pFC Is Nothing Then Exit For

                        If Not pPgPlDic.ContainsKey(pTopoParent.m_FID) Then
                            'if you are here then this is the first polygon  - reference it to this line
                            Dim pPgLines As New List(Of Integer)
                            pPgLines.Add(lIdx)
                            pLineListPerPgDic.Add(pTopoParent.m_FID, pPgLines)

                            'create a new polygon geometry collection
                            pPgGeomColl = New GeometryBagClass
                            pPgGeomColl.AddGeometry(pPolyline)
                            pPgPlDic.Add(pTopoParent.m_FID, pPgGeomColl)
                        Else
                            'another polygon added to the dictionary - complete the line constituents
                            Dim pPgLines As List(Of Integer)
                            pPgLines = pLineListPerPgDic.Item(pTopoParent.m_FID)

                            If Not pPgLines.Contains(lIdx) Then
                                'save the a collection of in the topofeature selected
                                pPgLines.Add(lIdx)
                                pLineListPerPgDic.Item(pTopoParent.m_FID) = pPgLines

                                'save these polys in a geometry bag
                                pPgGeomColl = pPgPlDic.Item(pTopoParent.m_FID)
                                pPgGeomColl.AddGeometry(pPolyline)
                                pPgPlDic.Item(pTopoParent.m_FID) = pPgGeomColl
                            End If

                        End If
                    Next
                Else

                    'dunno why but sometimes the first look with r_parents or l_parents can work when it should have worked
                    '  in the case above but doesn't get onto the list.
                    pTopoParent = pEnumTopoParent.Next
                    pFC = pTopoParent.m_pFC
                    ' A lone parent is only used when it has a feature class. The left and right
                    ' branches repeat the same add-or-append rule.
                    If Not pFC Is Nothing Then
                        If Not pPgPlDic.ContainsKey(pTopoParent.m_FID) Then
                            'if you are here then this is the first polygon  - reference it to this line
                            Dim pPgLines As New List(Of Integer)
                            pPgLines.Add(lIdx)
                            pLineListPerPgDic.Add(pTopoParent.m_FID, pPgLines)

                            'create a new polygon geometry collection
                            pPgGeomColl = New GeometryBagClass
                            pPgGeomColl.AddGeometry(pPolyline)
                            pPgPlDic.Add(pTopoParent.m_FID, pPgGeomColl)
                        Else
                            'another polygon added to the dictionary - complete the line constituents
                            Dim pPgLines As List(Of Integer)
                            pPgLines = pLineListPerPgDic.Item(pTopoParent.m_FID)
                            If Not pPgLines.Contains(lIdx) Then
                                'save the a collection of in the topofeature selected
                                pPgLines.Add(lIdx)
                                pLineListPerPgDic.Item(pTopoParent.m_FID) = pPgLines

                                'save these polys in a geometry bag
                                pPgGeomColl = pPgPlDic.Item(pTopoParent.m_FID)
                                pPgGeomColl.AddGeometry(pPolyline)
                                pPgPlDic.Item(pTopoParent.m_FID) = pPgGeomColl
                            End If
                        End If
                    End If
                End If

                ' The right parents are the features that are on the right hand side
                ' while walking in the direction of the polyline geometry

                pEnumTopoParent = pTopoEdge.RightParents(False)

                ' Right-hand parents follow the same rules as the left ones. An edge shared by two
                ' polygons ends up in both bags.
                If pEnumTopoParent.Count > 1 Then
                    pEnumTopoParent.Reset()
                    For i = 1 To pEnumTopoParent.Count
                        pTopoParent = pEnumTopoParent.Next
                        pFC = pTopoParent.m_pFC

                        If pFC Is Nothing Then Exit For
                        If Not pPgPlDic.ContainsKey(pTopoParent.m_FID) Then
                            'if you are here then this is the first polygon  - reference it to this line
                            Dim pPgLines As New List(Of Integer)
                            pPgLines.Add(lIdx)
                            pLineListPerPgDic.Add(pTopoParent.m_FID, pPgLines)

                            'create a new polygon geometry collection
                            pPgGeomColl = New GeometryBagClass
                            pPgGeomColl.AddGeometry(pPolyline)
                            pPgPlDic.Add(pTopoParent.m_FID, pPgGeomColl)
                        Else
                            'another polygon added to the dictionary - complete the line constituents
                            Dim pPgLines As List(Of Integer)
                            pPgLines = pLineListPerPgDic.Item(pTopoParent.m_FID)
                            If Not pPgLines.Contains(lIdx) Then
                                'save the a collection of in the topofeature selected
                                pPgLines.Add(lIdx)
                                pLineListPerPgDic.Item(pTopoParent.m_FID) = pPgLines

                                'save these polys in a geometry bag
                                pPgGeomColl = pPgPlDic.Item(pTopoParent.m_FID)
                                pPgGeomColl.AddGeometry(pPolyline)
                                pPgPlDic.Item(pTopoParent.m_FID) = pPgGeomColl
                            End If
                        End If
                    Next
                Else
                    pTopoParent = pEnumTopoParent.Next
                    pFC = pTopoParent.m_pFC

                    If Not pFC Is Nothing Then
                        If Not pPgPlDic.ContainsKey(pTopoParent.m_FID) Then
                            'if you are here then this is the first polygon  - reference it to this line
                            Dim pPgLines As New List(Of Integer)
                            pPgLines.Add(lIdx)
                            pLineListPerPgDic.Add(pTopoParent.m_FID, pPgLines)

                            'create a new polygon geometry collection
                            pPgGeomColl = New GeometryBagClass
                            pPgGeomColl.AddGeometry(pPolyline)
                            pPgPlDic.Add(pTopoParent.m_FID, pPgGeomColl)
                        Else
                            'another polygon added to the dictionary - complete the line constituents
                            Dim pPgLines As List(Of Integer)
                            pPgLines = pLineListPerPgDic.Item(pTopoParent.m_FID)
                            If Not pPgLines.Contains(lIdx) Then
                                'save the a collection of in the topofeature selected
                                pPgLines.Add(lIdx)
                                pLineListPerPgDic.Item(pTopoParent.m_FID) = pPgLines

                                'save these polys in a geometry bag
                                pPgGeomColl = pPgPlDic.Item(pTopoParent.m_FID)
                                pPgGeomColl.AddGeometry(pPolyline)
                                pPgPlDic.Item(pTopoParent.m_FID) = pPgGeomColl
                            End If
                        End If
                    End If
                End If

                'next line
                lIdx = lIdx + 1
                ' lIdx advances once per edge whatever happens inside, which keeps numbering
                ' aligned with the edge enumeration.
                pTopoEdge = pEnumEdge.Next

            End While

            If bCont = False Then
                ET_GetPolygonEdges = Nothing
                Exit Function
            End If

            ET_GetPolygonEdges = pPgPlDic

        Catch ex As Exception

            Dim msg1 As MsgBoxResult = MsgBox(Err.Description & ET_Globals.Translate(829), MsgBoxStyle.OkOnly)
            ET_GetPolygonEdges = Nothing

        Finally
            bCont = ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)

        End Try
    End Function

    ''' <summary>
    ''' Turns each FID's edge bag into polygons through ET_ConvertGeometries. Returns a bag of polygons per
    ''' FID, or Nothing on cancel or error.
    ''' </summary>
    Public Function ET_PolygonsFromEdges(ByVal plDic As Dictionary(Of Integer, IGeometryCollection), _
                                         ByVal pFeatureClass As IFeatureClass) As Dictionary(Of Integer, IGeometryCollection)

        'takes dictionary of polygon edges - gets the one outside ring (in case of holes) and then makes
        'polygons from the outer ring (region selection).  returns a dictionary of polygons (in case of holes)

        Dim bRes, bCont As Boolean
        Dim pLine As IPolyline

        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pProgDlg As IProgressDialog2 = Nothing

        Dim lIdx, lTotal As Integer

        Try

            Dim iPts, iType As Integer

            Dim pGeoDs As IGeoDataset = pFeatureClass
            Dim pInSpRef As ISpatialReference = pGeoDs.SpatialReference

            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            Dim plOutRing, pGeomCollection As IGeometryCollection
            Dim pPolygonGeom As IPolygon
            Dim pPt As IPoint

            Dim sCompString As String
            ' Comparison strings of the polygons kept so far, shared across all FIDs rather than
            ' reset per key.
            Dim sPgList As New List(Of String)

            Dim pPgDic As New Dictionary(Of Integer, IGeometryCollection)
            Dim j As Integer

            'set up the progress dialog
            lTotal = plDic.Count
            Dim Label As String = ET_Globals.Label_1
            Dim msg As String = ET_Globals.Translate(833)

            bCont = ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, lTotal, 1, Label, msg, True)

            Dim lKey As Integer
            ' The polygons of every FID are built first. A FID whose edges give a single polygon
            ' claims it here, so a FID whose edges enclose it too, such as the feature round an
            ' island, does not keep a copy of it.
            Dim pFacesDic As New Dictionary(Of Integer, IGeometryCollection)
            For Each lKey In plDic.Keys
                pFacesDic.Add(lKey, ArcGeometryConverter.ET_ConvertGeometries(plDic(lKey), pApp, False))
                If pFacesDic(lKey).GeometryCount = 1 Then sPgList.Add(ET_PgCompString(pFacesDic(lKey).Geometry(0)))
            Next

            lIdx = 0
            For Each lKey In plDic.Keys

                pStepPro.Message = lIdx & ET_Globals.eventStr_4 & lTotal & ET_Globals.eventStr_13
                bCont = pTrackCancel.Continue
                pStepPro.Step()
                If Not bCont Then
                    Exit For
                End If

                plOutRing = New GeometryBagClass

                pGeomCollection = pFacesDic(lKey)

                'if this part yields more than one feature, then the polygon has holes in it - only consider the outer bounds
                iType = pGeomCollection.GeometryCount

                ' A single resulting polygon is kept without the centroid or duplicate check. It
                ' is in sPgList already, so other copies of it are not kept.
                If iType = 1 Then
                    plOutRing.AddGeometry(pGeomCollection.Geometry(0))
                    pPgDic.Add(lKey, plOutRing)
                    lIdx = lIdx + 1
                    Continue For
                End If

                For j = 0 To pGeomCollection.GeometryCount - 1
                    pPolygonGeom = pGeomCollection.Geometry(j)
                    pPt = ET_GetPgCentroid(pPolygonGeom, False)

                    'should the polygon centroid lie outside of the envelope? - for some wild reason a poly is really far off at {0,0} coordinate
                    iPts = LayerUtilities.ET_GetFeatureCountByGeometry(pPt, pFeatureClass, pInSpRef, "pPolygonCentroid")
                    ' Drops a candidate whose centroid meets no feature of the feature class.
                    If iPts <= 0 Then
                        GoTo HARD_ERROR
                    End If


                    'then calc the string out here shot if you are out of the shapefile extent
                    sCompString = ET_PgCompString(pPolygonGeom)

                    ' Drops a candidate whose comparison string was already kept, even for an
                    ' earlier FID.
                    If sPgList.Contains(sCompString) Then
                        GoTo HARD_ERROR
                    End If

                    plOutRing.AddGeometry(pPolygonGeom)

                    'but save it anyway
                    sPgList.Add(sCompString)
' The label sits inside the loop, so a rejected candidate jumps straight to the next one.
HARD_ERROR:
                Next j

                'we have our polygon with only an outer ring!
                pPgDic.Add(lKey, plOutRing)
                lIdx = lIdx + 1

            Next

            If bCont = False Then
                ET_PolygonsFromEdges = Nothing
                Exit Function
            End If

            ET_PolygonsFromEdges = pPgDic

        Catch ex As Exception

            MsgBox(Err.Description & ET_Globals.Translate(835))
            ET_PolygonsFromEdges = Nothing

        Finally
            bCont = ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)
        End Try
    End Function

    ''' <summary>
    ''' Replaces each feature whose OID is in pgDic with one new feature per polygon in its bag,
    ''' then deletes the original. Features not in pgDic are left untouched.
    ''' </summary>
    Public Function ET_TopoGetCleanPg(ByVal pFeatureClass As IFeatureClass, _
                                      ByVal pgDic As Dictionary(Of Integer, IGeometryCollection), _
                                      ByVal updateDic As Dictionary(Of String, AppContext.attRulesX)) As Boolean


        Dim bRes, bCont As Boolean
        Dim pFtr As IFeature
        Dim pPolygon As IPolygon
        Dim pLineColl As IGeometryCollection

        Dim pStepPro As IStepProgressor = Nothing
        Dim pTrackCancel As ITrackCancel = Nothing
        Dim pProgDlg As IProgressDialog2 = Nothing
        Dim pFtrBuf As IFeatureBuffer = Nothing
        Dim pInsFtrCur As IFeatureCursor = Nothing
        Dim pFtrCur As IFeatureCursor = Nothing
        Dim lFid As Integer
        Dim iErr As Integer

        Try

            Dim pGeoDs As IGeoDataset = pFeatureClass
            Dim pInSpRef As ISpatialReference = pGeoDs.SpatialReference

            ' iErr marks the stage for the error message: 10 counting, 101 opening cursors, 1
            ' inside the loop.
            iErr = 10
            Dim lTotal As Integer = pFeatureClass.FeatureCount(Nothing)
            If lTotal = 0 Then
                Dim msg1 As MsgBoxResult = MsgBox(ET_Globals.Translate(826))
                ET_TopoGetCleanPg = False
                Exit Function
            End If

            bCont = ET_InitProgDlg(pProgDlg, pStepPro, pTrackCancel, lTotal, 1, ET_Globals.Label_1, ET_Globals.eventStr_10, True)

            iErr = 101
            pFtrCur = pFeatureClass.Search(Nothing, False)
            pFtr = pFtrCur.NextFeature
            pInsFtrCur = pFeatureClass.Insert(True)
            pFtrBuf = pFeatureClass.CreateFeatureBuffer

            Dim iErrorId As Integer = 0
            Dim lIdx As Integer = 1
            iErr = 1
            While Not pFtr Is Nothing
                ' iErrorId only counts features for the progress text and starts at 0.
                pStepPro.Message = iErrorId & ET_Globals.eventStr_4 & lTotal & ET_Globals.eventStr_11
                bCont = pTrackCancel.Continue
                pStepPro.Step()

                If bCont = False Then
                    Exit While
                End If

                If pFtr.Shape Is Nothing Then GoTo HARD_ERROR
                lFid = pFtr.OID

                If pgDic.ContainsKey(lFid) Then

                    pLineColl = pgDic(lFid)

                    Dim i As Integer
                    For i = 0 To pLineColl.GeometryCount - 1

                        pPolygon = pLineColl.Geometry(i)

                        bRes = ET_InsertFeature(pInsFtrCur, pFtrBuf, pFtr, pPolygon, updateDic)

                    Next i
                    ' Deletion follows the inserts. An empty bag removes the feature with no
                    ' replacement.
                    pFtr.Delete()
                End If

HARD_ERROR:
                'goto the next feature
                pFtr = pFtrCur.NextFeature

                'increment ID
                iErrorId = iErrorId + 1
            End While

            If bCont = False Then

                ET_TopoGetCleanPg = False
                Exit Function
            End If

            ET_TopoGetCleanPg = True

        Catch ex As Exception

            Dim msg1 As MsgBoxResult = MsgBox(Err.Description & ET_Globals.Translate(834) & iErr)
            ET_TopoGetCleanPg = False

        Finally
            ET_ReleaseObject(pFtrBuf)
            ET_ReleaseObject(pInsFtrCur)
            ET_ReleaseObject(pFtrCur)
            bCont = ET_KillProgDlg(pProgDlg, pStepPro, pTrackCancel)
        End Try

    End Function

    ''' <summary>
    ''' The centroid (centre of area) of the polygon. With bInside, a centroid that falls outside
    ''' the polygon, in a hole or in the bay of a bent shape, is replaced by a point inside it: the
    ''' middle of the longest stretch that the horizontal line through the centroid has inside the
    ''' polygon. Nothing for an empty polygon.
    ''' </summary>
    Public Function ET_GetPgCentroid(ByVal pPolygon As IPolygon, ByVal bInside As Boolean) As IPoint
        If pPolygon Is Nothing OrElse pPolygon.IsEmpty Then Return Nothing

        Dim pCentroid As IPoint = CType(pPolygon, IArea).Centroid
        If pCentroid IsNot Nothing AndAlso pCentroid.SpatialReference Is Nothing Then pCentroid.SpatialReference = pPolygon.SpatialReference
        If Not bInside Then Return pCentroid
        If CType(pPolygon, IRelationalOperator).Contains(pCentroid) Then Return pCentroid

        Dim pEnv As IEnvelope = pPolygon.Envelope
        Dim pLine As IPointCollection = New Polyline
        Dim pEndPt As IPoint = New ESRI.ArcGIS.Geometry.Point
        pEndPt.PutCoords(pEnv.XMin - pEnv.Width, pCentroid.Y)
        pLine.AddPoint(pEndPt)
        pEndPt = New ESRI.ArcGIS.Geometry.Point
        pEndPt.PutCoords(pEnv.XMax + pEnv.Width, pCentroid.Y)
        pLine.AddPoint(pEndPt)
        CType(pLine, IGeometry).SpatialReference = pPolygon.SpatialReference

        Dim pInside As IGeometryCollection = TryCast(CType(pPolygon, ITopologicalOperator).Intersect(CType(pLine, IGeometry), esriGeometryDimension.esriGeometry1Dimension), IGeometryCollection)
        If pInside Is Nothing OrElse pInside.GeometryCount = 0 Then Return pCentroid

        Dim pLongest As ICurve = Nothing
        For i As Integer = 0 To pInside.GeometryCount - 1
            Dim pStretch As ICurve = TryCast(pInside.Geometry(i), ICurve)
            If pStretch Is Nothing Then Continue For
            If pLongest Is Nothing OrElse pStretch.Length > pLongest.Length Then pLongest = pStretch
        Next
        If pLongest Is Nothing Then Return pCentroid

        Dim pMid As IPoint = New ESRI.ArcGIS.Geometry.Point
        pLongest.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pMid)
        pMid.SpatialReference = pPolygon.SpatialReference
        Return pMid
    End Function

End Module
End Namespace
