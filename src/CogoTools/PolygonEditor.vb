' Edits ArcObjects feature classes: it adds polygons, polylines and points, inserts and removes
' vertices, deletes features, moves shared vertices, snaps shapes, copies features between layers
' and builds polygons from lines. Most public functions first apply the same licence gate, which
' refuses a class already holding 100 or more features when KeyData.CheckLicence fails, and then
' match the geometry's Z and M awareness to the target class. Changed shapes go into the caller's
' IInvalidArea so they are redrawn. ET_BuildPolygonRun passes each built polygon to ET_AddPolygon,
' while the functions ending in A write through ET_StoreFeature, which can open its own edit
' session. Failures appear in a message box, usually with the lErrNumber step reached, and the
' function returns False.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    Module PolygonEditor
        ''' <summary>
        ''' Writes pNewPolygon into the layer's class and resolves overlap with existing polygons
        ''' according to iPriority. With -2 it is stored with no search. With -1 it is only cut out
        ''' of overlapping features. With 0 existing features keep their area and only the uncovered
        ''' part is stored. With 1 it is cut out of existing features and stored as one piece per
        ''' overlapped feature plus the uncovered rest. With 2 it is stored whole and existing
        ''' features are clipped around it. Returns True unless the licence gate refuses or an
        ''' exception is caught.
        ''' </summary>
        Public Function ET_AddPolygon(ByVal pFLayer As IFeatureLayer, ByVal pNewPolygon As IPolygon, ByVal iPriority As Integer, ByVal pRefresh As IInvalidArea) As Boolean
            '添加多边形
            Dim pResultPolygon As IPolygon
            Dim pNewFeature As IFeature
            Dim pPolygon As IPolygon
            Dim pArea As IArea
            Dim pOverlap As IPolygon
            Dim pTopoOperator As ITopologicalOperator2
            Dim pTopoFeature As ITopologicalOperator2
            Dim pTopoOverlap As ITopologicalOperator2
            Dim pZAware As IZAware
            Dim pZ As IZ
            '精度
            Dim dTolerance As Double
            Dim bZAware As Boolean
            Dim bMAware As Boolean
            Dim iCount As Integer
            Dim iSearchCount As Integer
            Dim pDifference As IPolygon
            Dim pRemainder As IPolygon
            Dim pMAware As IMAware
            Dim pFClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference

            Dim pFeatureCursor As IFeatureCursor = Nothing

            Dim lErrNumber As Integer

            Try
                lErrNumber = 100

                pFClass = pFLayer.FeatureClass

                '判断大数据
                iCount = pFClass.FeatureCount(Nothing)
                ' Without a valid licence level the edit is refused once the class holds 100 or
                ' more features: a class of 99 features still passes, one of 100 does not.
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(13737), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                End If
                ' The Z and M flags of the target class, not of the incoming polygon, decide the
                ' adjustments made below.
                bZAware = LayerUtilities.ET_HasZ(pFClass)
                bMAware = LayerUtilities.ET_HasM(pFClass)
                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference
                ' pTopoOperator starts as the new polygon. In modes 0 and 1 it is replaced on each
                ' pass by what is left after subtracting an existing feature, so it holds the part
                ' of the new polygon not yet covered.
                pTopoOperator = pNewPolygon

                pArea = pNewPolygon

                lErrNumber = 1002
                ' These interface casts refer to the caller's polygon object, so its flags are
                ' changed in place. A polygon without Z gets a constant Z of 0 when the class
                ' stores Z. A polygon that already has Z keeps its values.
                If bZAware Then
                    pZAware = pNewPolygon
                    If Not pZAware.ZAware Then
                        pZAware.ZAware = True
                        pZ = pNewPolygon
                        pZ.SetConstantZ(0)
                    End If
                End If
                ' M awareness is only switched on here, never off. A polygon that already has M
                ' stays M-aware even for a class without M.
                If bMAware Then
                    pMAware = pNewPolygon
                    pMAware.MAware = True
                End If

                lErrNumber = 1003
                dTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFClass)
                ' The new polygon goes into the redraw area before any edit. The parts of existing
                ' features that the cut, hole and add modes change lie inside it.
                pRefresh.Add(pNewPolygon)
                lErrNumber = 1004
                pDifference = Nothing
                pRemainder = Nothing
                Select Case iPriority
                    Case -2 '直接添加
                        ' In mode -2 the polygon is stored exactly as given, with no overlap
                        ' search. The Return still runs the Finally block, which then receives a
                        ' cursor that was never opened.
                        pNewFeature = pFClass.CreateFeature
                        pNewFeature.Shape = pNewPolygon
                        pNewFeature.Store()
                        Return True
                    Case Else
                        lErrNumber = 1
                        ' The count query runs first, so a cursor is opened only when at least one
                        ' existing feature matches the spatial search built with string-table
                        ' entry 266.
                        iSearchCount = LayerUtilities.ET_GetFeatureCountByGeometry(pNewPolygon, pFClass, pSpatialref, StringTable.GetString(266))
                        If iSearchCount > 0 Then
                            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pNewPolygon, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                            Select Case iPriority
                                ' In mode -1 each overlapping feature loses the area of the new
                                ' polygon, and the new polygon itself is never written. Example: a
                                ' 10 by 10 feature crossed by a 4 by 10 strip keeps a 6 by 10
                                ' remainder, and a feature lying wholly inside the strip is
                                ' deleted.
                                Case -1 '挖剪区
                                    pNewFeature = pFeatureCursor.NextFeature
                                    Do Until pNewFeature Is Nothing
                                        If Not pNewFeature.Shape Is Nothing Then
                                            pPolygon = pNewFeature.Shape
                                            If Not pPolygon.IsEmpty Then
                                                pTopoFeature = pPolygon
                                                lErrNumber = 2
                                                pDifference = pTopoFeature.Difference(pNewPolygon)
                                                If Not pDifference.IsEmpty Then
                                                    pNewFeature.Shape = pDifference
                                                    pNewFeature.Store()
                                                Else
                                                    pNewFeature.Delete()
                                                End If
                                            End If
                                        End If
                                        pNewFeature = pFeatureCursor.NextFeature
                                    Loop
                                ' In mode 0 existing features keep their area and the new polygon
                                ' fills only the gaps. Example: a new 10 by 10 square, half
                                ' covered by feature A and a further quarter by feature B, leaves
                                ' a remainder of 25 square units, which becomes the single new
                                ' feature.
                                Case 0 '擦除模式
                                    Dim dicFeature As Dictionary(Of Integer, IPolygon)
                                    Dim fid As Integer
                                    dicFeature = New Dictionary(Of Integer, IPolygon)
                                    pNewFeature = pFeatureCursor.NextFeature
                                    Do Until pNewFeature Is Nothing
                                        If Not pNewFeature.Shape Is Nothing Then
                                            pPolygon = pNewFeature.Shape
                                            If Not pPolygon.IsEmpty Then
                                                lErrNumber = 4
                                                pTopoFeature = pPolygon
                                                lErrNumber = 41
                                                ' IsKnownSimple is cleared before Simplify so that
                                                ' the stored shape is really re-checked rather than
                                                ' trusted. Intersect and Union below work on simple
                                                ' geometry.
                                                pTopoFeature.IsKnownSimple = False
                                                lErrNumber = 42
                                                pTopoFeature.Simplify()
                                                lErrNumber = 43
                                                pOverlap = pTopoFeature.Intersect(pNewPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                                lErrNumber = 44
                                                pTopoOverlap = pOverlap
                                                pTopoOverlap.IsKnownSimple = False
                                                pTopoOverlap.Simplify()
                                                If Not pOverlap.IsEmpty Then
                                                    lErrNumber = 45
                                                    ' A feature's union with its own overlap covers the
                                                    ' same area as the simplified feature. The
                                                    ' dictionary therefore keeps that simplified shape,
                                                    ' keyed by OID, so it can be written back later.
                                                    pResultPolygon = pTopoFeature.Union(pOverlap)
                                                    lErrNumber = 46
                                                    dicFeature.Add(pNewFeature.OID, pResultPolygon)
                                                End If
                                                lErrNumber = 47
                                                ' After the loop pDifference is the new polygon
                                                ' minus every overlapping feature that had a
                                                ' non-empty shape. It stays Nothing when no feature
                                                ' had a usable shape, and the Nothing test below
                                                ' guards that case.
                                                pDifference = pTopoOperator.Difference(pPolygon)
                                                lErrNumber = 48
                                                pTopoOperator = pDifference
                                                pTopoOperator.IsKnownSimple = False
                                                pTopoOperator.Simplify()
                                            End If
                                        End If
                                        pNewFeature = pFeatureCursor.NextFeature
                                    Loop
                                    ' Existing features are rewritten only when a remainder is
                                    ' actually stored. If the new polygon is wholly covered,
                                    ' nothing in the class changes.
                                    If Not pDifference Is Nothing Then
                                        If Not pDifference.IsEmpty Then
                                            pNewFeature = pFClass.CreateFeature
                                            pNewFeature.Shape = pDifference
                                            pNewFeature.Store()
                                            If dicFeature.Count > 0 Then
                                                For Each fid In dicFeature.Keys
                                                    pNewFeature = pFClass.GetFeature(fid)
                                                    pNewFeature.Shape = dicFeature.Item(fid)
                                                    pNewFeature.Store()
                                                Next
                                            End If
                                        End If
                                    End If
                                ' In mode 1 the new polygon is cut out of every overlapping
                                ' feature and stored in pieces. Each overlap is taken from the
                                ' running remainder, not from the original polygon, so two pieces
                                ' do not claim the same area even where existing features overlap.
                                ' Example: a square over A and B gives A minus the square, B minus
                                ' the square, square∩A, (square minus A)∩B, and square minus A
                                ' minus B.
                                Case 1 '剪洞
                                    Dim pResultGBag As IGeometryCollection
                                    pResultGBag = New GeometryBag
                                    pNewFeature = pFeatureCursor.NextFeature
                                    Do Until pNewFeature Is Nothing
                                        If Not pNewFeature.Shape Is Nothing Then
                                            pPolygon = pNewFeature.Shape
                                            If Not pPolygon.IsEmpty Then
                                                pTopoFeature = pPolygon
                                                pTopoFeature.IsKnownSimple = False
                                                pTopoFeature.Simplify()
                                                lErrNumber = 11
                                                pOverlap = pTopoOperator.Intersect(pPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                                pTopoOverlap = pOverlap
                                                pTopoOverlap.IsKnownSimple = False
                                                pTopoOverlap.Simplify()

                                                If Not pOverlap.IsEmpty Then
                                                    pResultGBag.AddGeometry(pOverlap)        '把覆盖部分保存到一个分组几何集合里
                                                End If
                                                lErrNumber = 12
                                                ' The existing feature is clipped by the whole new
                                                ' polygon, not by the remainder. If nothing is left,
                                                ' the feature is deleted.
                                                pDifference = pTopoFeature.Difference(pNewPolygon)
                                                If pDifference.IsEmpty Then
                                                    pNewFeature.Delete()
                                                Else
                                                    pNewFeature.Shape = pDifference
                                                    pNewFeature.Store()
                                                End If

                                                ' pRemainder is the part of the new polygon not
                                                ' covered by any feature seen so far. After the loop
                                                ' it becomes the last new feature.
                                                pRemainder = pTopoOperator.Difference(pPolygon)
                                                pTopoOperator = pRemainder
                                                pTopoOperator.IsKnownSimple = False
                                                pTopoOperator.Simplify()
                                            End If
                                        End If
                                        pNewFeature = pFeatureCursor.NextFeature
                                    Loop

                                    Dim i, j As Integer

                                    ' Each overlap piece collected in the bag becomes a separate
                                    ' new feature, in the order the cursor returned the overlapped
                                    ' features.
                                    For i = 0 To pResultGBag.GeometryCount - 1
                                        pPolygon = pResultGBag.Geometry(i)

                                        For j = 0 To pResultGBag.GeometryCount - 1
                                            If j = i Then

                                            Else
                                                pOverlap = pResultGBag.Geometry(j)
                                            End If
                                        Next

                                        pNewFeature = pFClass.CreateFeature
                                        pNewFeature.Shape = pPolygon
                                        pNewFeature.Store()
                                    Next

                                    ' pRemainder is still Nothing when no overlapping feature had
                                    ' a usable shape, and then no leftover feature is written.
                                    If Not pRemainder Is Nothing Then
                                        If Not pRemainder.IsEmpty Then
                                            pNewFeature = pFClass.CreateFeature
                                            pNewFeature.Shape = pRemainder
                                            pNewFeature.Store()
                                        End If
                                    End If
                                ' In mode 2 the new polygon takes the area. Each overlapping
                                ' feature is clipped by it and deleted when fully covered, and
                                ' then the new polygon is stored whole. Unioning the overlap into
                                ' pNewPolygon leaves its area unchanged, because the overlap
                                ' already lies inside it. pNewPolygon is a ByVal reference, so
                                ' rebinding it here does not change the caller's variable.
                                Case 2 '添加模式
                                    pNewFeature = pFeatureCursor.NextFeature
                                    Do Until pNewFeature Is Nothing
                                        If Not pNewFeature.Shape Is Nothing Then
                                            pPolygon = pNewFeature.Shape
                                            If Not pPolygon.IsEmpty Then
                                                pTopoFeature = pPolygon
                                                lErrNumber = 2
                                                pOverlap = pTopoFeature.Intersect(pNewPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                                lErrNumber = 21
                                                pTopoOverlap = pOverlap
                                                pTopoOverlap.IsKnownSimple = False
                                                pTopoOverlap.Simplify()
                                                If Not pOverlap.IsEmpty Then
                                                    pTopoOperator = pNewPolygon
                                                    pNewPolygon = pTopoOperator.Union(pOverlap)
                                                End If
                                                lErrNumber = 22
                                                pDifference = pTopoFeature.Difference(pNewPolygon)
                                                If Not pDifference.IsEmpty Then
                                                    pNewFeature.Shape = pDifference
                                                    pNewFeature.Store()
                                                Else
                                                    pNewFeature.Delete()
                                                End If
                                            End If
                                        End If
                                        pNewFeature = pFeatureCursor.NextFeature
                                    Loop
                                    If Not pNewPolygon.IsEmpty Then
                                        pNewFeature = pFClass.CreateFeature
                                        pNewFeature.Shape = pNewPolygon
                                        pNewFeature.Store()
                                    End If
                            End Select
                        Else
                            ' When no existing feature matched, every mode except -1 stores the
                            ' polygon unchanged, and -1 has nothing to cut. An iPriority outside
                            ' -2 to 2 also stores the polygon here. When features do match, such a
                            ' value selects no inner case and nothing is written.
                            If iPriority <> -1 Then
                                If Not pNewPolygon.IsEmpty Then
                                    pNewFeature = pFClass.CreateFeature
                                    pNewFeature.Shape = pNewPolygon
                                    pNewFeature.Store()
                                End If
                            End If
                        End If
                End Select
                Return True

            Catch ex As Exception
                ' In a VB.NET Catch, Err.Description carries the caught exception's message.
                ' lErrNumber is the last step marker passed. Example: 43 means the failure came
                ' after the Simplify call in mode 0 and before marker 44.
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(13995) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ' The cursor is released on every exit path, including the early Return of mode -2
                ' and the licence refusal, where it is still Nothing.
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Adds or applies a polyline on a line layer. With bAdd the line is stored as a new
        ''' feature, and, unless sAction equals string-table entry 2122, the features it crosses go
        ''' to PolylineOperations.ET_SelectAndIntersect2. Without bAdd nothing is stored, and when
        ''' fCount is positive the crossed features are split by
        ''' PolylineSplitter.ET_SplitWithPolyline2. The helpers' results land in bSplit and do not
        ''' affect the return value.
        ''' </summary>
        Public Function ET_AddPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, _
    ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean, ByVal pApp As IApplication) As Boolean
            '添加线路
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pNewFeature As IFeature
            Dim pZ As IZ
            Dim pZAware As IZAware
            Dim bZAware As Boolean
            Dim bMAware As Boolean
            Dim pMAware As IMAware
            Dim pTopoOperator As ITopologicalOperator2
            Dim dTolerance As Double

            Dim bSplit As Boolean
            Dim pFClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference

            Dim iCount As Integer

            Dim lErrNumber As Long

            Try
                pFClass = pFLayer.FeatureClass
                '判断大数据
                iCount = pFClass.FeatureCount(Nothing)
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(11171), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                End If

                bZAware = LayerUtilities.ET_HasZ(pFClass)
                bMAware = LayerUtilities.ET_HasM(pFClass)
                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference
                ' The line is simplified first so that both the stored shape and the search
                ' geometry below are topologically simple.
                pTopoOperator = pPolyline
                pTopoOperator.IsKnownSimple = False
                pTopoOperator.Simplify()

                dTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFClass)

                ' Unlike ET_AddPolygon, M awareness is set to exactly the class flag, and Z
                ' awareness is switched off when the class lacks Z. In a Z class, a line without Z
                ' gets a constant Z of 0, and a line with Z keeps its values.
                pZAware = pPolyline
                pMAware = pPolyline
                pMAware.MAware = bMAware

                If bZAware = True Then
                    If Not pZAware.ZAware Then
                        pZAware.ZAware = True
                        pZ = pPolyline
                        pZ.SetConstantZ(0)
                    End If
                Else
                    pZAware.ZAware = False
                End If

                lErrNumber = 1
                If bAdd = True Then
                    pNewFeature = pFClass.CreateFeature
                    lErrNumber = 11
                    ' Snapping to the line's spatial-reference resolution before the assignment
                    ' gives the stored shape and the later search the same coordinates.
                    pPolyline.SnapToSpatialReference()
                    pNewFeature.Shape = pPolyline
                    lErrNumber = 12
                    pNewFeature.Store()

                    Select Case sAction
                        Case StringTable.GetString(2122)
                            pRefresh.Add(pPolyline)
                            Return True
                        Case Else
                            ' A zero fCount is raised to 1 so the intersect step still runs for a
                            ' newly added line; only a negative count falls back to a plain
                            ' redraw. The search runs after Store, so the new feature can be among
                            ' those returned.
                            If fCount = 0 Then fCount = 1
                            If fCount > 0 Then
                                pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                                bSplit = PolylineOperations.ET_SelectAndIntersect2(pFLayer, pFeatureCursor, fCount, pRefresh, dTolerance, bOver)
                            Else
                                pRefresh.Add(pPolyline)
                            End If
                    End Select
                Else
                    ' Without bAdd, fCount is used as given, and 0 or less only redraws the line.
                    If fCount > 0 Then
                        pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                        bSplit = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pFeatureCursor, pPolyline, fCount, pRefresh, dTolerance, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                End If
                Return True
            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(13995) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Treats a polygon's boundary as a line on a line layer, with the same add, intersect and
        ''' split steps as ET_AddPolyline, except that an fCount of 0 is not raised to 1. When
        ''' sAction equals string-table entry 8948, a second pass then deletes line features whose
        ''' midpoint lies inside the polygon but not on its boundary.
        ''' </summary>
        Public Function ET_PolygonAsPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolygon As IPolygon, ByVal pRefresh As IInvalidArea, _
        ByVal fCount As Integer, ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean) As Boolean
            '将多边形作为线
            Dim pPolyline As IPolyline
            Dim pMAware As IMAware
            Dim bZAware As Boolean
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pZAware As IZAware
            Dim pTopologicalOperator As ITopologicalOperator2
            Dim pZ As IZ
            Dim bMAware As Boolean
            Dim dTolerance As Double
            Dim pNewFeature As IFeature
            Dim bSplit As Boolean
            Dim pFClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference

            Dim pPoint As IPoint
            Dim pRelationalOperator As IRelationalOperator
            Dim pRelationalOperator1 As IRelationalOperator

            Dim iCount As Integer

            Dim lErrNumber As Long

            Try
                pFClass = pFLayer.FeatureClass
                '判断大数据
                iCount = pFClass.FeatureCount(Nothing)
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        MsgBox(StringTable.GetString(13737))
                        Return False
                    End If
                End If

                bZAware = LayerUtilities.ET_HasZ(pFClass)
                bMAware = LayerUtilities.ET_HasM(pFClass)
                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference
                pTopologicalOperator = pPolygon
                ' Boundary turns the polygon's rings into a polyline. That polyline's Z and M
                ' flags are then matched to the class in the same way as in ET_AddPolyline.
                pPolyline = pTopologicalOperator.Boundary
                pZAware = pPolyline
                pMAware = pPolyline
                pMAware.MAware = bMAware

                lErrNumber = 1
                If bZAware = True Then
                    If Not pZAware.ZAware Then
                        pZAware.ZAware = True
                        pZ = pPolyline
                        pZ.SetConstantZ(0)
                    End If
                Else
                    pZAware.ZAware = False
                End If

                lErrNumber = 11
                pTopologicalOperator = pPolyline
                pTopologicalOperator.IsKnownSimple = False
                pTopologicalOperator.Simplify()

                dTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFClass)

                lErrNumber = 12
                If bAdd = True Then
                    pNewFeature = pFClass.CreateFeature
                    pPolyline.SnapToSpatialReference()
                    pNewFeature.Shape = pPolyline
                    pNewFeature.Store()
                    Select Case sAction
                        Case StringTable.GetString(2122)
                            pRefresh.Add(pPolyline)
                            Return True
                        Case Else
                            ' Here a zero fCount takes the plain redraw branch even when the line
                            ' was just added.
                            If fCount > 0 Then
                                pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                                bSplit = PolylineOperations.ET_SelectAndIntersect2(pFLayer, pFeatureCursor, fCount, pRefresh, dTolerance, bOver)
                            Else
                                pRefresh.Add(pPolyline)
                            End If
                    End Select
                Else
                    If fCount > 0 Then
                        pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                        bSplit = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pFeatureCursor, pPolyline, fCount, pRefresh, dTolerance, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                End If

                lErrNumber = 3
                ' This second pass runs only for sAction equal to entry 8948. The first cursor is
                ' released before the variable is reused, and a new search collects the features
                ' touching the whole polygon. Example: a line crossing the interior, with its
                ' midpoint inside, is deleted. A line running along the boundary, or with its
                ' midpoint outside, stays.
                If sAction = StringTable.GetString(8948) Then
                    ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
                    pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolygon, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                    ' pRelationalOperator1 must capture the boundary line here, because pPolyline
                    ' is reused for each feature's shape inside the loop below.
                    pRelationalOperator = pPolygon
                    pRelationalOperator1 = pPolyline

                    pNewFeature = pFeatureCursor.NextFeature
                    Do Until pNewFeature Is Nothing
                        If Not pNewFeature.Shape Is Nothing Then
                            pPolyline = pNewFeature.ShapeCopy
                            ' A feature whose line shape is empty is deleted outright, whatever
                            ' its position.
                            If pPolyline.IsEmpty Then
                                pNewFeature.Delete()
                            Else
                                pRefresh.Add(pPolyline)
                                pPoint = New Point
                                ' QueryPoint with ratio 0.5 and asRatio True returns the point
                                ' halfway along the line's length, and that point decides whether
                                ' the feature is kept.
                                pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pPoint)
                                If pRelationalOperator1.Contains(pPoint) = True Then

                                Else
                                    If pRelationalOperator.Contains(pPoint) = True Then
                                        pNewFeature.Delete()
                                    End If
                                End If
                            End If
                        End If
                        pNewFeature = pFeatureCursor.NextFeature
                    Loop
                End If

                Return True

            Catch ex As Exception
                ' The message names the last marker passed: 1 is Z handling, 11 simplification, 12
                ' adding or splitting, and 3 the cleanup pass.
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14032) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Fills an insert buffer with pGeometry and the attributes of pOrigFeature, then inserts
        ''' it through the caller's insert cursor without flushing it. Numeric fields whose rule in
        ''' updateDic has a split value equal to string-table entry 14094 are scaled by the ratio of
        ''' new to original size, and all other copied fields keep their values. The buffer is
        ''' addressed by the original feature's field positions, so both must come from classes with
        ''' the same field layout.
        ''' </summary>
        Public Function ET_InsertFeature(ByVal pInsertFeatureCursor As IFeatureCursor, _
                               ByVal pInsertFeatureBuffer As IFeatureBuffer, _
                               ByVal pOrigFeature As IFeature, ByVal pGeometry As IGeometry, ByVal updateDic As Dictionary(Of String, AppContext.attRulesX)) As Boolean

            Try
                Dim pPolyline1 As IPolyline
                Dim pPolyline As IPolyline
                Dim dRatio As Double
                Dim lIndex As Integer
                Dim pField As IField
                Dim pFields As IFields

                Dim split As String

                'calculate the ratio of the orginal geometry to the new geometry
                Select Case pGeometry.GeometryType
                    Case esriGeometryType.esriGeometryPolyline
                        pPolyline1 = pOrigFeature.Shape
                        pPolyline = pGeometry
                        If pPolyline1.Length = 0 Then
                            dRatio = 1
                        Else
                            dRatio = pPolyline.Length / pPolyline1.Length
                        End If
                    ' Areas work the same way: an original area of 400 and a piece of 100 give
                    ' 0.25, and a zero area gives 1. Any other geometry type copies values
                    ' unscaled.
                    Case esriGeometryType.esriGeometryPolygon
                        Dim pArea As IArea
                        Dim pArea1 As IArea

                        pArea = pOrigFeature.Shape
                        pArea1 = pGeometry

                        If pArea.Area = 0 Then
                            dRatio = 1
                        Else
                            dRatio = pArea1.Area / pArea.Area
                        End If

                    Case Else
                        dRatio = 1

                End Select

                'shape字段赋新值
                pInsertFeatureBuffer.Shape = pGeometry

                '其他字段折算赋值
                pFields = pOrigFeature.Fields

                ' Geometry and OID fields, non-editable fields, and the field named by
                ' string-table entry 14083 are not written by this loop.
                For lIndex = 0 To pFields.FieldCount - 1
                    pField = pFields.Field(lIndex)
                    '空间字段、OID字段和不可编辑字段不处理
                    If Not (pField.Type = esriFieldType.esriFieldTypeGeometry) And Not (pField.Type = esriFieldType.esriFieldTypeOID) _
                       And pField.Editable And Not (pField.Name = StringTable.GetString(14083)) Then
                        ' String, date, blob and raster values cannot be scaled, so this branch
                        ' copies them unchanged.
                        If pField.Type = esriFieldType.esriFieldTypeString Or pField.Type = esriFieldType.esriFieldTypeDate Or pField.Type = esriFieldType.esriFieldTypeBlob Or pField.Type = esriFieldType.esriFieldTypeRaster Then
                            pInsertFeatureBuffer.Value(lIndex) = pOrigFeature.Value(lIndex)
                        Else
                            '加载数据维护参数
                            If updateDic IsNot Nothing Then
                                If updateDic.ContainsKey(pField.Name) Then
                                    split = updateDic.Item(pField.Name).split
                                    Select Case split
                                        Case StringTable.GetString(14094)
                                            '按比例复制
                                            If IsNumeric(pOrigFeature.Value(lIndex)) Then
                                                pInsertFeatureBuffer.Value(lIndex) = CDbl(pOrigFeature.Value(lIndex)) * dRatio
                                            Else
                                                pInsertFeatureBuffer.Value(lIndex) = pOrigFeature.Value(lIndex)
                                            End If
                                        Case Else
                                            pInsertFeatureBuffer.Value(lIndex) = pOrigFeature.Value(lIndex)
                                    End Select
                                Else
                                    '字典中无此字段，直接赋值
                                    pInsertFeatureBuffer.Value(lIndex) = pOrigFeature.Value(lIndex)
                                End If
                            Else
                                '直接插值
                                pInsertFeatureBuffer.Value(lIndex) = pOrigFeature.Value(lIndex)
                            End If
                        End If
                    End If
                Next

                pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)
                Return True

            Catch ex As Exception
                MsgBox(Err.Description + StringTable.GetString(14115))
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Adds a vertex to one polygon or polyline feature at pPoint using SplitAtPoint, writes
        ''' the shape back through pFeatureCursor.UpdateFeature, and reports the chosen vertex in
        ''' pInsertPoint. pFeatureCursor must be an update cursor positioned on pFeature. An empty
        ''' or zero-length shape, or a failed split, leaves the feature untouched and still returns
        ''' True. Only an exception returns False.
        ''' </summary>
        Public Function ET_InsertVertex(ByVal pFeatureCursor As IFeatureCursor, _
                                        ByVal pFeature As IFeature, _
                                        ByVal pPoint As IPoint, _
                                        ByVal dSearchTol As Double, _
                                        ByVal pRefresh As IInvalidArea, _
                                        ByRef pInsertPoint As IPoint, _
                                        ByVal bSame As Boolean) As Boolean

            Try
                Dim pGeometry As IGeometry
                Dim pPolycurve As IPolycurve
                Dim pPoint1 As IPoint
                Dim pPoint2 As IPoint
                Dim pProximOp As IProximityOperator
                Dim pSegment As ISegment
                Dim pPolygon As IPolygon2
                Dim pPolyline As IPolyline
                Dim pSegmentCol As ISegmentCollection
                Dim pGeometryCol As IGeometryCollection
                Dim bSplitSuccess As Boolean
                Dim d1 As Double
                Dim d2 As Double
                Dim iPartIndex As Integer
                Dim iVertexIndex As Integer
                Dim i As Integer
                Dim b As Boolean

                pProximOp = pPoint
                i = 0
                If pFeature.Shape.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    pGeometry = pFeature.Shape
                    If pGeometry.IsEmpty = True Then GoTo 10
                    pPolygon = pFeature.Shape
                    pRefresh.Add(pPolygon)
                    pGeometryCol = pPolygon
                    If pPolygon.Length <= 0 Then GoTo 10

                    pPolycurve = pPolygon
                    ' bSame True keeps the vertex exactly at pPoint, because projection is off.
                    ' bSame False first projects pPoint onto the curve. The third argument False
                    ' forbids creating a new part, so the split only adds a vertex within an
                    ' existing part.
                    If bSame = True Then
                        b = False
                    Else
                        b = True
                    End If
                    pPolycurve.SplitAtPoint(pPoint, b, False, bSplitSuccess, iPartIndex, iVertexIndex)
                    If bSplitSuccess = False Then
                        GoTo 10
                    End If
                    pSegmentCol = pPolycurve
                    pSegment = pSegmentCol.Segment(iVertexIndex)
                    pPoint1 = pSegment.FromPoint
                    pPoint2 = pSegment.ToPoint
                    ' When projecting, the reported point is whichever end of the segment at the
                    ' returned index lies nearer to pPoint, and equal distances pick FromPoint.
                    ' Example: distances of 1.5 and 0.2 select ToPoint.
                    If bSame = True Then
                        pInsertPoint = pPoint
                    Else
                        d1 = pProximOp.ReturnDistance(pPoint1)
                        d2 = pProximOp.ReturnDistance(pPoint2)
                        If d1 > d2 Then
                            pInsertPoint = pPoint2
                        Else
                            pInsertPoint = pPoint1
                        End If
                    End If
                    ' pFeature.Shape is reassigned before UpdateFeature so that the cursor writes
                    ' the split geometry.
                    pFeature.Shape = pPolycurve
                    pFeatureCursor.UpdateFeature(pFeature)
10:                 GoTo 11
                End If

                ' Polygons never reach this branch: label 10 jumps straight to the shared return.
                ' This branch works on ShapeCopy and adds the copy to the redraw area before
                ' checking for an empty or zero-length line.
                If Not pFeature.Shape Is Nothing Then
                    pGeometry = pFeature.Shape
                    pPolyline = pFeature.ShapeCopy
                    pRefresh.Add(pPolyline)
                    If pGeometry.IsEmpty = True Then GoTo 11
                    If pPolyline.Length <= 0 Then GoTo 11
                    pPolycurve = pPolyline

                    If bSame = True Then
                        b = False
                    Else
                        b = True
                    End If
                    pPolycurve.SplitAtPoint(pPoint, b, False, bSplitSuccess, iPartIndex, iVertexIndex)

                    If bSplitSuccess = False Then
                        GoTo 11
                    End If

                    pSegmentCol = pPolycurve
                    pSegment = pSegmentCol.Segment(iVertexIndex)
                    pPoint1 = pSegment.FromPoint
                    pPoint2 = pSegment.ToPoint
                    If bSame = True Then
                        pInsertPoint = pPoint
                    Else
                        d1 = pProximOp.ReturnDistance(pPoint1)
                        d2 = pProximOp.ReturnDistance(pPoint2)
                        If d1 > d2 Then
                            pInsertPoint = pPoint2
                        Else
                            pInsertPoint = pPoint1
                        End If
                    End If
                    pFeature.Shape = pPolycurve
                    pFeatureCursor.UpdateFeature(pFeature)
                End If
11:             Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14146), MsgBoxStyle.OkOnly)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Snaps every non-empty shape in the class to its spatial reference and writes it back
        ''' through an update cursor over all features, showing progress on the status bar. Returns
        ''' False for an empty class and True after a complete pass.
        ''' </summary>
        Public Function ET_ValidateEdits(ByVal pFeatureClass As IFeatureClass, ByVal pApp As IApplication) As Boolean
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pGeometry As IGeometry
            Dim bReturn As Boolean
            Dim fCount As Integer
            Dim j As Integer
            Dim fStep As Integer

            Try
                fCount = pFeatureClass.FeatureCount(Nothing)
                If fCount = 0 Then
                    Return False
                End If
                Dim pStatusBar As IStatusBar
                Dim pProgressBar As IStepProgressor
                pStatusBar = pApp.StatusBar
                pProgressBar = pStatusBar.ProgressBar
                ' StepValue is about one hundredth of the count. CInt rounds halves to even, so
                ' 250 features give 2, and fewer than 50 features give 0. Position is also set
                ' directly from j on every pass, so the bar follows the loop either way.
                fStep = CInt(fCount / 100)
                pProgressBar.MinRange = 1
                pProgressBar.MaxRange = fCount + 1
                pProgressBar.StepValue = fStep
                pFeatureCursor = pFeatureClass.Update(Nothing, False)
                pFeature = pFeatureCursor.NextFeature
                j = 0
                bReturn = True
                Do Until pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pGeometry = pFeature.ShapeCopy
                        ' An empty shape jumps to label 10, which skips the update but still
                        ' advances the progress bar and the cursor.
                        If pGeometry.IsEmpty Then GoTo 10
                        pGeometry.SnapToSpatialReference()
                        pFeature.Shape = pGeometry
                        pFeatureCursor.UpdateFeature(pFeature)

                    End If
10:                 If fCount > j Then
                        pProgressBar.Position = j
                        pProgressBar.Message = StringTable.GetString(14175) + Str(j)
                        pProgressBar.Step()
                        pProgressBar.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature
                    j = j + 1
                Loop
                pProgressBar.Hide()
                Return True
            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14222), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Applies the licence gate, then delegates to ET_InsertVertex. This wrapper has no Try
        ''' block, so an exception from FeatureCount reaches the caller instead of a message box.
        ''' </summary>
        Public Function ET_InsertVertexRun(ByVal pFeatureCursor As IFeatureCursor, ByVal pFLayer As IFeatureLayer, ByVal pFeature As IFeature, ByVal pPoint As IPoint, _
                                           ByVal dSearchTol As Double, ByVal pRefresh As IInvalidArea, ByRef pInsertPoint As IPoint, ByVal bSame As Boolean, _
                                           ByVal pApp As IApplication) As Boolean
            Dim bReturn As Boolean
            Dim iCount As Integer
            Dim pFClass As IFeatureClass

            pFClass = pFLayer.FeatureClass
            iCount = pFClass.FeatureCount(Nothing)
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If iCount >= 100 Then
                    Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(11171), MsgBoxStyle.OkOnly)
                    Return False
                End If
            End If
            bReturn = ET_InsertVertex(pFeatureCursor, pFeature, pPoint, dSearchTol, pRefresh, pInsertPoint, bSame)
            Return bReturn

        End Function

        ''' <summary>
        ''' Rebuilds each feature from pFeatureCursor by passing every ring or path to
        ''' GeometryTools.ET_RemoveSegments with pEnv. The segments it returns are gathered into a
        ''' new polygon or polyline that carries the class's Z and M flags and replaces the shape
        ''' through Store. The class's ShapeType chooses the branch, and any class that is not a
        ''' polygon class takes the polyline branch.
        ''' </summary>
        Public Function ET_DeleteMultiVertices(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal pEnv As IEnvelope, _
                                               ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
            Try
                Dim pNewGeometryCol As IGeometryCollection
                Dim i As Integer
                Dim iIndex As Integer
                Dim pGeometry As IGeometry
                Dim pGeometryCol As IGeometryCollection
                Dim pMAware As IMAware
                Dim pNewSegmentCol As ISegmentCollection
                Dim pPath As IPath
                Dim pPolygon As IPolygon2
                Dim pPolyline As IPolyline
                Dim pRing As IRing
                Dim pSegmentCol As ISegmentCollection
                Dim pZAware As IZAware
                Dim bMAware As Boolean
                Dim bZAware As Boolean
                Dim pFeature As IFeature
                Dim pFClass As IFeatureClass
                Dim pNewGeometry As IGeometry

                pFClass = pFLayer.FeatureClass
                bZAware = LayerUtilities.ET_HasZ(pFClass)
                bMAware = LayerUtilities.ET_HasM(pFClass)
                pFeature = pFeatureCursor.NextFeature
                i = 0
                If pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    Do Until pFeature Is Nothing
                        If Not pFeature.Shape Is Nothing Then
                            pGeometry = pFeature.Shape
                            If Not pGeometry.IsEmpty Then
                                pPolygon = pFeature.Shape
                                ' The old shape is added to the redraw area before it is replaced.
                                pRefresh.Add(pPolygon)
                                pGeometryCol = pPolygon
                                If pPolygon.Length > 0 Then
                                    pNewGeometryCol = New Polygon
                                    pZAware = pNewGeometryCol
                                    pMAware = pNewGeometryCol
                                    pZAware.ZAware = bZAware
                                    pMAware.MAware = bMAware
                                    ' A ring of zero length, or one for which the helper returns
                                    ' Nothing, is left out of the rebuilt polygon. If every ring
                                    ' is dropped, an empty shape is stored.
                                    For iIndex = 0 To pGeometryCol.GeometryCount - 1
                                        pRing = pGeometryCol.Geometry(iIndex)
                                        If pRing.Length > 0 Then
                                            pSegmentCol = pRing
                                            pNewSegmentCol = GeometryTools.ET_RemoveSegments(pSegmentCol, pEnv, StringTable.GetString(9092))
                                            If Not pNewSegmentCol Is Nothing Then
                                                pNewGeometry = pNewSegmentCol
                                                pNewGeometryCol.AddGeometries(1, pNewGeometry)
                                            End If
                                        End If
                                    Next
                                    pFeature.Shape = pNewGeometryCol
                                    pFeature.Store()
                                End If
                            End If
                        End If
                        pFeature = pFeatureCursor.NextFeature
                        i = i + 1
                    Loop
                Else
                    Do Until pFeature Is Nothing
                        If Not pFeature.Shape Is Nothing Then
                            pGeometry = pFeature.Shape
                            pPolyline = pFeature.ShapeCopy
                            pRefresh.Add(pPolyline)
                            If Not pGeometry.IsEmpty Then
                                If pPolyline.Length > 0 Then
                                    pNewGeometryCol = New Polyline
                                    pZAware = pNewGeometryCol
                                    pMAware = pNewGeometryCol
                                    pZAware.ZAware = bZAware
                                    pMAware.MAware = bMAware
                                    pGeometryCol = pFeature.Shape
                                    ' The paths are read from pFeature.Shape itself; pPolyline, a
                                    ' copy, served only for the redraw and the length check. The
                                    ' same rules for dropping parts apply as for rings.
                                    For iIndex = 0 To pGeometryCol.GeometryCount - 1
                                        pPath = pGeometryCol.Geometry(iIndex)
                                        If pPath.Length > 0 Then
                                            pSegmentCol = pPath
                                            pNewSegmentCol = GeometryTools.ET_RemoveSegments(pSegmentCol, pEnv, StringTable.GetString(9107))
                                            If Not pNewSegmentCol Is Nothing Then
                                                pNewGeometry = pNewSegmentCol
                                                pNewGeometryCol.AddGeometries(1, pNewGeometry)
                                            End If
                                        End If
                                    Next
                                    pFeature.Shape = pNewGeometryCol
                                    pFeature.Store()
                                End If
                            End If
                        End If
                        pFeature = pFeatureCursor.NextFeature
                        i = i + 1
                    Loop
                End If
                Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Deletes every feature returned by pFeatureCursor, first adding each non-empty shape to
        ''' the redraw area, and shows progress. A feature with no shape or an empty shape is
        ''' deleted too, because both paths reach the Delete call. The cursor is not released here,
        ''' so it stays owned by the caller.
        ''' </summary>
        Public Function ET_QuickDelete(ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal sSource As String, ByVal pApp As IApplication) As Boolean
            '快速删除
            Dim pFeature As IFeature
            Dim pGeometry As IGeometry
            Dim i As Integer
            Dim iStep As Integer
            Dim pProgressBar As IStepProgressor
            Dim pStatusBar As IStatusBar
            Dim lErrNumber As Integer
            Try

                pStatusBar = pApp.StatusBar
                pProgressBar = pStatusBar.ProgressBar
                ' fCount drives only the progress bar. The loop runs until the cursor is
                ' exhausted, and the fCount > i test stops bar updates once i reaches fCount.
                iStep = CInt(fCount / 100)
                pProgressBar.MinRange = 1
                pProgressBar.MaxRange = fCount + 1
                pProgressBar.StepValue = iStep

                pFeature = pFeatureCursor.NextFeature
                i = 0
                lErrNumber = 1
                Do Until pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        pGeometry = pFeature.ShapeCopy
                        If pGeometry.IsEmpty Then GoTo 10
                        pRefresh.Add(pGeometry)
                    End If
10:                 lErrNumber = 2
                    pFeature.Delete()
                    lErrNumber = 3
                    If fCount > i Then
                        pProgressBar.Position = i
                        pProgressBar.Message = StringTable.GetString(14257) + Str(i)
                        pProgressBar.Step()
                        pProgressBar.Show()
                    End If
                    pFeature = pFeatureCursor.NextFeature
                    i = i + 1
                Loop
                pProgressBar.Hide()
                Return True

            Catch ex As Exception
                ' In the message, lErrNumber 1 means the shape was being read, 2 means Delete, and
                ' 3 means the progress update after it.
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14296) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Moves one end of each listed polyline to pPoint. fDic maps an OID to a tag: string-table
        ''' entry 14333 moves the from-end, 14336 the to-end, and 14339 both ends; any other tag
        ''' stores the line unchanged. The moved end keeps its own Z and M. A Nothing fDic returns
        ''' True without edits.
        ''' </summary>
        Public Function ET_UpdateShared(ByVal pFeatureClass As IFeatureClass, ByVal pPoint As IPoint, ByVal fDic As Dictionary(Of Integer, String), ByVal pApp As IApplication) As Boolean
            '更新公共端点
            Dim iCount As Integer
            Dim sEnd As String
            Dim pZ2 As Double
            Dim pZ1 As Double
            Dim pM1 As Double
            Dim pM2 As Double
            Dim pFeature As IFeature
            Dim pPolyline As IPolyline
            Dim pZAware As IZAware
            Dim bZAware As Boolean
            Dim pMAware As IMAware
            Dim bMAware As Boolean
            Dim fID As Integer

            Dim pFidcollection As Dictionary(Of Integer, String).KeyCollection

            Try

                iCount = pFeatureClass.FeatureCount(Nothing)
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(11171), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                End If
                bZAware = LayerUtilities.ET_HasZ(pFeatureClass)
                bMAware = LayerUtilities.ET_HasM(pFeatureClass)

                If fDic Is Nothing Then

                Else

                    pFidcollection = fDic.Keys
                    For Each fID In pFidcollection
                        sEnd = fDic.Item(fID)
                        pFeature = pFeatureClass.GetFeature(fID)
                        ' Every listed OID must exist and hold a polyline. Otherwise the cast or
                        ' GetFeature throws, and the Catch returns False even though features
                        ' earlier in the loop are already stored.
                        pPolyline = pFeature.Shape
                        ' Both ends' values are read before any end moves, so the both-ends case
                        ' can still use the original from-end Z and M.
                        If bZAware Then
                            ' The caller's pPoint is made Z- or M-aware here, and its Z or M is
                            ' overwritten for each matching feature. After the loop it carries the
                            ' values of the last one edited.
                            pZAware = pPoint
                            pZAware.ZAware = True
                            pZ1 = pPolyline.FromPoint.Z
                            pZ2 = pPolyline.ToPoint.Z
                        End If
                        If bMAware Then
                            pMAware = pPoint
                            pMAware.MAware = True
                            pM1 = pPolyline.FromPoint.M
                            pM2 = pPolyline.ToPoint.M
                        End If

                        Select Case sEnd
                            Case StringTable.GetString(14333)
                                If bZAware Then
                                    pPoint.Z = pZ1
                                End If
                                If bMAware Then
                                    pPoint.M = pM1
                                End If
                                pPolyline.FromPoint = pPoint

                            Case StringTable.GetString(14336)
                                If bZAware Then
                                    pPoint.Z = pZ2
                                End If
                                If bMAware Then
                                    pPoint.M = pM2
                                End If
                                pPolyline.ToPoint = pPoint

                            ' In the closed-line case both ends go to pPoint with the from-end's Z
                            ' and M. Example: a loop line whose ends met at one spot now starts
                            ' and ends at pPoint.
                            Case StringTable.GetString(14339)
                                If bZAware Then
                                    pPoint.Z = pZ1
                                End If
                                If bMAware Then
                                    pPoint.M = pM1
                                End If
                                pPolyline.FromPoint = pPoint
                                pPolyline.ToPoint = pPoint

                        End Select
                        pFeature.Shape = pPolyline
                        pFeature.Store()
                    Next
                End If
                Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Moves one vertex of each listed polygon to pPoint. fDic maps an OID to a string holding
        ''' a ring index and a vertex index separated by string-table entry 12021. The target ring
        ''' is rebuilt segment by segment, with the two segments that meet at that vertex edited;
        ''' the other rings are copied as they are. The rebuilt polygon replaces the shape.
        ''' </summary>
        Public Function ET_UpdateSharedPolygon(ByVal pFeatureClass As IFeatureClass, _
                                               ByVal pPoint As IPoint, _
                                               ByVal fDic As Dictionary(Of Integer, String), _
                                               ByVal pApp As IApplication) As Boolean

            Try
                Dim pGeometryCol1 As IGeometryCollection
                Dim iSegIndex As Integer
                Dim iFID As Integer
                Dim iIndex As Integer
                Dim iRingIndex As Integer
                Dim fIndex As Integer
                Dim iNextIndex As Integer
                Dim iVertexIndex As Integer
                Dim pPointCol As IPointCollection
                Dim pFeature As IFeature
                Dim pGeometryCol As IGeometryCollection
                Dim pMAware As IMAware
                Dim pSegmentCol1 As ISegmentCollection
                Dim pPolygon As IPolygon
                Dim pRing As IRing
                Dim pSegment As ISegment
                Dim pSegment1 As ISegment
                Dim pSegmentCol As ISegmentCollection
                Dim pZAware As IZAware
                Dim sID As String
                Dim bMAware As Boolean
                Dim bZAware As Boolean
                Dim iCount As Integer

                iCount = pFeatureClass.FeatureCount(Nothing)
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(11171), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                End If
                bZAware = LayerUtilities.ET_HasZ(pFeatureClass)
                bMAware = LayerUtilities.ET_HasM(pFeatureClass)

                If fDic IsNot Nothing Then
                    For Each iFID In fDic.Keys
                        sID = fDic.Item(iFID)

                        ' CInt throws on a malformed part, and a missing part throws on indexing;
                        ' the Catch turns either into False. A ring index beyond the ring count
                        ' matches no ring, so the shape is rewritten unchanged.
                        iRingIndex = CInt(Split(sID, StringTable.GetString(12021))(0))
                        iVertexIndex = CInt(Split(sID, StringTable.GetString(12021))(1))

                        pFeature = pFeatureClass.GetFeature(iFID)
                        pPolygon = pFeature.Shape
                        pGeometryCol1 = New Polygon
                        pZAware = pGeometryCol1
                        pZAware.ZAware = bZAware
                        pMAware = pGeometryCol1
                        pMAware.MAware = bMAware
                        pGeometryCol = pFeature.Shape

                        For iIndex = 0 To pGeometryCol.GeometryCount - 1
                            pRing = pGeometryCol.Geometry(iIndex)

                            If iIndex = iRingIndex Then
                                pSegmentCol = pRing
                                pPointCol = pRing
                                ' A ring's first and last points coincide, so either index moves
                                ' the start of segment 0 and the end of the last segment. Example:
                                ' a closed ring of 5 points has 4 segments, so vertex 0 or vertex
                                ' 4 edits segments 0 and 3.
                                If iVertexIndex = 0 Or iVertexIndex = (pPointCol.PointCount - 1) Then
                                    fIndex = 0
                                    iNextIndex = pSegmentCol.SegmentCount - 1

                                    pSegment = pSegmentCol.Segment(fIndex)
                                    If bZAware Then
                                        pZAware = pPoint
                                        pZAware.ZAware = True
                                        pPoint.Z = pSegment.FromPoint.Z
                                    End If
                                    If bMAware Then
                                        pMAware = pPoint
                                        pMAware.MAware = True
                                        pPoint.M = pSegment.FromPoint.M
                                    End If
                                    pSegment.FromPoint = pPoint
                                    pSegment1 = pSegmentCol.Segment(iNextIndex)
                                    pSegment1.ToPoint = pPoint
                                Else
                                    ' An inner vertex v is where segment v-1 ends and segment v
                                    ' starts. Example: vertex 2 edits segments 1 and 2. Z and M
                                    ' are taken from the existing vertex, so only X and Y change.
                                    fIndex = iVertexIndex - 1
                                    iNextIndex = iVertexIndex

                                    pSegment = pSegmentCol.Segment(fIndex)
                                    If bZAware Then
                                        pZAware = pPoint
                                        pZAware.ZAware = True
                                        pPoint.Z = pSegment.ToPoint.Z
                                    End If
                                    If bMAware Then
                                        pMAware = pPoint
                                        pMAware.MAware = True
                                        pPoint.M = pSegment.ToPoint.M
                                    End If
                                    pSegment.ToPoint = pPoint
                                    pSegment1 = pSegmentCol.Segment(iNextIndex)
                                    pSegment1.FromPoint = pPoint
                                End If

                                ' The new ring takes the edited segment objects at fIndex and
                                ' iNextIndex and the ring's own segments elsewhere, and its Z and
                                ' M flags match the class.
                                pSegmentCol1 = New Ring
                                pZAware = pSegmentCol1
                                pZAware.ZAware = bZAware
                                pMAware = pSegmentCol1
                                pMAware.MAware = bMAware

                                For iSegIndex = 0 To pSegmentCol.SegmentCount - 1
                                    If iSegIndex = fIndex Then
                                        pSegmentCol1.AddSegment(pSegment)
                                    ElseIf iSegIndex = iNextIndex Then
                                        pSegmentCol1.AddSegment(pSegment1)
                                    Else
                                        pSegmentCol1.AddSegment(pSegmentCol.Segment(iSegIndex))
                                    End If
                                Next
                                pGeometryCol1.AddGeometry(pSegmentCol1)

                            Else

                                pGeometryCol1.AddGeometry(pRing)

                            End If
                        Next

                        pFeature.Shape = pGeometryCol1
                        pFeature.Store()
                    Next
                End If
                Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Copies features from the layer named sSourceLayerName into pFLayer, projecting each
        ''' shape into the target's spatial reference. The pair of source and target shape types
        ''' picks the path. Into a polygon target, shapes go through AttributeUtilities or
        ''' PolygonBuilder. Into a line target, they go through the polygon-as-line or line-add
        ''' helpers with bAdd and sAction. A target that is neither polygon nor polyline returns
        ''' False.
        ''' </summary>
        Public Function ET_CopySelectedFromLayer(ByVal pFLayer As IFeatureLayer, ByVal sSourceLayerName As String, ByVal pRefresh As IInvalidArea, ByVal pEnv As IEnvelope, ByVal sPlPlA As String, _
                                                 ByVal sPlPgA As String, ByVal sPgPlA As String, ByVal sPgPgA As String, ByVal dBuf As Double, _
                                                 ByVal pApp As IApplication, ByVal bOver As Boolean, Optional ByVal fCount As Integer = 0) As Boolean
            '拷贝选中要素
            Dim bAdd As Boolean
            Dim bSourcePolygon As Boolean
            Dim bTargetPolygon As Boolean
            Dim dBuffer As Double
            Dim iAttributeMode As Integer
            Dim lErrNumber As Integer
            Dim bReturn As Boolean
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pGeometryOut As IGeometry
            Dim pInPolygon As IPolygon
            Dim pTopologicalOperator As ITopologicalOperator
            Dim sAction As String = StringTable.GetString(2122)

            Try
                Dim iStep As Integer
                Dim iProgress As Integer
                Dim iCount As Integer
                Dim pInGeoDataset As IGeoDataset
                Dim pInSpatialRef As ISpatialReference
                Dim pFClass As IFeatureClass
                Dim pGeoDataset As IGeoDataset
                Dim pUpdateSpatialRef As ISpatialReference
                Dim pStepProgressor As IStepProgressor
                Dim pStatusbar As IStatusBar
                Dim pInFClass As IFeatureClass
                Dim pInFeature As IFeature
                Dim pSourceLayer As IFeatureLayer

                ' The source layer is looked up by name. If no layer is found, the following
                ' property access throws, and the Catch reports marker 0.
                pSourceLayer = LayerUtilities.GetFeatureLayerByName(sSourceLayerName)
                pInFClass = pSourceLayer.FeatureClass
                pInGeoDataset = pInFClass
                pInSpatialRef = pInGeoDataset.SpatialReference
                pFClass = pFLayer.FeatureClass
                pGeoDataset = pFClass
                pUpdateSpatialRef = pGeoDataset.SpatialReference

                iCount = pFClass.FeatureCount(Nothing)
                '判断大数据
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(11171), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                End If

                lErrNumber = 1
                ' For a polygon source on a line target, sPlPgA is matched against string-table
                ' entries to set bAdd and sAction. Entries 3040 and 8959 store the line and then
                ' apply actions 3029 and 8948. Entries 3029 and 8948 apply those actions without
                ' storing. Entry 2122, or any unmatched value, only adds.
                If pInFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    bSourcePolygon = True
                    If pFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        bTargetPolygon = False
                        Select Case sPlPgA
                            Case StringTable.GetString(2122)
                                bAdd = True
                                sAction = StringTable.GetString(2122)
                            Case StringTable.GetString(3029)
                                bAdd = False
                                sAction = StringTable.GetString(3029)
                            Case StringTable.GetString(3040)
                                bAdd = True
                                sAction = StringTable.GetString(3029)
                            Case StringTable.GetString(8948)
                                bAdd = False
                                sAction = StringTable.GetString(8948)
                            Case StringTable.GetString(8959)
                                bAdd = True
                                sAction = StringTable.GetString(8948)
                            Case Else
                                bAdd = True
                                sAction = StringTable.GetString(2122)
                        End Select
                    ElseIf pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        bTargetPolygon = True
                        ' For a polygon target, sPgPgA must parse as an integer attribute mode;
                        ' otherwise CInt throws and the Catch returns False.
                        iAttributeMode = CInt(sPgPgA)
                    Else
                        Return False
                    End If
                ElseIf pInFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    bSourcePolygon = False
                    If pFClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        bTargetPolygon = False
                        ' Line to line uses sPlPlA with the same first three entries as the
                        ' polygon-to-line case.
                        Select Case sPlPlA
                            Case StringTable.GetString(2122)
                                bAdd = True
                                sAction = StringTable.GetString(2122)
                            Case StringTable.GetString(3029)
                                bAdd = False
                                sAction = StringTable.GetString(3029)
                            Case StringTable.GetString(3040)
                                bAdd = True
                                sAction = StringTable.GetString(3029)
                            Case Else
                                bAdd = True
                                sAction = StringTable.GetString(2122)
                        End Select
                    ElseIf pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        bTargetPolygon = True
                        iAttributeMode = CInt(sPgPgA)
                        ' dBuffer is set only when sPgPlA equals entry 9038. The loop uses the
                        ' same test to choose the buffer path, so that path never reads an unset
                        ' distance.
                        If sPgPlA = StringTable.GetString(9038) Then
                            dBuffer = dBuf
                        End If
                    Else
                        Return False
                    End If
                End If

                lErrNumber = 3
                ' Without an envelope, the helper supplies a cursor for the source layer using
                ' entry 287. With one, a spatial search of the source class runs in the source's
                ' own spatial reference.
                If pEnv Is Nothing Then
                    pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(fCount, pSourceLayer, StringTable.GetString(287))
                    If pFeatureCursor Is Nothing Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(14344) + pSourceLayer.Name, MsgBoxStyle.OkOnly)
                        Return False
                    End If
                Else
                    '搜索查询图层要素
                    pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pInFClass, pInSpatialRef, StringTable.GetString(266), StringTable.GetString(474))
                End If
                If pFeatureCursor Is Nothing Then       '在图层中查找不到要素
                    Return False
                End If

                pStatusbar = pApp.StatusBar               '显示处理进度
                pStepProgressor = pStatusbar.ProgressBar
                iStep = CInt(fCount / 100)
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = fCount + 1
                pStepProgressor.StepValue = iStep
                pInFeature = pFeatureCursor.NextFeature
                iProgress = 0
                lErrNumber = 4

                Do Until pInFeature Is Nothing
                    If Not pInFeature.Shape Is Nothing Then
                        ' ShapeCopy is used so that projecting and buffering never alter the
                        ' source feature's stored shape.
                        pGeometryOut = pInFeature.ShapeCopy

                        If Not pGeometryOut.IsEmpty Then

                            ' The source spatial reference is assigned first, so Project
                            ' transforms the shape from the source class's system into the
                            ' target's.
                            pGeometryOut.SpatialReference = pInSpatialRef
                            pGeometryOut.Project(pUpdateSpatialRef) 'project geometry to the update spatial reference

                            If bTargetPolygon = True Then
                                If bSourcePolygon = False Then
                                    ' Buffered lines become polygons with copied attributes.
                                    ' Otherwise only lines that ArcObjectHelpers.IsInvalidPolyline
                                    ' accepts are built into polygons, and rejected lines are
                                    ' skipped.
                                    If sPgPlA = StringTable.GetString(9038) Then
                                        pTopologicalOperator = pGeometryOut
                                        pInPolygon = pTopologicalOperator.Buffer(dBuffer)
                                        bReturn = AttributeUtilities.ET_CopyPolygonAttributes(pFLayer, pInPolygon, pInFeature, iAttributeMode, pRefresh)
                                    ElseIf Not ArcObjectHelpers.IsInvalidPolyline(pGeometryOut) Then
                                        bReturn = PolygonBuilder.ET_BuildPolygonFromPolyline(pFLayer, pGeometryOut, pRefresh)
                                    End If
                                Else
                                    bReturn = AttributeUtilities.ET_CopyPolygonAttributes(pFLayer, pGeometryOut, pInFeature, iAttributeMode, pRefresh)
                                End If
                            Else
                                If bSourcePolygon = True Then
                                    pInPolygon = pGeometryOut
                                    bReturn = AttributeUtilities.ET_PolygonAsPolylineCopyAttributes(pFLayer, pInPolygon, pInFeature, pRefresh, fCount, bAdd, sAction, bOver)
                                Else
                                    bReturn = AttributeUtilities.ET_AddPolylineCopyAttributes(pFLayer, pGeometryOut, pInFeature, pRefresh, fCount, bAdd, sAction, bOver)
                                End If
                            End If
                        End If
                    End If
                    ' Progress advances for every source feature, including those skipped for an
                    ' empty shape, and updates stop once iProgress reaches fCount.
                    If fCount > iProgress Then
                        pStepProgressor.Position = iProgress
                        pStepProgressor.Message = StringTable.GetString(14393) + Str(iProgress)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If
                    pInFeature = pFeatureCursor.NextFeature
                    iProgress = iProgress + 1
                Loop
                pStepProgressor.Hide()

                Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14426) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False

            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Variant of ET_AddPolyline that stores the new line through ET_StoreFeature, so values
        ''' from fieldDic are written and an edit session is opened when bEditing is False. It
        ''' differs in three ways: there is no SnapToSpatialReference, Z is reset to a constant 0
        ''' whenever the class has Z, and for sAction 2122 the method returns without touching the
        ''' redraw area.
        ''' </summary>
        Public Function ET_AddPolylineA(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IPolyline, ByVal pRefresh As IInvalidArea, ByVal fCount As Integer, _
    ByVal bAdd As Boolean, ByVal sAction As String, ByVal bOver As Boolean, ByVal fieldDic As Dictionary(Of String, String), ByVal bEditing As Boolean, ByVal pApp As IApplication) As Boolean
            '添加线路
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pZ As IZ
            Dim pZAware As IZAware
            Dim bZAware As Boolean
            Dim bMAware As Boolean
            Dim pMAware As IMAware
            Dim pTopoOperator As ITopologicalOperator2
            Dim dTolerance As Double

            Dim bSplit As Boolean
            Dim pFClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference

            Dim iCount As Integer

            Dim lErrNumber As Long

            Try
                pFClass = pFLayer.FeatureClass
                '判断大数据
                iCount = pFClass.FeatureCount(Nothing)
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        MsgBox(StringTable.GetString(11171))
                        Return False
                    End If
                End If

                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference
                bZAware = LayerUtilities.ET_HasZ(pFClass)
                bMAware = LayerUtilities.ET_HasM(pFClass)
                pTopoOperator = pPolyline
                pTopoOperator.IsKnownSimple = False
                pTopoOperator.Simplify()

                dTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFClass)

                If bZAware Then
                    pZAware = pPolyline
                    pZAware.ZAware = True
                    pZ = pPolyline
                    pZ.SetConstantZ(0)
                End If
                If bMAware Then
                    pMAware = pPolyline
                    pMAware.MAware = True
                End If

                If bAdd = True Then
                    bSplit = ET_StoreFeature(pPolyline, pFClass, bEditing, fieldDic)

                    Select Case sAction
                        Case StringTable.GetString(2122)
                            Return True
                        Case Else
                            ' As in ET_AddPolyline, zero is raised to 1. Here a negative count
                            ' skips both the intersect step and the redraw.
                            If fCount = 0 Then fCount = 1
                            If fCount > 0 Then
                                pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                                bSplit = PolylineOperations.ET_SelectAndIntersect2(pFLayer, pFeatureCursor, fCount, pRefresh, dTolerance, bOver)
                            End If
                    End Select
                Else
                    If fCount > 0 Then
                        '用线要素分割下面的要素
                        pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                        bSplit = PolylineSplitter.ET_SplitWithPolyline2(pFLayer, pFeatureCursor, pPolyline, fCount, pRefresh, dTolerance, bOver)
                    Else
                        pRefresh.Add(pPolyline)
                    End If
                End If
                Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14483) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Stores a point through ET_StoreFeature with the values in fieldDic, then adds it to the
        ''' redraw area. When the class has Z, the point's Z is set to 0 even if it already had one.
        ''' ET_StoreFeature reports its own failures; its result goes into bReturn, and this method
        ''' still returns True.
        ''' </summary>
        Public Function ET_AddPointA(ByVal pFLayer As IFeatureLayer, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea, ByVal fieldDic As Dictionary(Of String, String), ByVal bEditing As Boolean, _
                                     ByVal pApp As IApplication) As Boolean
            '添加点
            Dim pZAware As IZAware
            Dim pMAware As IMAware
            Dim bZAware As Boolean
            Dim bMAware As Boolean
            Dim bReturn As Boolean
            Dim pFClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference

            Dim iCount As Integer

            Dim lErrNumber As Long

            Try
                pFClass = pFLayer.FeatureClass
                iCount = pFClass.FeatureCount(Nothing)
                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If iCount >= 100 Then
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(11171), MsgBoxStyle.OkOnly)
                        Return False
                    End If
                End If
                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference
                bZAware = LayerUtilities.ET_HasZ(pFClass)
                bMAware = LayerUtilities.ET_HasM(pFClass)
                If bZAware Then
                    pZAware = pPoint
                    pZAware.ZAware = True
                    pPoint.Z = 0
                End If
                If bMAware Then
                    pMAware = pPoint
                    pMAware.MAware = True
                End If

                bReturn = ET_StoreFeature(pPoint, pFClass, bEditing, fieldDic)
                pRefresh.Add(pPoint)
                Return True

            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14524) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Variant of ET_AddPolygon with the same five iPriority modes. Each new polygon is written
        ''' by ET_StoreFeature with the values in fieldDic, while clipped existing features are
        ''' still stored directly, and Z and M are not adjusted. Errors are handled with On Error.
        ''' Apart from mode -2, it returns True only when bReturn is True, meaning the last
        ''' ET_StoreFeature call succeeded. Mode -1, and runs that store nothing new, return False.
        ''' </summary>
        Public Function ET_AddPolygonA(ByVal pFLayer As IFeatureLayer, ByVal pNewPolygon As IPolygon, ByVal iPriority As Integer, _
        ByVal pRefresh As IInvalidArea, ByVal fieldDic As Dictionary(Of String, String), ByVal bEditing As Boolean, ByVal pApp As IApplication) As Boolean
            '添加多边形
            Dim bReturn As Boolean
            Dim dTolerance As Double
            Dim iSearchCount As Integer
            Dim dicFeature As Dictionary(Of Integer, IPolygon)
            Dim i As Integer
            Dim j As Integer
            Dim fid As Integer
            Dim iCount As Integer
            Dim pRemainder As IPolygon
            Dim pResultPolygon As IPolygon
            Dim pArea As IArea
            Dim pNewFeature As IFeature
            Dim pFClass As IFeatureClass
            Dim pFeatureCursor As IFeatureCursor
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference
            Dim pResultGBag As IGeometryCollection
            Dim pOverlap As IPolygon
            Dim pPolygon As IPolygon
            Dim pRelOp As IRelationalOperator
            Dim pTopoOperator As ITopologicalOperator2
            Dim pTopoFeature As ITopologicalOperator2
            Dim pTopoOverlap As ITopologicalOperator2
            Dim lErrNumber As Integer
            ' pDifference and pRemainder start as empty polygons, so the IsEmpty tests after the
            ' loops need no Nothing checks. When no feature contributes, nothing new is stored.
            Dim pDifference As IPolygon = New Polygon
            pRemainder = New Polygon
            ' Any error from here on jumps to ErrorHandler, which reports lErrNumber and then
            ' continues at the CleanUp label.
            On Error GoTo ErrorHandler

            pFClass = pFLayer.FeatureClass
            '判断大数据
            iCount = pFClass.FeatureCount(Nothing)

            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If iCount >= 100 Then
                    MsgBox(StringTable.GetString(11171))
                    Return False
                End If
            End If

            pGeoDataset = pFClass
            pSpatialref = pGeoDataset.SpatialReference

            pTopoOperator = pNewPolygon
            pArea = pNewPolygon
            dTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFClass)
            pRefresh.Add(pNewPolygon)

            If iPriority = -2 Then '直接添加
                bReturn = ET_StoreFeature(pNewPolygon, pFClass, bEditing, fieldDic)
                Return True
            End If

            lErrNumber = 1
            ' From here the modes follow ET_AddPolygon step by step; only the writes of new
            ' polygons go through ET_StoreFeature.
            iSearchCount = LayerUtilities.ET_GetFeatureCountByGeometry(pNewPolygon, pFClass, pSpatialref, StringTable.GetString(266))
            If iSearchCount > 0 Then
                '搜索图层
                pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pNewPolygon, pFClass, pSpatialref, StringTable.GetString(266), StringTable.GetString(474))
                Select Case iPriority
                    Case -1
                        pNewFeature = pFeatureCursor.NextFeature
                        Do Until pNewFeature Is Nothing
                            If Not pNewFeature.Shape Is Nothing Then
                                pPolygon = pNewFeature.Shape
                                If Not pPolygon.IsEmpty Then
                                    pTopoFeature = pPolygon
                                    lErrNumber = 2
                                    pDifference = pTopoFeature.Difference(pNewPolygon)
                                    If Not pDifference.IsEmpty Then
                                        pNewFeature.Shape = pDifference
                                        pNewFeature.Store()
                                    Else
                                        pNewFeature.Delete()
                                    End If
                                End If
                            End If
                            pNewFeature = pFeatureCursor.NextFeature
                        Loop
                    Case 0
                        dicFeature = New Dictionary(Of Integer, IPolygon)
                        pNewFeature = pFeatureCursor.NextFeature
                        Do Until pNewFeature Is Nothing
                            If Not pNewFeature.Shape Is Nothing Then
                                pPolygon = pNewFeature.Shape
                                If Not pPolygon.IsEmpty Then
                                    pTopoFeature = pPolygon
                                    pTopoFeature.IsKnownSimple = False
                                    pTopoFeature.Simplify()
                                    pOverlap = pTopoFeature.Intersect(pNewPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                    pTopoOverlap = pOverlap
                                    pTopoOverlap.IsKnownSimple = False
                                    pTopoOverlap.Simplify()
                                    If Not pOverlap.IsEmpty Then
                                        pResultPolygon = pTopoFeature.Union(pOverlap)
                                        dicFeature.Add(pNewFeature.OID, pResultPolygon)
                                    End If
                                    pDifference = pTopoOperator.Difference(pPolygon)
                                    pTopoOperator = pDifference
                                    pTopoOperator.IsKnownSimple = False
                                    pTopoOperator.Simplify()
                                End If
                            End If
                            pNewFeature = pFeatureCursor.NextFeature
                        Loop
                        If Not pDifference.IsEmpty Then
                            bReturn = ET_StoreFeature(pDifference, pFClass, bEditing, fieldDic)
                            If dicFeature.Count > 0 Then
                                For Each fid In dicFeature.Keys
                                    pNewFeature = pFClass.GetFeature(fid)
                                    pNewFeature.Shape = dicFeature.Item(fid)
                                    pNewFeature.Store()
                                Next
                            End If
                        End If
                    Case 1
                        pResultGBag = New GeometryBag
                        pNewFeature = pFeatureCursor.NextFeature
                        Do Until pNewFeature Is Nothing
                            If Not pNewFeature.Shape Is Nothing Then
                                pPolygon = pNewFeature.Shape
                                If Not pPolygon.IsEmpty Then
                                    pTopoFeature = pPolygon
                                    pTopoFeature.IsKnownSimple = False
                                    pTopoFeature.Simplify()
                                    lErrNumber = 11
                                    pOverlap = pTopoOperator.Intersect(pPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                    pTopoOverlap = pOverlap
                                    pTopoOverlap.IsKnownSimple = False
                                    pTopoOverlap.Simplify()
                                    If Not pOverlap.IsEmpty Then
                                        pResultGBag.AddGeometry(pOverlap)
                                    End If
                                    lErrNumber = 12
                                    pDifference = pTopoFeature.Difference(pNewPolygon)
                                    If Not pDifference.IsEmpty Then
                                        pNewFeature.Shape = pDifference
                                        pNewFeature.Store()
                                    Else
                                        pNewFeature.Delete()
                                    End If
                                    pRemainder = pTopoOperator.Difference(pPolygon)
                                    pTopoOperator = pRemainder
                                    pTopoOperator.IsKnownSimple = False
                                    pTopoOperator.Simplify()
                                End If
                            End If
                            pNewFeature = pFeatureCursor.NextFeature
                        Loop
                        For i = 0 To pResultGBag.GeometryCount - 1
                            pPolygon = pResultGBag.Geometry(i)
                            For j = 0 To pResultGBag.GeometryCount - 1
                                If j <> i Then
                                    pOverlap = pResultGBag.Geometry(j)
                                End If
                            Next
                            bReturn = ET_StoreFeature(pPolygon, pFClass, bEditing, fieldDic)
                        Next
                        If Not pRemainder.IsEmpty Then
                            bReturn = ET_StoreFeature(pRemainder, pFClass, bEditing, fieldDic)
                        End If
                    Case 2
                        pNewFeature = pFeatureCursor.NextFeature
                        Do Until pNewFeature Is Nothing
                            If Not pNewFeature.Shape Is Nothing Then
                                pPolygon = pNewFeature.Shape
                                If Not pPolygon.IsEmpty Then
                                    pTopoFeature = pPolygon
                                    pOverlap = pTopoFeature.Intersect(pNewPolygon, esriGeometryDimension.esriGeometry2Dimension)
                                    pTopoOverlap = pOverlap
                                    pTopoOverlap.IsKnownSimple = False
                                    pTopoOverlap.Simplify()
                                    If Not pOverlap.IsEmpty Then
                                        pTopoOperator = pNewPolygon
                                        pNewPolygon = pTopoOperator.Union(pOverlap)
                                    End If
                                    lErrNumber = 2
                                    pDifference = pTopoFeature.Difference(pNewPolygon)
                                    If Not pDifference.IsEmpty Then
                                        pNewFeature.Shape = pDifference
                                        pNewFeature.Store()
                                    Else
                                        pNewFeature.Delete()
                                    End If
                                End If
                            End If
                            pNewFeature = pFeatureCursor.NextFeature
                        Loop
                        If Not pNewPolygon.IsEmpty Then
                            bReturn = ET_StoreFeature(pNewPolygon, pFClass, bEditing, fieldDic)
                        End If
                End Select
            Else
                If iPriority <> -1 Then
                    If Not pNewPolygon.IsEmpty Then
                        bReturn = ET_StoreFeature(pNewPolygon, pFClass, bEditing, fieldDic)
                    End If
                End If
            End If

            ' The cursor is released and cleared here, so the release under the CleanUp label
            ' receives Nothing on the normal path and acts only after an error.
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pFeatureCursor = Nothing
            If bReturn = True Then
                ET_AddPolygonA = True
            End If
' Both the normal path and ErrorHandler end here. The references are cleared and the cursor
' released before the function leaves.
CleanUp:
            pFClass = Nothing
            pNewFeature = Nothing
            pGeoDataset = Nothing
            pSpatialref = Nothing
            pRelOp = Nothing
            pTopoOperator = Nothing
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pPolygon = Nothing
            pDifference = Nothing
            pRemainder = Nothing
            pResultPolygon = Nothing
            pResultGBag = Nothing
            pOverlap = Nothing
            pTopoFeature = Nothing
            pFeatureCursor = Nothing
            ' Exit Function keeps the normal path from running on into ErrorHandler below.
            Exit Function
ErrorHandler:
            MsgBox(Err.Description + StringTable.GetString(14559) + CStr(lErrNumber))
            ET_AddPolygonA = False
            GoTo CleanUp

        End Function

        ''' <summary>
        ''' Creates a feature in pTargetFClass with pGeom and the field values in fieldDic. It is
        ''' stored inside a new edit session when bEditing is False and the name returned by
        ''' ET_GetEditWorkspace differs from entry 14662. A value that fails
        ''' AttributeUtilities.ET_CheckValueIfOK is skipped after a message. A Nothing fieldDic
        ''' makes the For Each throw, and the Catch returns False.
        ''' </summary>
        Public Function ET_StoreFeature(ByVal pGeom As IGeometry, _
                                        ByVal pTargetFClass As IFeatureClass, _
                                        ByVal bEditing As Boolean, _
                                        ByVal fieldDic As Dictionary(Of String, String)) As Boolean

            Dim bHasField As Boolean
            Dim bFieldBelong As Boolean
            Dim bValueOK As Boolean
            Dim lErrNumber As Integer
            Dim pFeatureID As Integer
            Dim iXFieldIdx As Integer
            Dim dicXField As Dictionary(Of Integer, String)
            Dim sKey As String
            Dim iFieldIdx As Integer
            Dim pFeature As IFeature
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pField As IField
            Dim FieldName As String
            Dim pXFieldName As String = ""
            Dim pWEdit As IWorkspaceEdit = Nothing
            Dim bSessionStarted As Boolean = False

            Try
                ' pFeatureID is passed to ET_HasField, and ET_FieldBelong supplies a field name.
                ' That field receives pFeatureID on the new feature only when both helpers report
                ' True.
                bHasField = AttributeUtilities.ET_HasField(pTargetFClass, pFeatureID)
                If bHasField Then
                    dicXField = New Dictionary(Of Integer, String)
                    bFieldBelong = AttributeUtilities.ET_FieldBelong(pTargetFClass, dicXField, pXFieldName)
                    If bFieldBelong Then
                        iXFieldIdx = pTargetFClass.FindField(pXFieldName)
                    End If
                End If

                pFeature = pTargetFClass.CreateFeature
                If bFieldBelong Then
                    pFeature.Value(iXFieldIdx) = pFeatureID
                End If

                lErrNumber = 1
                Dim fvalue As String
                Dim oValue As Object
                For Each sKey In fieldDic.Keys
                    FieldName = sKey
                    lErrNumber = 11
                    iFieldIdx = pTargetFClass.FindField(FieldName)
                    If iFieldIdx <> -1 Then
                        pField = pTargetFClass.Fields.Field(iFieldIdx)
                        lErrNumber = 12
                        fvalue = fieldDic.Item(sKey)
                        ' A value whose upper-case form equals entry 14598 is treated as null.
                        ' Nulls are written only to nullable fields, and the field from
                        ' ET_FieldBelong keeps pFeatureID instead of receiving the null.
                        If UCase(fvalue) = StringTable.GetString(14598) Then
                            oValue = System.DBNull.Value
                        Else
                            oValue = fvalue
                        End If
                        lErrNumber = 13
                        If IsDBNull(oValue) Then
                            If pField.IsNullable Then
                                If bFieldBelong Then
                                    If iFieldIdx = iXFieldIdx Then
                                        pFeature.Value(iXFieldIdx) = pFeatureID
                                    Else
                                        pFeature.Value(iFieldIdx) = oValue
                                    End If
                                Else
                                    pFeature.Value(iFieldIdx) = oValue
                                End If
                            End If
                        Else
                            bValueOK = AttributeUtilities.ET_CheckValueIfOK(pTargetFClass, FieldName, oValue)
                            If bValueOK Then
                                ' esriFieldType orders SmallInteger, Integer, Single and Double
                                ' below String, so this branch covers the numeric fields, which
                                ' take the value only when IsNumeric accepts the text. A date
                                ' field gets CDate of the value when IsDate accepts it. Any other
                                ' field type receives nothing.
                                If pField.Type < esriFieldType.esriFieldTypeString Then
                                    If IsNumeric(fvalue) Then
                                        pFeature.Value(iFieldIdx) = oValue
                                    End If
                                ElseIf pField.Type = esriFieldType.esriFieldTypeString Then
                                    pFeature.Value(iFieldIdx) = oValue
                                ElseIf pField.Type = esriFieldType.esriFieldTypeDate Then
                                    If IsDate(fvalue) Then
                                        pFeature.Value(iFieldIdx) = CDate(oValue)
                                    End If
                                End If
                            Else
                                '字段值不符合要求，不赋值
                                Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(14611) + FieldName, MsgBoxStyle.OkOnly)
                            End If
                        End If
                        lErrNumber = 19
                    End If
                Next

                pFeature.Shape = pGeom
                Dim pEditWorkspace As IWorkspace
                Dim sEditName As String = ""
                lErrNumber = 2
                ' ET_GetEditWorkspace also returns sEditName, and comparing it with entry 14662
                ' decides below whether this method may open a session.
                pEditWorkspace = LayerUtilities.ET_GetEditWorkspace(pTargetFClass, sEditName)
                lErrNumber = 21
                pWEdit = pEditWorkspace
                lErrNumber = 3
                ' When the caller is already editing, its session is used. Otherwise a session
                ' with undo and one edit operation are opened around Store. The feature row was
                ' created before this point, so only Store runs inside the session.
                If bEditing = True Then
                Else
                    If sEditName <> StringTable.GetString(14662) Then
                        pWEdit.StartEditing(True)
                        pWEdit.StartEditOperation()
                        bSessionStarted = True
                    End If
                End If
                lErrNumber = 4
                If sEditName = StringTable.GetString(14662) Then
                    pFeature.Store()
                Else
                    pFeature.Store()
                End If

                lErrNumber = 5
                If bEditing = True Then

                Else
                    If sEditName <> StringTable.GetString(14662) Then
                        pWEdit.StopEditOperation()
                        pWEdit.StopEditing(True)
                    End If
                End If
                lErrNumber = 6
                Return True

            Catch ex As Exception
                MsgBox(Err.Description + StringTable.GetString(14669) + CStr(lErrNumber))
                ' Only a session opened here is aborted and then stopped without saving; a
                ' caller's session is left untouched.
                If bSessionStarted Then
                    pWEdit.AbortEditOperation()
                    pWEdit.StopEditing(False)
                End If
                Return False

            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)

            End Try

        End Function

        ''' <summary>
        ''' Stores a point directly as a new feature. In a Z class a point without Z gets Z 0 and a
        ''' point with Z keeps it; Z is switched off for a class without Z. M awareness is set to
        ''' exactly the class flag, and the point is added to the redraw area before Store.
        ''' </summary>
        Public Function ET_AddPoint(ByVal pFLayer As IFeatureLayer, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea) As Boolean
            '添加点
            Dim bHasZs As Boolean
            Dim bHasMs As Boolean
            Dim pZAware As IZAware
            Dim pMAware As IMAware
            Dim pFClass As IFeatureClass
            Dim pGeoDataset As IGeoDataset
            Dim pSpatialref As ISpatialReference
            Dim pNewFeature As IFeature
            Dim pFeatureCursor As IFeatureCursor = Nothing

            Dim lErrNumber As Integer

            Try
                pFClass = pFLayer.FeatureClass
                bHasZs = LayerUtilities.ET_HasZ(pFClass)
                bHasMs = LayerUtilities.ET_HasM(pFClass)
                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference

                pZAware = pPoint
                pMAware = pPoint
                If bHasZs = True Then
                    If Not pZAware.ZAware Then
                        pZAware.ZAware = True
                        pPoint.Z = 0
                    End If
                Else
                    pZAware.ZAware = False
                End If
                pMAware.MAware = bHasMs
                pRefresh.Add(pPoint)

                pNewFeature = pFClass.CreateFeature
                lErrNumber = 5
                pNewFeature.Shape = pPoint
                pNewFeature.Store()
                lErrNumber = 6
                Return True
            Catch ex As Exception
                Dim msgret As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(14708) + CStr(lErrNumber), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        ''' <summary>
        ''' Builds polygons from the selected lines of pSourceLayer and writes each into pFLayer
        ''' through ET_AddPolygon with iPriority, showing progress. The source must be a polyline
        ''' layer. An empty selection or an empty build result stops the run with a message and
        ''' False.
        ''' </summary>
        Public Function ET_BuildPolygonRun(ByVal pFLayer As IFeatureLayer, ByVal pSourceLayer As IFeatureLayer, ByVal dFuzzy As Double, ByVal iPriority As Integer, ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean
            '快速生成所有面图形

            Dim fCount As Integer
            Dim fCount1 As Integer      '要素总数
            Dim iCount As Integer       '循环数
            Dim bReturn As Boolean
            Dim fStep As Integer
            Dim pFClass As IFeatureClass
            Dim pSpatialref As ISpatialReference
            Dim pGeoDataset As IGeoDataset
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pGeoCollection As IGeometryCollection
            Dim pGeoCollection1 As IGeometryCollection
            Dim pPolygon As IPolygon
            Dim pTopologicalOperator As ITopologicalOperator2
            Dim pStepProgressor As IStepProgressor
            Dim pStatusbar As IStatusBar
            Dim iStep As Integer

            Try

                pFClass = pFLayer.FeatureClass
                pGeoDataset = pFClass
                pSpatialref = pGeoDataset.SpatialReference
                fCount1 = pFClass.FeatureCount(Nothing) '获取要素图层中要素总数

                ' Without a valid licence, the cap shown in the message below is 100 polygons;
                ' with one, it is 100000000.
                If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                    If fCount1 >= 100 Then
                        MsgBox(StringTable.GetString(11171))
                        Return False
                    End If
                    iStep = 100
                Else
                    iStep = 100000000
                End If

                If pSourceLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                    Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(14741), MsgBoxStyle.OkOnly)
                    Return False
                End If

                ' fCount starts at 0 and is read after this call, so the run continues only if the
                ' helper reports a non-zero count through it.
                pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(fCount, pSourceLayer, StringTable.GetString(474))

                If fCount = 0 Then
                    Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(14838), MsgBoxStyle.OkOnly)
                    Return False
                End If

                ' GeometryBuilder.BuildPolygonsFromSelectLines2 builds polygons from the cursor's
                ' lines, and ArcGeometryConverter.ET_ConvertGeometries converts the resulting
                ' collection. A Nothing or empty result ends the run.
                pGeoCollection = GeometryBuilder.BuildPolygonsFromSelectLines2(pSourceLayer, pFeatureCursor)
                pGeoCollection1 = ArcGeometryConverter.ET_ConvertGeometries(pGeoCollection, pApp, True)

                If pGeoCollection1 Is Nothing Then
                    Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(14921), MsgBoxStyle.OkOnly)
                    Return False
                End If

                If pGeoCollection1.GeometryCount = 0 Then
                    MsgBox(StringTable.GetString(14921))
                    Return False
                Else

                    ' A count within the cap becomes the progress range. Above the cap a message
                    ' shows it, yet the loop still processes every geometry, so the cap affects
                    ' only the message and the bar. Example: 250 polygons under a licence give
                    ' iStep 250, StepValue CInt(2.5) = 2, and MaxRange 251.
                    If pGeoCollection1.GeometryCount <= iStep Then
                        iStep = pGeoCollection1.GeometryCount
                    Else
                        Dim msgret As MsgBoxResult = MsgBox(StringTable.GetString(15046) + CStr(iStep) + StringTable.GetString(15121), MsgBoxStyle.OkOnly)
                    End If
                End If

                pStatusbar = pApp.StatusBar
                pStepProgressor = pStatusbar.ProgressBar
                fStep = CInt(iStep / 100)
                pStepProgressor.MinRange = 1
                pStepProgressor.MaxRange = iStep + 1
                pStepProgressor.StepValue = fStep

                For iCount = 0 To pGeoCollection1.GeometryCount - 1
                    pPolygon = pGeoCollection1.Geometry(iCount)
                    ' Each polygon is simplified before ET_AddPolygon runs its own overlap
                    ' handling. Each call searches the class after earlier calls have stored their
                    ' results. A failed call only sets bReturn and does not stop the loop.
                    pTopologicalOperator = pPolygon
                    pTopologicalOperator.IsKnownSimple = False
                    pTopologicalOperator.Simplify()
                    bReturn = ET_AddPolygon(pFLayer, pPolygon, iPriority, pRefresh)

                    If pGeoCollection1.GeometryCount > iCount Then
                        pStepProgressor.Position = iCount
                        pStepProgressor.Message = StringTable.GetString(15192) + Str(iCount)
                        pStepProgressor.Step()
                        pStepProgressor.Show()
                    End If

                Next

                pStepProgressor.Hide()

                Return True
            Catch ex As Exception
                MsgBox(Err.Description + StringTable.GetString(15229))
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

    End Module
End Namespace
