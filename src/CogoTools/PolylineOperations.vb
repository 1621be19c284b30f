' Editing routines for line feature classes, several of which also accept polygons, called from
' ArcMap commands. They extend a line to its nearest crossing, densify, generalize, smooth,
' explode multipart lines, flip direction, remove duplicates, dangles and pseudo nodes, merge line
' ends into one node, split lines where they cross, and build offset copies. Most of them walk a
' feature cursor and work on a ShapeCopy. The result is either written back with UpdateFeature or
' Store, or inserted as new features through a buffered insert cursor, after which the source
' feature is deleted. Changed shapes are mostly added to the caller's IInvalidArea for redrawing,
' and most failures show a message box and return False. Splitting at crossings runs in a fixed
' order: ET_SelectAndIntersect2 cuts self-crossing lines with ET_SelfIntersectFind and
' ET_SelfIntersect, gathers pairwise crossings with ET_GetIntFeatures2, then hands each line's
' points to the splitter.
Imports CytaRen
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools

Partial Module PolylineOperations

#Region "GeneralizeCode"
#Region "ET Extend Polyline_2 "
    ''' <summary>
    ''' Extends the first feature of pFeatureCursor, which must be an update cursor over single-part
    ''' lines. The end nearer pStartPoint is pushed along its own tangent and stops at the nearest
    ''' point where that tangent crosses another feature of the layer. The tangent is as long as the
    ''' distance from pStartPoint to pEndPoint, so the user's drag limits how far the search
    ''' reaches. With bSplit, the feature that was hit is then split at the new end point. Returns
    ''' False, with nothing changed, when the tangent crosses nothing.
    ''' </summary>
    Function ET_ExtendPolyline2(ByVal pFeatureCursor As IFeatureCursor, ByVal pFLayer As IFeatureLayer, ByVal pInSref As ISpatialReference, ByVal pStartPoint As IPoint, ByVal pEndPoint As IPoint, ByVal pEnv As IEnvelope, ByVal dFuzzy As Double, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal bSplit As Boolean, ByVal bOver As Boolean, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean
        Dim pIClone As IClone
        Dim pSFeat As IFeature
        Dim pFeature As IFeature
        Dim pTmpFeat As IFeature
        Dim pInterFeature As IFeature
        Dim pIntFeatCursor As IFeatureCursor = Nothing
        Dim pInFBuffer As IFeatureBuffer = Nothing
        Dim pTmpFeatCursor As IFeatureCursor = Nothing
        Dim pSegColl As IGeometryCollection
        Dim pGeom As IGeometry
        Dim pFeatEnv As IEnvelope
        Dim pMultiPoint As IGeometryCollection
        Dim pGeomColl As IGeometryCollection
        Dim pGeomColl2 As IGeometryCollection
        Dim pIntPoints As IMultipoint
        Dim pProxOpr As IProximityOperator
        Dim pTopoPoly As ITopologicalOperator
        Dim undoRedo As Boolean
        Dim sCount As Integer
        Dim dfTo As Double
        Dim dfFrom As Double
        Dim tmpPLine As IPolyline
        Dim pSegPLine As IPolyline
        Dim pTmpPLine As IPolyline
        Dim pIntPLine As IPolyline
        Dim fvPos As Double
        Dim pSeg As ISegment
        Dim pFromPoint As IPoint
        Dim pToPoint As IPoint
        Dim segLine As ILine
        Dim segPLine As IPolyline
        Dim outSegCol As ISegmentCollection
        Dim pInFeatureClass As IFeatureClass
        Dim vertArray() As etVertex
        Dim bHasM As Boolean, bHasZ As Boolean
        Dim bSuccess As Boolean
        Dim newPoint As IPoint
        Dim pTmpSRef As ISpatialReference
        Dim lFCount As Integer

        ' The result stays False until the last step of the Try succeeds, so every early Exit
        ' Function reports failure.
        ET_ExtendPolyline2 = False

        Try
            pInFeatureClass = pFLayer.FeatureClass
            lFCount = pInFeatureClass.FeatureCount(Nothing)
            ' Without a licence, a class of 100 or more features still gets the extension, but the
            ' split step is switched off after a message.
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount >= 100 Then
                    If bSplit = True Then
                        MsgBox(My.Resources.str21978)
                        bSplit = False
                    End If
                End If
            End If

            LayerUtilities.ET_LayerHasZM(pFLayer, bHasM, bHasZ)
            ' fvPos is the tangent length. Example: a start point at (0,0) and an end point at
            ' (30,40) give 50, so crossings more than 50 units beyond the line end are not found.
            fvPos = GeometryBuilder.ET_GetLengthSimple(pStartPoint, pEndPoint)

            pSFeat = pFeatureCursor.NextFeature
            ' Only the first feature of the cursor is read. ShapeCopy lets the shape be projected
            ' and reshaped without touching the stored one until UpdateFeature.
            pSegPLine = pSFeat.ShapeCopy

            pTmpSRef = pSegPLine.SpatialReference
            ' undoRedo is used here as an out flag. When ET_CheckSpatialReference3 returns False,
            ' a True flag leads to projecting the line into pInSref, and a False flag leads to a
            ' message and an exit.
            undoRedo = False
            If ArcObjectHelpers.ET_CheckSpatialReference3(pInSref, pTmpSRef, undoRedo) = False Then
                If undoRedo = True Then
                    pSegPLine.Project(pInSref)
                Else
                    MsgBox(My.Resources.str22410)
                    ET_ExtendPolyline2 = False
                    Exit Function
                End If
            End If

            pSegColl = pSegPLine
            sCount = pSegColl.GeometryCount

            ' Multipart lines are refused, since only one pair of ends is handled.
            If sCount > 1 Then
                MsgBox(My.Resources.str22578)
                ET_ExtendPolyline2 = False
                Exit Function
            End If

            pFromPoint = pSegPLine.FromPoint
            pToPoint = pSegPLine.ToPoint
            ' dfFrom and dfTo are the distances from each end to pStartPoint, and the end nearer
            ' the start point is the one extended. Example: a FromPoint 2 units away and a ToPoint
            ' 90 units away give dfTo > dfFrom, so the from end moves.
            dfFrom = GeometryBuilder.ET_GetLengthSimple(pFromPoint, pStartPoint)
            dfTo = GeometryBuilder.ET_GetLengthSimple(pToPoint, pStartPoint)

            pIClone = pSegPLine
            ' The tangent is taken from a clone, so reversing orientation never touches pSegPLine,
            ' which is the shape that gets stored.
            tmpPLine = pIClone.Clone
            undoRedo = False
            ' Reversing makes the from end the last vertex, so the tangent below can always be
            ' taken at the To end of the last segment. From here on, undoRedo True means the from
            ' end is being extended, and it is read again when the new end is picked and placed.
            If dfTo > dfFrom Then
                tmpPLine.ReverseOrientation()
                undoRedo = True
            End If

            pSeg = Nothing

            outSegCol = tmpPLine
            pSeg = outSegCol.Segment(outSegCol.SegmentCount - 1)
            segLine = New ESRI.ArcGIS.Geometry.Line
            If dfTo > dfFrom Then
                ' QueryTangent at ratio 1 of the last segment with esriExtendTangentAtTo yields a
                ' line that starts at the line's end and runs fvPos units outward along the end
                ' direction. Both branches make the same call; the first one then turns the clone
                ' back.
                pSeg.QueryTangent(esriSegmentExtension.esriExtendTangentAtTo, 1, True, fvPos, segLine)
                tmpPLine.ReverseOrientation()
            Else
                pSeg.QueryTangent(esriSegmentExtension.esriExtendTangentAtTo, 1, True, fvPos, segLine)
            End If

            segPLine = New Polyline
            CType(segPLine, ISegmentCollection).AddSegment(segLine)
            pTmpPLine = segPLine
            ' Searching by the tangent line's geometry narrows the candidates. The loop below
            ' still intersects each candidate exactly with the tangent.
            pTmpFeatCursor = LayerUtilities.ET_SearchByGeometry(pTmpPLine, pFLayer.FeatureClass, pInSref, "", "")
            pTmpFeat = pTmpFeatCursor.NextFeature()

            pMultiPoint = New Multipoint
            pIntPoints = pMultiPoint
            pGeomColl = pIntPoints

            Do Until pTmpFeat Is Nothing
                ' The feature being extended is skipped: its own end lies on the tangent, and that
                ' point would give a zero-length extension.
                If pSFeat.OID <> pTmpFeat.OID Then
                    pGeom = pTmpFeat.Shape

                    pTopoPoly = pGeom
                    ' A 0-dimension intersect returns crossing points as a multipoint. Points from
                    ' all candidates go into one multipoint so the nearest can be chosen across
                    ' all features.
                    pIntPoints = pTopoPoly.Intersect(pTmpPLine, esriGeometryDimension.esriGeometry0Dimension)
                    If Not pIntPoints Is Nothing Then
                        pGeomColl2 = pIntPoints
                        pGeomColl.AddGeometryCollection(pGeomColl2)
                    End If
                End If
                pTmpFeat = pTmpFeatCursor.NextFeature()
            Loop

            Call ArcObjectHelpers.ET_ReleaseObject(pTmpFeatCursor)
            pTmpFeatCursor = Nothing
            ' No crossing within the tangent length: returns False without a message and without
            ' changing the feature.
            If pGeomColl.GeometryCount = 0 Then
                ET_ExtendPolyline2 = False
                Exit Function
            End If

            pMultiPoint = pGeomColl
            pProxOpr = pMultiPoint
            If undoRedo = True Then
                ' Every gathered point lies on the tangent ray leaving that end, so the point
                ' nearest the end is the first crossing met along the extension.
                newPoint = pProxOpr.ReturnNearestPoint(pFromPoint, esriSegmentExtension.esriNoExtension)
            Else
                newPoint = pProxOpr.ReturnNearestPoint(pToPoint, esriSegmentExtension.esriNoExtension)
            End If

            If undoRedo = True Then
                ' Only the chosen end moves to newPoint. The other end is assigned its own earlier
                ' value, so it stays where it was.
                pSegPLine.FromPoint = newPoint
                pSegPLine.ToPoint = pToPoint
            Else
                pSegPLine.ToPoint = newPoint
                pSegPLine.FromPoint = pFromPoint
            End If

            pSFeat.Shape = pSegPLine
            ' The extension is stored here, before any split. A False return from the split branch
            ' below therefore leaves the extended line in place.
            pFeatureCursor.UpdateFeature(pSFeat)
            pRefresh.Add(pSegPLine)

            ' Splitting searches a box of dFuzzy around the new end and needs exactly two features
            ' there: the extended line and the one it now meets. Any other count shows a message
            ' and returns False.
            If bSplit = True Then
                pFeatEnv = newPoint.Envelope
                ' With asRatio False the expansion is additive on each side. Example: the point
                ' envelope grown with dFuzzy 0.5 becomes a 1 by 1 box centred on newPoint.
                pFeatEnv.Expand(dFuzzy, dFuzzy, False)
                sCount = LayerUtilities.ET_GetFeatureCountByGeometry(pFeatEnv, pFLayer.FeatureClass, pInSref, "")
                If sCount = 2 Then
                    pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pFeatEnv, pFLayer.FeatureClass, pInSref, "", "")

                    pInterFeature = Nothing

                    Dim attRulesDic2 As Dictionary(Of String, AppContext.attRulesX) = AttributeUtilities.ET_GetAttDic(pFLayer.Name)
                    pFeature = pFeatureCursor.NextFeature()
                    ' The last feature read in the box that is not the extended one is taken as
                    ' the line to split.
                    Do Until pFeature Is Nothing
                        If pFeature.OID <> pSFeat.OID Then
                            pInterFeature = pFeature
                        End If
                        pFeature = pFeatureCursor.NextFeature()
                    Loop
                    Call ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
                    If pInterFeature Is Nothing Then
                        ET_ExtendPolyline2 = False
                        Exit Function
                    End If
                    pIntPLine = pInterFeature.ShapeCopy
                    pRefresh.Add(pIntPLine)
                    ' The pieces are written through a buffered insert cursor and one feature
                    ' buffer; both are released in Finally.
                    pIntFeatCursor = pInFeatureClass.Insert(True)
                    pInFBuffer = pInFeatureClass.CreateFeatureBuffer

                    ReDim vertArray(0)
                    vertArray(0) = New etVertex
                    vertArray(0).X = newPoint.X
                    vertArray(0).Y = newPoint.Y
                    ' Pos is the split position along the crossed line, computed by ET_GetFraction
                    ' with no extension past that line's ends.
                    vertArray(0).Pos = GeometryBuilder.ET_GetFraction(pIntPLine, newPoint, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)

                    ' The crossed feature is deleted only when the splitter reports success, so a
                    ' failed split keeps the original line as it was.
                    bSuccess = PolylineSplitter.ET_DoSplitPolylineLocal2(pIntFeatCursor, pInFBuffer, pInterFeature, vertArray, attRulesDic2, pInFeatureClass, dFuzzy, bOver)
                    If bSuccess = True Then
                        pInterFeature.Delete()
                    End If
                Else
                    MsgBox(My.Resources.str22693)
                    ET_ExtendPolyline2 = False
                    Exit Function
                End If
            End If
            ET_ExtendPolyline2 = True
        Catch
            MsgBox(Err.Description & My.Resources.str22716)
            ET_ExtendPolyline2 = False
        Finally
            ' The cursor and buffer may still be Nothing when the split branch never ran; they are
            ' passed to ET_ReleaseObject either way.
            Call ArcObjectHelpers.ET_ReleaseObject(pTmpFeatCursor)
            Call ArcObjectHelpers.ET_ReleaseObject(pIntFeatCursor)
            Call ArcObjectHelpers.ET_ReleaseObject(pInFBuffer)

        End Try

    End Function
#End Region

#Region "ET Densify"
    ''' <summary>
    ''' Densifies the lines or polygons read from pFeatureCursor, which must be an update cursor.
    ''' Each shape is moved into the map reference pMapSRef and densified there, so iPar0 and iPar1
    ''' are in map units. It is then moved back to pInSref and written with UpdateFeature. Results
    ''' that come out empty keep their feature unchanged and are reported once at the end; the
    ''' function still returns True in that case.
    ''' </summary>
    Function ET_Densify(ByVal pFeatureCursor As IFeatureCursor, ByVal sGenType As String, ByVal iPar0 As Double, ByVal iPar1 As Double, _
                ByVal pInSref As ISpatialReference, ByVal pMapSRef As ISpatialReference, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                ByVal pApp As IApplication) As Boolean
        ' ****************************************************
        ' ****** ET_Densify
        ' ******

        ' ***** AO Declarations
        ' *****
        Dim pFeature As IFeature
        Dim pGeom As IGeometry
        Dim pPoly As IPolygon
        Dim pCrv5 As IPolycurve2
        Dim stepP As IStepProgressor
        Dim stx As IStatusBar
        Dim lStep As Integer
        Dim ProgIndex As Integer
        ET_Densify = False

        Try
            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            ' fCount / 100 is a Double that VB rounds to the nearest even integer at .5 when it is
            ' stored in an Integer. Example: 250 features give 2, 350 give 4, and 50 or fewer give
            ' 0.
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep
            pFeature = pFeatureCursor.NextFeature
            ProgIndex = 0
            Dim bSuccess As Boolean = True

            Do Until pFeature Is Nothing
                ' Null shapes are skipped. Empty ones are skipped too, once the copy has been
                ' checked.
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy
                    If Not pGeom.IsEmpty Then
                        pRefresh.Add(pGeom)
                        Select Case pGeom.GeometryType
                            Case esriGeometryType.esriGeometryPolygon
                                pPoly = pGeom
                                pCrv5 = pPoly
                            Case esriGeometryType.esriGeometryPolyline
                                pCrv5 = pGeom
                            ' Any other geometry type ends the run at once with a message and
                            ' False. Features already densified stay changed.
                            Case Else
                                MsgBox(My.Resources.str16727)
                                Exit Function
                        End Select
                        ' Assigning pInSref declares that the coordinates are already in the input
                        ' reference; Project then converts them into pMapSRef. The same pair,
                        ' reversed, brings the result back before it is stored.
                        pCrv5.SpatialReference = pInSref
                        pCrv5.Project(pMapSRef)
                        Select Case sGenType
                            ' The choice follows the text of sGenType. The one resource string
                            ' picks Densify with iPar0 and iPar1; every other value picks
                            ' DensifyByAngle with the same two numbers.
                            Case My.Resources.str22755
                                pCrv5.Densify(iPar0, iPar1)
                            Case Else
                                pCrv5.DensifyByAngle(iPar0, iPar1)
                        End Select
                        ' An empty result leaves the stored shape untouched and only sets the flag
                        ' for the closing message.
                        If pCrv5.IsEmpty = True Then
                            bSuccess = False
                        Else
                            pCrv5.SpatialReference = pMapSRef
                            pCrv5.Project(pInSref)
                            pFeature.Shape = pCrv5
                            pFeatureCursor.UpdateFeature(pFeature)
                        End If
                    End If
                End If

                ' The bar moves only while the index is below fCount, so features beyond the count
                ' given by the caller are processed without moving it.
                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str22768 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1

            Loop
            stepP.Hide()
            If bSuccess = False Then

                MsgBox(My.Resources.str22813)

            End If
            ' True means the run finished, not that every shape changed; empty results have been
            ' reported by the message above.
            ET_Densify = True
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str22912)
            ET_Densify = False
            Exit Function
        End Try
    End Function
#End Region

#Region "ET Generalize"
    ''' <summary>
    ''' Generalizes each non-empty shape from pFeatureCursor with the maximum offset iPar0 and
    ''' writes it back with UpdateFeature. Unlike ET_Densify, the shape is projected into pMapSRef
    ''' only when ET_CheckSpatialReference3 returns False with its flag set. When the check fails
    ''' with the flag unset, the run stops with a message and False, and features already
    ''' generalized stay changed.
    ''' </summary>
    Function ET_Generalize(ByVal pFeatureCursor As IFeatureCursor, ByVal iPar0 As Double, _
                 ByVal pInSref As ISpatialReference, ByVal pMapSRef As ISpatialReference, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                 ByVal pApp As IApplication) As Boolean
        ' ****************************************************
        ' ****** ET_Generalize
        ' ******

        ' ***** AO Declarations
        ' *****
        Dim pFeature As IFeature
        Dim pGeom As IGeometry
        Dim pCrv As IPolycurve
        Dim pCrv2 As IPolycurve
        Dim stepP As IStepProgressor
        Dim stx As IStatusBar
        Dim lStep As Integer
        Dim ProgIndex As Integer
        ET_Generalize = False
        ' undoRedo is shared by both checks in the loop. Both checks compare the same pair of
        ' references, so each one reaches the same decision about projecting.
        Dim undoRedo As Boolean = False

        Try
            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep
            pFeature = pFeatureCursor.NextFeature
            ProgIndex = 0
            Dim bSuccess As Boolean = True

            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then

                    pGeom = pFeature.ShapeCopy()
                    If Not pGeom.IsEmpty Then
                        ' The copy is cast to IPolycurve. A point or multipoint shape raises an
                        ' error at this step and ends the run in the Catch.
                        pCrv2 = pGeom
                        pRefresh.Add(pCrv2)
                        pCrv = pCrv2
                        If ArcObjectHelpers.ET_CheckSpatialReference3(pInSref, pMapSRef, undoRedo) = False Then
                            If undoRedo = True Then
                                pCrv.SpatialReference = pInSref
                                pCrv.Project(pMapSRef)
                            Else
                                MsgBox(My.Resources.str22410)
                                ET_Generalize = False
                                Exit Function
                            End If
                        End If
                        ' iPar0 is in the units of the reference the shape is in at this point,
                        ' which is pMapSRef when projection took place and pInSref otherwise.
                        pCrv.Generalize(iPar0)
                        If pCrv.IsEmpty = True Then
                            bSuccess = False
                        Else
                            ' The second check mirrors the first, so a shape moved into pMapSRef
                            ' is moved back to pInSref before it is stored.
                            If ArcObjectHelpers.ET_CheckSpatialReference3(pInSref, pMapSRef, undoRedo) = False Then
                                If undoRedo = True Then
                                    pCrv.SpatialReference = pMapSRef
                                    pCrv.Project(pInSref)
                                Else
                                    MsgBox(My.Resources.str22410)
                                    ET_Generalize = False
                                    Exit Function
                                End If
                            End If

                            pFeature.Shape = CType(pCrv, IGeometry)
                            pFeatureCursor.UpdateFeature(pFeature)
                        End If
                    End If
                End If

                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str22768 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1
            Loop
            stepP.Hide()

            If bSuccess = False Then
                MsgBox(My.Resources.str22935)
            End If
            ' As in ET_Densify, True only means the loop finished; empty results were reported by
            ' message and their features kept.
            ET_Generalize = True
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str23091)
            ET_Generalize = False
            Exit Function
        End Try
    End Function
#End Region

#Region "ET RemoveDupPolylines("
    ''' <summary>
    ''' Two lines count as the same when the points at 0.1% and 99.9% of their length agree after
    ''' rounding, read in either direction. The first line read is kept and every later match is
    ''' deleted. Only those two points are compared, so lines that share them but differ in between
    ''' also match.
    ''' </summary>
    Function ET_RemoveDupPolylines(ByVal pFeatureClass As IFeatureClass, _
              ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal pApp As IApplication) As Boolean

        ' ****************************************************
        ' ****** ET_RemoveDupPolylines
        ' ******
        ' ****** Removes duplicate Polylines (the feature will be deleted)
        ' ******
        ' ****** Deletes two equal lines and keeps one of it
        ' ******

        ' **** Declarations
        ' ********************************************************************************************
        Dim CountFeat As Long

        ' *** AO classes
        ' ***
        Dim pFeature As IFeature

        Dim stx As IStatusBar
        Dim stepP As IStepProgressor
        Dim lStep As Integer

        Dim lNumDec As Integer
        Dim iPrec As Double
        Dim iCount As Integer

        ET_RemoveDupPolylines = False

        Try
            ' *** Removing duplicate Features
            ' ******************************************************************************************
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)

            ' Without a licence, classes of 100 or more features are refused outright with a
            ' message, before anything is changed.
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_RemoveDupPolylines = False
                    Exit Function
                End If
            End If
            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep

            ' Coordinates are rounded to the number of decimals GetDecimalDigits derives from the
            ' class's XY tolerance, so points closer together than that mostly share a key.
            iPrec = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatureClass)
            lNumDec = ArcObjectHelpers.GetDecimalDigits(iPrec)
            pFeature = pFeatureCursor.NextFeature
            Dim dupKeys As New List(Of String)
            Dim sPoint0 As String
            Dim sPoint1 As String
            Dim sDupPair As String
            Dim sReversed As String
            Dim sX0 As String
            Dim sY0 As String
            Dim sX1 As String
            Dim sY1 As String

            Dim pLine As IPolyline
            Dim pPoint0 As IPoint
            Dim pPoint1 As IPoint

            iCount = 0
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pLine = pFeature.Shape
                    If pFeature.Shape.IsEmpty = True Then
                        GoTo HaveNextFeature
                    End If
                    pRefresh.Add(pLine)
                    pPoint0 = New ESRI.ArcGIS.Geometry.Point
                    pPoint1 = New ESRI.ArcGIS.Geometry.Point
                    ' CountFeat marks the step reached for the current feature and is shown in the
                    ' error message if the Catch runs.
                    CountFeat = 1
                    ' The key points lie just inside the ends, at ratios 0.001 and 0.999. Example:
                    ' for a line from (0,0) to (1000,0) they are (1,0) and (999,0).
                    pLine.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, 0.001, True, pPoint0)
                    pLine.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, 0.999, True, pPoint1)
                    CountFeat = 2
                    sX0 = Math.Round(pPoint0.X, lNumDec).ToString()
                    sY0 = Math.Round(pPoint0.Y, lNumDec).ToString()
                    sX1 = Math.Round(pPoint1.X, lNumDec).ToString()
                    sY1 = Math.Round(pPoint1.Y, lNumDec).ToString()
                    sPoint0 = sX0 + "_" + sY0
                    sPoint1 = sX1 + "_" + sY1
                    ' Example with two decimals: (0,0)-(100,0) is stored as 0.1_0__99.9_0. A
                    ' reversed copy gives 99.9_0__0.1_0, whose reversal equals the stored key, so
                    ' the copy is deleted. The text follows the current culture's number format.
                    sDupPair = sPoint0 + "__" + sPoint1
                    sReversed = sPoint1 + "__" + sPoint0
                    CountFeat = 3
                    ' Only the forward key is stored; the reversed form is checked at lookup time.
                    ' List.Contains scans the whole list, so the cost grows with the number of
                    ' lines already kept.
                    If Not dupKeys.Contains(sDupPair) And Not dupKeys.Contains(sReversed) Then
                        dupKeys.Add(sDupPair)
                    Else
                        CountFeat = 31
                        pFeature.Delete()
                        CountFeat = 32
                    End If
                    CountFeat = 4
                End If
' Empty shapes jump here, skipping the key check but still moving the progress bar.
HaveNextFeature:
                If fCount > iCount Then
                    stepP.Position = iCount
                    stepP.Message = My.Resources.str22768 & Str(iCount)
                    stepP.Step()
                    stepP.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                iCount = iCount + 1
            Loop
            stepP.Hide()

            ET_RemoveDupPolylines = True

            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str23201 & CountFeat)
            ET_RemoveDupPolylines = False
            Exit Function
        End Try

    End Function
#End Region

#Region "ET SmoothRunPieceWiseAlt"
    ''' <summary>
    ''' Smooths each non-empty line or polygon from pFeatureCursor part by part and writes the
    ''' rebuilt shape with UpdateFeature. sCurType, iPar0 and iPar1 are passed unchanged to
    ''' ET_GetSmoothGeom_2, which picks the kind of curve. Parts it cannot smooth are left out of
    ''' the new shape, so a feature whose parts all fail is stored with an empty shape.
    ''' </summary>
    Function ET_SmoothRun(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal sCurType As String, _
              ByVal iPar0 As Integer, ByVal iPar1 As Integer, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
              ByVal pInSref As ISpatialReference, ByVal pApp As IApplication) As Boolean

        ' ****************************************************
        ' ****** ET_SmoothRunPieceWiseAlt
        ' ******

        ' ***** AO Declarations
        ' *****
        Dim pFeature As IFeature
        Dim pCrv As IPointCollection
        Dim pSmCrv As IGeometry = Nothing
        Dim pSmPoly As IPolygon
        Dim pTp As Integer
        Dim i As Integer
        Dim pEnv0 As IEnvelope
        Dim pSmGeom As IGeometryCollection
        Dim pNewSmGeom As IGeometryCollection
        Dim pOutCrv2 As IPolycurve2
        Dim bCrv As Boolean = False

        ET_SmoothRun = False

        Try
            ' *** Checking featureCount
            ' ******************************************************************************************
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)
            ' Without a licence, classes of 100 or more features are refused before any change is
            ' made.
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount >= 100 Then
                    MsgBox(My.Resources.str11171)
                    Exit Function
                End If
            End If

            'Set up the progress bar
            Dim stx As IStatusBar = pApp.StatusBar
            Dim stepP As IStepProgressor = stx.ProgressBar
            Dim lStep As Integer = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep

            Dim iPrec As Double = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatureClass)
            Dim iNumDec As Integer = ArcObjectHelpers.GetDecimalDigits(iPrec)

            pFeature = pFeatureCursor.NextFeature
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pOutCrv2 = pFeature.ShapeCopy
                    If pOutCrv2.IsEmpty = True Then
                        GoTo HaveNextFeature
                    End If
                    pRefresh.Add(pOutCrv2)
                    ' The shape is first densified by angle, with the fixed values 100000000000
                    ' and 0.2, before its parts are read as vertex lists.
                    pOutCrv2.DensifyByAngle(100000000000, 0.2)
                    If pOutCrv2.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        ' A closed polyline first passes through ET_CloseOutCrv3. Its parts are
                        ' then smoothed as open paths, since bCrv is True.
                        If pOutCrv2.IsClosed = True Then pOutCrv2 = GeometryTools.ET_CloseOutCrv3(pOutCrv2)
                        pSmGeom = GeometryBuilder.ET_ReorderSegFalse(CType(pOutCrv2, IPolyline))
                        pNewSmGeom = New PolylineClass
                        bCrv = True
                    Else
                        ' Polygons pass through ET_ReorderSegInsertVertex first. Their parts are
                        ' smoothed as closed rings (bCrv False) and collected into a new polygon.
                        pSmPoly = GeometryTools.ET_ReorderSegInsertVertex(CType(pOutCrv2, IPolygon))
                        pOutCrv2 = CType(pSmPoly, IPolycurve2)
                        pSmGeom = GeometryBuilder.ET_ReorderSegFalse(CType(pOutCrv2, IPolygon))
                        pNewSmGeom = New PolygonClass
                        bCrv = False
                    End If
                    ' One envelope for the whole shape is shared by all its parts, so every part
                    ' is shifted by the same origin inside ET_GetSmoothGeom_2.
                    pEnv0 = pOutCrv2.Envelope
                    For i = 0 To pSmGeom.GeometryCount - 1
                        pCrv = CType(pSmGeom.Geometry(i), IPointCollection)
                        ' pSmCrv is reused from part to part. A part is added only on a True
                        ' return, so a failed part never adds the previous part's curve a second
                        ' time.
                        If ET_GetSmoothGeom_2(sCurType, iPar0, iPar1, pCrv, pSmCrv, pEnv0, bCrv) = True Then
                            pNewSmGeom.AddGeometry(pSmCrv)
                        End If
                    Next i
                    pFeature.Shape = CType(pNewSmGeom, IGeometry)
                    pFeatureCursor.UpdateFeature(pFeature)
                End If
HaveNextFeature:
                pFeature = pFeatureCursor.NextFeature
                ' pTp starts at zero and is raised before the bar moves, so the first position
                ' shown is 1, unlike the other loops in this module.
                pTp = pTp + 1
                If fCount > pTp Then
                    stepP.Position = pTp
                    stepP.Message = My.Resources.str23248 & Str(pTp)
                    stepP.Step()
                    stepP.Show()
                End If

            Loop
            stepP.Hide()

            ET_SmoothRun = True
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str23289)
            ET_SmoothRun = False
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Smooths one part of a shape, pCrv, into pSmCrv: a Path for a polyline part (bCrv True), a
    ''' closed Ring for a polygon part. iPar0 is the smoothness: the curve gets iPar0 points for
    ''' every stretch between two vertices of the part. The kind of curve follows what the callers
    ''' pass. The Bezier tools give no second parameter (iPar1 0) and get one Bezier curve with the
    ''' part's vertices as control points. Otherwise sCurType decides: the B-spline type (table
    ''' string 23329, or the empty type the B-spline command passes) gives a B-spline of order
    ''' iPar1 (at most the number of vertices), any other type a tension spline through the
    ''' vertices with tension iPar1. The curve keeps the part's first and last points, so a ring
    ''' stays closed. The sums run on coordinates taken from the lower-left corner of pEnv, the
    ''' envelope of the whole shape, so large map coordinates keep their precision. False, with
    ''' pSmCrv left as it was, for a part of fewer than two distinct vertices (a ring needs three)
    ''' or when the curve cannot be computed.
    ''' </summary>
    Function ET_GetSmoothGeom_2(ByVal sCurType As String, ByVal iPar0 As Integer, ByVal iPar1 As Integer, ByVal pCrv As IPointCollection, _
                                ByRef pSmCrv As IGeometry, ByVal pEnv As IEnvelope, ByVal bCrv As Boolean) As Boolean
        Try
            If pCrv Is Nothing Then Return False

            ' The shift origin is the lower-left corner of pEnv. Without a usable envelope it
            ' stays at 0,0, and the raw coordinates are used as they are.
            Dim dX0 As Double = 0
            Dim dY0 As Double = 0
            If Not pEnv Is Nothing Then
                If Not pEnv.IsEmpty Then
                    dX0 = pEnv.XMin
                    dY0 = pEnv.YMin
                End If
            End If

            ' The vertices, each repeated one taken once.
            Dim pVertices As New List(Of ETPoint)
            Dim pPt As IPoint
            Dim pLast As ETPoint
            For i As Integer = 0 To pCrv.PointCount - 1
                pPt = pCrv.Point(i)
                If pVertices.Count > 0 Then
                    pLast = pVertices(pVertices.Count - 1)
                    ' Only consecutive equal points are dropped, comparing the shifted coordinates
                    ' exactly. Example: (5,5), (5,5), (8,9), (5,5) keeps three vertices, because
                    ' the last point repeats one that is not its neighbour.
                    If pLast.X = pPt.X - dX0 And pLast.Y = pPt.Y - dY0 Then Continue For
                End If
                pVertices.Add(New ETPoint(pPt.X - dX0, pPt.Y - dY0))
            Next
            ' An open part needs two vertices to span at least one stretch.
            If pVertices.Count < 2 Then Return False
            If Not bCrv Then
                ' A ring runs back to its first point.
                If pVertices(0).X <> pVertices(pVertices.Count - 1).X Or pVertices(0).Y <> pVertices(pVertices.Count - 1).Y Then
                    pVertices.Add(New ETPoint(pVertices(0).X, pVertices(0).Y))
                End If
                ' Four includes the closing vertex: a triangle is three distinct points plus the
                ' repeat of the first.
                If pVertices.Count < 4 Then Return False
            End If

            Dim pIn() As ETPoint = pVertices.ToArray()
            ' An iPar0 of zero or less is treated as 1, which gives one output point per vertex.
            Dim iSmooth As Integer = Math.Max(iPar0, 1)
            ' The output holds (n - 1) * iSmooth + 1 points for n vertices. Example: 4 vertices
            ' with iPar0 10 give an upper bound of 30, so 31 points.
            Dim pOutPts((pIn.Length - 1) * iSmooth) As ETPoint

            ' An iPar1 of zero selects the Bezier routine whatever sCurType holds.
            If iPar1 = 0 Then
                GeometryTools.ET_Bezier(pIn, pOutPts)
            Else
                Select Case sCurType
                    Case StringTable.GetString(23329), ""
                        ' The order is kept between 2 and the vertex count. Example: iPar1 7 on 5
                        ' vertices gives order 5, and iPar1 1 gives 2.
                        GeometryTools.ET_B_Spline(pIn, Math.Max(2, Math.Min(iPar1, pIn.Length)), pOutPts)
                    Case Else
                        GeometryTools.ET_T_Spline(pIn, iPar1, pOutPts)
                End Select
            End If

            Dim pOut As IPointCollection
            If bCrv Then
                pOut = New ESRI.ArcGIS.Geometry.Path
            Else
                pOut = New ESRI.ArcGIS.Geometry.Ring
            End If
            ' The spline routines leave points unset, or not finite, when they fail part way.
            For k As Integer = 0 To UBound(pOutPts)
                ' One bad point rejects the whole part rather than leaving a gap in it.
                If pOutPts(k) Is Nothing Then Return False
                If Double.IsNaN(pOutPts(k).X) Or Double.IsInfinity(pOutPts(k).X) Or Double.IsNaN(pOutPts(k).Y) Or Double.IsInfinity(pOutPts(k).Y) Then Return False
                pPt = New ESRI.ArcGIS.Geometry.Point
                ' The shift is undone here, which puts the points back in map coordinates.
                pPt.PutCoords(pOutPts(k).X + dX0, pOutPts(k).Y + dY0)
                pOut.AddPoint(pPt)
            Next
            ' Close makes the ring's last point equal its first, so the ring is valid for the new
            ' polygon.
            If Not bCrv Then CType(pOut, IRing).Close()
            ' The new part takes the spatial reference of its source whenever the source is a
            ' geometry.
            If TypeOf pCrv Is IGeometry Then CType(pOut, IGeometry).SpatialReference = CType(pCrv, IGeometry).SpatialReference

            pSmCrv = pOut
            Return True

        Catch
            Return False
        End Try
    End Function
#End Region

#End Region
#Region "Explode Multisegmenting Polylines"
    ''' <summary>
    ''' A multipart line, one with more than one part, is replaced by one new feature per part, each
    ''' inserted by ET_InsertFeature with attRulesDic applied. Features with empty shapes are
    ''' deleted, and single-part lines are left alone. The return value starts True and turns False
    ''' at the first failed insert.
    ''' </summary>
    Function ET_Explode(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Long, _
                ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal pInSref As ISpatialReference, ByVal pApp As IMxApplication) As _
                Boolean
        ' ****************************************************
        ' ****** ET_Explode
        ' ******
        ' ****** Explodes multipart polylines into single part features
        ' ******
        ' ***** AO Declarations
        ' *****
        Dim pSFeature As IFeature
        Dim pIntFeatCursor As IFeatureCursor = Nothing
        Dim pInFBuffer As IFeatureBuffer = Nothing
        Dim pOutGeomC As IGeometryCollection
        Dim ProgIndex As Integer
        Dim bHasM As Boolean
        Dim bHasZ As Boolean

        ' The return value doubles as the "all inserts succeeded" flag. After one failed insert,
        ' no further original or empty feature is deleted for the rest of the run, while later
        ' parts are still inserted.
        ET_Explode = True
        Try
            LayerUtilities.ET_LayerHasZM(pFLayer, bHasM, bHasZ)

            Dim attRulesDic As Dictionary(Of String, AppContext.attRulesX) = AttributeUtilities.ET_GetAttDic(pFLayer.Name)

            ' One buffered insert cursor and one buffer serve all new features; both are released
            ' in Finally.
            pIntFeatCursor = pFLayer.FeatureClass.Insert(True)
            pInFBuffer = pFLayer.FeatureClass.CreateFeatureBuffer

            pSFeature = pFeatureCursor.NextFeature()

            Dim pGeometry As IGeometry
            Dim pGeomColl As IGeometryCollection
            Dim pPLine As IGeometry
            Dim i As Integer
            ProgIndex = 0
            Do Until pSFeature Is Nothing
                If Not pSFeature.Shape Is Nothing Then
                    pGeometry = pSFeature.Shape
                    If pGeometry.IsEmpty Then
                        If ET_Explode = True Then
                            pSFeature.Delete()
                        End If
                    Else
                        pGeomColl = pGeometry
                        If pGeomColl.GeometryCount > 1 Then
                            ' ET_GetSinglePL_MS_2 returns the parts as separate geometries. Each
                            ' becomes a new feature whose attributes come from pSFeature.
                            pOutGeomC = GeometryBuilder.ET_GetSinglePL_MS_2(pGeometry)
                            For i = 0 To pOutGeomC.GeometryCount - 1
                                pPLine = pOutGeomC.Geometry(i)

                                If PolygonEditor.ET_InsertFeature(pIntFeatCursor, pInFBuffer, pSFeature, pPLine, attRulesDic) = False Then
                                    ET_Explode = False
                                End If
                            Next i
                            If ET_Explode = True Then
                                pSFeature.Delete()
                            End If
                        End If
                    End If
                End If

                pSFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1

            Loop
            ' Exit Function inside Try still runs Finally, so the insert cursor and buffer are
            ' released on success as well.
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str23120)
            ET_Explode = False

        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pIntFeatCursor)
            Call ArcObjectHelpers.ET_ReleaseObject(pInFBuffer)
        End Try

    End Function
#End Region

#Region "Flip Direction"
    ''' <summary>
    ''' Reverses each non-empty line from pFeatureCursor, snaps it to its spatial reference and
    ''' saves it with Store rather than through the cursor.
    ''' </summary>
    Function ET_Flip(ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                ByVal pApp As IApplication) As Boolean
        ' ****************************************************
        ' ****** ET_Flip
        ' ******
        ' ****** Flips the direction of the polyline
        ' ******

        ' ***** AO Declarations
        ' *****
        Dim pOutPLine As IPolyline
        Dim stx As IStatusBar
        Dim stepP As IStepProgressor
        Dim lStep As Integer
        Dim pSFeature As IFeature
        Dim pPolylineCopy As IPolyline
        Dim ProgIndex As Integer

        ET_Flip = False

        Try
            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep

            pSFeature = pFeatureCursor.NextFeature()
            ProgIndex = 0

            Do Until pSFeature Is Nothing
                If Not pSFeature.Shape Is Nothing Then
                    pPolylineCopy = pSFeature.ShapeCopy
                    If pPolylineCopy.IsEmpty = True Then
                        GoTo HaveNextFeature
                    End If
                    pRefresh.Add(pPolylineCopy)
                    pOutPLine = pPolylineCopy
                    pOutPLine.ReverseOrientation()
                    ' SnapToSpatialReference rounds the reversed vertices to the reference's
                    ' resolution before the shape is stored.
                    pOutPLine.SnapToSpatialReference()
                    pSFeature.Shape = pOutPLine
                    pSFeature.Store()
                End If
HaveNextFeature:

                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str23143 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If

                pSFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1

            Loop
            stepP.Hide()

            ET_Flip = True
            Exit Function

        Catch
            MsgBox(Err.Description & My.Resources.str23184)
            ET_Flip = False
            Exit Function
        End Try
    End Function
#End Region

#Region "ET Smooth"

#Region "ET_SelectAndIntersect2"

    ''' <summary>
    ''' Works in two passes. The first walks the cursor: a line that crosses itself is cut into its
    ''' parts at once, and those parts, together with every line that does not cross itself, go into
    ''' featDic by OID. The second pass asks ET_GetIntFeatures2 for all crossings between the lines
    ''' in featDic, groups them by feature, and calls ET_DoSplitPolylineLocal2 once per crossed
    ''' feature, deleting that feature when the split succeeds.
    ''' </summary>
    Function ET_SelectAndIntersect2(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, _
                ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal dFuzzy As Double, ByVal bOver As Boolean) As Boolean

        ' ****************************************************
        ' ****** ET_SelectAndIntersect2
        ' ******
        ' ****** Splits the selected polylines at self intersections and at intersections with each other
        ' ******

        Dim iJun0 As Integer
        Dim iLastFID As Integer
        Dim bSuccess As Boolean
        Dim bSelfDone As Boolean
        Dim i As Integer
        Dim iOID As Integer
        Dim pFeature As IFeature
        Dim pInFBuffer As IFeatureBuffer = Nothing
        Dim pInFeatCursor As IFeatureCursor = Nothing

        ET_SelectAndIntersect2 = False

        Try
            Dim pPLine As IPolyline
            Dim pSelfColl As IGeometryCollection
            Dim dTol As Double
            Dim featDic As Dictionary(Of Integer, IFeature)
            Dim fidKeys() As Integer
            Dim iUpper As Integer
            Dim iVCount As Integer
            Dim lStep As Integer
            Dim iNumDec As Integer
            Dim iFID As Integer
            Dim lFCount As Integer
            Dim iRemain As Integer
            Dim pApp As IApplication
            Dim stx As IStatusBar
            Dim stepP As IStepProgressor
            Dim vertArray() As etVertex
            Dim splitArray() As etVertex

            Dim pInFeatureClass As IFeatureClass = pFLayer.FeatureClass
            lFCount = pInFeatureClass.FeatureCount(Nothing)
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_SelectAndIntersect2 = False
                    Exit Function
                End If
            End If

            ' The status bar comes from the shared AppContext application, since no IApplication
            ' is passed in.
            pApp = CType(AppContext.MxApplication, IApplication)
            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep
            ' iJun0 records the step reached and is shown in the error message, so a failure can
            ' be traced to its phase.
            iJun0 = 101
            Dim attRulesDic As Dictionary(Of String, AppContext.attRulesX) = AttributeUtilities.ET_GetAttDic(pFLayer.Name)
            dTol = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pInFeatureClass)
            iNumDec = ArcObjectHelpers.GetDecimalDigits(dTol)
            iJun0 = 1
            featDic = New Dictionary(Of Integer, IFeature)
            iJun0 = 11
            i = 0
            pFeature = pFeatureCursor.NextFeature()
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pPLine = pFeature.ShapeCopy
                    pRefresh.Add(pPLine)
                    If pPLine.IsEmpty = False Then
                        iJun0 = 1101
                        ' ET_SelfIntersectFind returns an empty bag for a line that simplifies
                        ' into two parts or fewer, so only lines that yield more parts go to
                        ' ET_SelfIntersect.
                        pSelfColl = ET_SelfIntersectFind(pPLine, dFuzzy)
                        iJun0 = 1102
                        If pSelfColl.GeometryCount > 0 Then
                            iJun0 = 1103
                            ' On success, ET_SelfIntersect adds the new part features to featDic
                            ' itself and deletes the source, so the source OID does not enter
                            ' featDic.
                            bSelfDone = ET_SelfIntersect(pSelfColl, pFeature, pInFeatureClass, attRulesDic, featDic, dFuzzy, bOver)
                            iJun0 = 1104
                        Else
                            iOID = pFeature.OID
                            If featDic.ContainsKey(iOID) = False Then
                                featDic.Add(iOID, pFeature)
                            End If
                        End If
                    End If
                End If
                iJun0 = 111
                If fCount > i Then
                    stepP.Position = i
                    stepP.Message = My.Resources.str23382 & Str(i)
                    stepP.Step()
                    stepP.Show()
                End If
                iJun0 = 112
                pFeature = pFeatureCursor.NextFeature()
                iJun0 = 113
                i = i + 1
            Loop
            stepP.Hide()
            iJun0 = 12
            ' With one line or none there is no pair to intersect, and the run ends with True.
            If featDic.Count <= 1 Then
                ET_SelectAndIntersect2 = True
                Exit Function
            End If

            iJun0 = 14
            vertArray = ET_GetIntFeatures2(featDic, iNumDec)
            iJun0 = 15
            ' ET_GetIntFeatures2 writes crossings in pairs, one entry per feature, so any crossing
            ' yields at least two entries. An upper bound of 0 therefore means nothing crossed.
            If UBound(vertArray) = 0 Then
                ET_SelectAndIntersect2 = True
                Exit Function
            End If

            ' *** Sort the intersection vertices by feature
            iJun0 = 2
            iUpper = UBound(vertArray)
            If iUpper > 0 Then
                ReDim fidKeys(iUpper)
                For i = 0 To iUpper
                    If Not vertArray(i) Is Nothing Then
                        fidKeys(i) = vertArray(i).FID
                    End If
                Next i
                ' Array.Sort with keys reorders vertArray by feature OID, so each feature's split
                ' points end up next to each other. Array.Sort is not stable, so within one
                ' feature the points keep no set order here.
                Array.Sort(fidKeys, vertArray)
            End If

            pInFeatCursor = pInFeatureClass.Insert(True)
            pInFBuffer = pInFeatureClass.CreateFeatureBuffer
            iJun0 = 23
            ' splitArray is sized for all remaining entries, then trimmed to the group actually
            ' collected. Example: FIDs 3, 3, 5, 5, 5 give an upper bound of 4. At the first 5 the
            ' array is cut to the two entries for feature 3, which is split; iRemain drops to 2,
            ' and a new three-entry array collects feature 5.
            iRemain = UBound(vertArray)
            ReDim splitArray(iRemain)
            iVCount = 0
            iJun0 = 3
            For i = 0 To UBound(vertArray)
                If i = 0 Then
                    iLastFID = vertArray(i).FID
                    ' Each entry is copied into a new etVertex, so the splitter never receives the
                    ' objects held in vertArray.
                    splitArray(iVCount) = New etVertex
                    splitArray(iVCount).X = vertArray(i).X
                    splitArray(iVCount).Y = vertArray(i).Y
                    splitArray(iVCount).Z = vertArray(i).Z
                    splitArray(iVCount).M = vertArray(i).M
                    splitArray(iVCount).Pos = vertArray(i).Pos
                    splitArray(iVCount).FID = vertArray(i).FID
                    iVCount = iVCount + 1
                Else
                    iFID = vertArray(i).FID
                    If iFID = iLastFID Then
                        splitArray(iVCount) = New etVertex
                        splitArray(iVCount).X = vertArray(i).X
                        splitArray(iVCount).Y = vertArray(i).Y
                        splitArray(iVCount).Z = vertArray(i).Z
                        splitArray(iVCount).M = vertArray(i).M
                        splitArray(iVCount).Pos = vertArray(i).Pos
                        splitArray(iVCount).FID = vertArray(i).FID
                        iVCount = iVCount + 1
                    Else
                        ' *** Split the previous feature by its collected vertices
                        ReDim Preserve splitArray(iVCount - 1)
                        ' Because of the sort, the group for the previous OID is complete here.
                        ' The feature is looked up in featDic, where it was stored either in the
                        ' first pass or by ET_SelfIntersect.
                        pFeature = featDic(iLastFID)
                        bSuccess = PolylineSplitter.ET_DoSplitPolylineLocal2(pInFeatCursor, pInFBuffer, pFeature, splitArray, attRulesDic, pInFeatureClass, dFuzzy, bOver)
                        If bSuccess = True Then
                            pFeature.Delete()
                        End If
                        iRemain = iRemain - iVCount
                        ReDim splitArray(iRemain)
                        iLastFID = vertArray(i).FID
                        iVCount = 0
                        splitArray(iVCount) = New etVertex
                        splitArray(iVCount).X = vertArray(i).X
                        splitArray(iVCount).Y = vertArray(i).Y
                        splitArray(iVCount).Z = vertArray(i).Z
                        splitArray(iVCount).M = vertArray(i).M
                        splitArray(iVCount).Pos = vertArray(i).Pos
                        splitArray(iVCount).FID = vertArray(i).FID
                        iVCount = iVCount + 1
                    End If
                End If
            Next i
            iJun0 = 4
            ' The loop leaves the last group unsplit, so it is trimmed and handled here.
            ReDim Preserve splitArray(iVCount - 1)
            pFeature = featDic(iLastFID)
            bSuccess = PolylineSplitter.ET_DoSplitPolylineLocal2(pInFeatCursor, pInFBuffer, pFeature, splitArray, attRulesDic, pInFeatureClass, dFuzzy, bOver)
            iJun0 = 5
            If bSuccess = True Then
                pFeature.Delete()
            End If
            ET_SelectAndIntersect2 = True
            Exit Function
        Catch
            ' The error message carries iJun0, so the step that failed can be told apart.
            MsgBox(Err.Description & My.Resources.str21065 & iJun0 & My.Resources.str23463)
            ET_SelectAndIntersect2 = False
            Exit Function
        Finally
            ' The insert cursor and buffer are also released after the early True returns above,
            ' where they are still Nothing.
            Call ArcObjectHelpers.ET_ReleaseObject(pInFeatCursor)
            Call ArcObjectHelpers.ET_ReleaseObject(pInFBuffer)
        End Try
    End Function

#End Region

#Region "ET_SelfIntersectFind_2"

    ''' <summary>
    ''' Returns the parts a line falls into when simplified, each as its own polyline, turned to run
    ''' the same way as the original. The bag stays empty when simplifying leaves two parts or
    ''' fewer. On an error it shows a message and returns Nothing.
    ''' </summary>
    Function ET_SelfIntersectFind(ByVal pPolyline0 As IPolyline, ByVal dFuzzy As Double) As IGeometryCollection


        Dim dFrom As Double
        Dim dTo As Double

        ET_SelfIntersectFind = Nothing

        Dim pPath As IPath
        Dim pSegColl As IGeometryCollection
        Dim pOutSegColl As IGeometryCollection
        Dim pPathColl As IGeometryCollection
        Dim pNewPolyline As IPolyline
        Dim pClonePoly As IClone
        Dim pNewFromPoint As IPoint
        Dim pNewToPoint As IPoint
        Dim i As Integer

        Try
            pNewPolyline = New PolylineClass
            pClonePoly = pNewPolyline
            ' Assign copies pPolyline0 into a new polyline, so simplifying never alters the
            ' caller's shape, which is still used below to measure fractions.
            pClonePoly.Assign(pPolyline0)
            Dim pInTopoOper2 As ITopologicalOperator2 = pNewPolyline
            ' Clearing IsKnownSimple makes Simplify actually run on the copy; the parts it yields
            ' are what the loop below reads.
            pInTopoOper2.IsKnownSimple = False
            pInTopoOper2.Simplify()
            pOutSegColl = pNewPolyline
            pSegColl = New GeometryBag
            ' More than two parts are required before anything is returned.
            If pOutSegColl.GeometryCount > 2 Then
                For i = 0 To pOutSegColl.GeometryCount - 1
                    pPath = pOutSegColl.Geometry(i)
                    pPathColl = New PolylineClass
                    pPathColl.AddGeometry(pPath)
                    pNewPolyline = pPathColl
                    pNewFromPoint = New ESRI.ArcGIS.Geometry.Point
                    pNewToPoint = New ESRI.ArcGIS.Geometry.Point
                    ' The points at 20% and 80% of each part are located on the original line. If
                    ' the first lies further along than the second, the part runs against the
                    ' original and is reversed. Example: fractions of 0.7 and 0.4 mean the part is
                    ' backwards.
                    pPath.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, 0.2, True, pNewFromPoint)
                    pPath.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, 0.8, True, pNewToPoint)
                    dFrom = GeometryBuilder.ET_GetFraction(pPolyline0, pNewFromPoint, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                    dTo = GeometryBuilder.ET_GetFraction(pPolyline0, pNewToPoint, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                    If dFrom > dTo Then

                        pNewPolyline.ReverseOrientation()
                    End If

                    pSegColl.AddGeometry(pNewPolyline)
                Next
            End If
            ET_SelfIntersectFind = pSegColl
            Exit Function

        Catch

            ' On an error the caller receives Nothing after this message.
            MsgBox(Err.Description & My.Resources.str23504)
            ET_SelfIntersectFind = Nothing
            Exit Function

        End Try

    End Function

#End Region

#Region "ET_SelfIntersect"

    ''' <summary>
    ''' Each part is ordered by where its midpoint falls along the original line, then inserted as a
    ''' new feature carrying the original's attributes. The new OIDs and their features go into
    ''' splitDic, and the original is deleted once all parts are in.
    ''' </summary>
    Function ET_SelfIntersect(ByVal pSelfIntersected As IGeometryCollection, ByVal pOrigFeature As IFeature, ByVal pFeatureClass As IFeatureClass, _
                 ByVal updateDic As Dictionary(Of String, AppContext.attRulesX), ByRef splitDic As Dictionary(Of Integer, IFeature), _
                 ByVal dFuzzy As Double, ByVal bOver As Boolean) As Boolean

        ' ****************************************************
        ' ****** ET_SelfIntersect
        ' ******
        ' ****** Splits the original feature into the given self intersected parts
        ' ******

        Dim lJun1 As Long
        Dim pPLine As IPolyline
        Dim n As Integer
        Dim dSplitPoint() As Double

        Dim pInFeatCursor As IFeatureCursor = Nothing
        Dim pInFBuffer As IFeatureBuffer = Nothing
        Dim dPointPosi As Double

        ET_SelfIntersect = False


        Try
            Dim iPlace As Integer

            Dim pInPLine As IPolyline
            Dim dSegLength As Double
            Dim calcLength As Double

            Dim dPoints() As Double
            Dim pSplitPoint As IPoint

            Dim dictSegs As New Dictionary(Of Double, IPolyline)
            pInPLine = pOrigFeature.ShapeCopy

            ' dPoints gets one slot more than there are parts. That slot stays 0 and comes first
            ' after the sort, which is why the insert loop starts at 1.
            ReDim dPoints(pSelfIntersected.GeometryCount)
            For n = 0 To pSelfIntersected.GeometryCount - 1
                pPLine = pSelfIntersected.Geometry(n)
                pSplitPoint = New ESRI.ArcGIS.Geometry.Point
                ' The midpoint of the part, at ratio 0.5, is located on the original line to give
                ' the part's sort key.
                pPLine.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, 0.5, True, pSplitPoint)
                calcLength = GeometryBuilder.ET_GetFraction(pInPLine, pSplitPoint, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                dPoints(n) = calcLength
                ' When two parts give the same midpoint fraction, dictSegs keeps only the first of
                ' them.
                If dictSegs.ContainsKey(calcLength) = False Then
                    dictSegs.Add(calcLength, pPLine)
                End If

            Next n
            Array.Sort(dPoints)

            ' GravKeys starts every attribute-rule key at 0 and is passed to each insert in turn.
            Dim GravKeys As New Dictionary(Of String, Integer)
            For Each gKey As String In updateDic.Keys
                GravKeys.Add(gKey, 0)
            Next
            ReDim dSplitPoint(2)
            dPointPosi = 0.0

            pInFeatCursor = pFeatureClass.Insert(True)
            pInFBuffer = pFeatureClass.CreateFeatureBuffer
            For n = 1 To UBound(dPoints)
                'Split Original by the ordered parts
                pPLine = dictSegs(dPoints(n))
                ' The split range accumulates each part's share of the total length. Example:
                ' parts of 30, 50 and 20 on a 100-unit line give the ranges 0 to 0.3, 0.3 to 0.8
                ' and 0.8 to 1.0.
                dSegLength = pPLine.Length / pInPLine.Length
                calcLength = dPointPosi + dSegLength
                dSplitPoint(0) = dPointPosi
                dSplitPoint(1) = calcLength
                ' ET_InsertSplitFeature returns the new feature's OID, which is read back with
                ' GetFeature so later steps use the stored feature.
                iPlace = PolylineSplitter.ET_InsertSplitFeature(pInFeatCursor, pInFBuffer, dSplitPoint, updateDic, GravKeys, pOrigFeature, pPLine, bOver)
                splitDic.Add(iPlace, pFeatureClass.GetFeature(iPlace))
                dPointPosi = calcLength
            Next n

            ' The original is deleted only after all parts are in; an error before this point
            ' leaves both the original and the parts already inserted.
            pOrigFeature.Delete()

            ET_SelfIntersect = True
            Exit Function

        Catch

            MsgBox(Err.Description & My.Resources.str23539 & lJun1 & My.Resources.str23572 & n)
            ET_SelfIntersect = False
            Exit Function
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pInFeatCursor)
            Call ArcObjectHelpers.ET_ReleaseObject(pInFBuffer)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Finds the crossings between every pair of features in fDic and returns them as split
    ''' vertices: one entry per feature per point, with Pos measured along that feature. Returns
    ''' Nothing for an empty dictionary or on an error, and a single-element array when nothing
    ''' crosses.
    ''' </summary>
    Function ET_GetIntFeatures2(ByVal fDic As Dictionary(Of Integer, IFeature), ByVal iPrec As Integer) As etVertex()
        Dim pSFeatureID As Integer
        Dim pSFeature As IFeature
        Dim pTFeature As IFeature
        Dim pPolyline2 As IPolyline
        Dim pPolyline0 As IPolyline
        Dim pPath2 As IPath
        Dim pPoint2 As IPoint
        Dim pIntCollectTo As IGeometryCollection
        Dim pTmpTopoOper As ITopologicalOperator
        Dim lCount As Integer
        Dim lJuns As Long
        Dim pVertexArray As etVertex()
        Dim fCount As Integer
        Dim j As Integer
        Dim pApp As ESRI.ArcGIS.Framework.IApplication

        Dim stx As IStatusBar
        Dim stepP As IStepProgressor
        Dim lStep As Integer
        Dim ProgIndex As Integer

        ET_GetIntFeatures2 = Nothing
        Try
            fCount = fDic.Count
            If fCount = 0 Then
                ET_GetIntFeatures2 = Nothing
                Exit Function

            End If
            ' The status bar comes from the shared AppContext application, since none is passed
            ' in.
            pApp = CType(AppContext.MxApplication, IApplication)

            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep

            ' The array starts with five entries per ordered pair. With 10 features that is 10 *
            ' 10 * 5 = 500, so indices run from 0 to 500. It grows where the crossings need more.
            Dim iValue As Integer = fCount * fCount * 5
            ReDim pVertexArray(iValue)

            ' analysedKeys holds both orders of each pair handled, so every unordered pair is
            ' intersected once. Example: after 4 with 7, both 4_7 and 7_4 are listed, and the
            ' later visit of 7 with 4 is skipped.
            Dim analysedKeys As New List(Of String)
            For Each pSFeatureID In fDic.Keys
                pSFeature = fDic(pSFeatureID)
                pPolyline0 = pSFeature.ShapeCopy
                For Each fKey As Integer In fDic.Keys

                    If pSFeatureID = fKey Then
                        Continue For
                    End If
                    pTFeature = fDic(fKey)
                    pPolyline2 = pTFeature.ShapeCopy
                    If analysedKeys.Contains(pSFeatureID.ToString & "_" & fKey.ToString) = True Or _
                       analysedKeys.Contains(fKey.ToString & "_" & pSFeatureID.ToString) = True Then
                        Continue For
                    End If
                    pIntCollectTo = New GeometryBag
                    pTmpTopoOper = pPolyline0
                    ' Point crossings are tried first. When any exist the pair is finished, and
                    ' overlapping stretches are not looked for.
                    pIntCollectTo = pTmpTopoOper.Intersect(pPolyline2, esriGeometryDimension.esriGeometry0Dimension)
                    If pIntCollectTo.GeometryCount > 0 Then
                        ' The array grows only when the next entries would run past its end, with
                        ' room for two entries per point.
                        ReDim Preserve pVertexArray(Math.Max(UBound(pVertexArray), lCount + 2 * pIntCollectTo.GeometryCount))
                        For j = 0 To pIntCollectTo.GeometryCount - 1
                            pPoint2 = CType(pIntCollectTo.Geometry(j), IPoint)

                            pVertexArray(lCount) = New etVertex
                            pVertexArray(lCount).X = pPoint2.X
                            pVertexArray(lCount).Y = pPoint2.Y
                            pVertexArray(lCount).Z = pPoint2.Z
                            pVertexArray(lCount).M = pPoint2.M
                            ' Each point is stored twice: once with its fraction along the outer
                            ' feature and that feature's OID, and once with its fraction along the
                            ' inner feature and that OID.
                            pVertexArray(lCount).Pos = GeometryBuilder.ET_GetFraction(pPolyline0, pPoint2, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                            pVertexArray(lCount).FID = pSFeatureID
                            lCount = lCount + 1
                            pVertexArray(lCount) = New etVertex
                            pVertexArray(lCount).X = pPoint2.X
                            pVertexArray(lCount).Y = pPoint2.Y
                            pVertexArray(lCount).Z = pPoint2.Z
                            pVertexArray(lCount).M = pPoint2.M
                            pVertexArray(lCount).Pos = GeometryBuilder.ET_GetFraction(pPolyline2, pPoint2, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                            pVertexArray(lCount).FID = fKey
                            lCount = lCount + 1
                        Next j
                        GoTo HaveNexTk0
                    End If
                    ' Without point crossings, shared stretches are looked for. Each overlapping
                    ' path contributes its two end points, which makes four entries per path.
                    pIntCollectTo = pTmpTopoOper.Intersect(pTFeature.Shape, esriGeometryDimension.esriGeometry1Dimension)
                    If pIntCollectTo.GeometryCount > 0 Then
                        ReDim Preserve pVertexArray(Math.Max(UBound(pVertexArray), lCount + 4 * pIntCollectTo.GeometryCount))
                        For j = 0 To pIntCollectTo.GeometryCount - 1
                            pPath2 = CType(pIntCollectTo.Geometry(j), IPath)
                            pPoint2 = New ESRI.ArcGIS.Geometry.Point
                            pPath2.QueryFromPoint(pPoint2)

                            pVertexArray(lCount) = New etVertex
                            pVertexArray(lCount).X = pPoint2.X
                            pVertexArray(lCount).Y = pPoint2.Y
                            pVertexArray(lCount).Z = pPoint2.Z
                            pVertexArray(lCount).M = pPoint2.M
                            pVertexArray(lCount).Pos = GeometryBuilder.ET_GetFraction(pPolyline0, pPoint2, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                            pVertexArray(lCount).FID = pSFeatureID
                            lCount = lCount + 1
                            pVertexArray(lCount) = New etVertex
                            pVertexArray(lCount).X = pPoint2.X
                            pVertexArray(lCount).Y = pPoint2.Y
                            pVertexArray(lCount).Z = pPoint2.Z
                            pVertexArray(lCount).M = pPoint2.M
                            pVertexArray(lCount).Pos = GeometryBuilder.ET_GetFraction(pPolyline2, pPoint2, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                            pVertexArray(lCount).FID = fKey
                            lCount = lCount + 1
                            pPoint2 = New ESRI.ArcGIS.Geometry.Point
                            pPath2.QueryToPoint(pPoint2)

                            pVertexArray(lCount) = New etVertex
                            pVertexArray(lCount).X = pPoint2.X
                            pVertexArray(lCount).Y = pPoint2.Y
                            pVertexArray(lCount).Z = pPoint2.Z
                            pVertexArray(lCount).M = pPoint2.M
                            pVertexArray(lCount).Pos = GeometryBuilder.ET_GetFraction(pPolyline0, pPoint2, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                            pVertexArray(lCount).FID = pSFeatureID
                            lCount = lCount + 1
                            pVertexArray(lCount) = New etVertex
                            pVertexArray(lCount).X = pPoint2.X
                            pVertexArray(lCount).Y = pPoint2.Y
                            pVertexArray(lCount).Z = pPoint2.Z
                            pVertexArray(lCount).M = pPoint2.M
                            pVertexArray(lCount).Pos = GeometryBuilder.ET_GetFraction(pPolyline2, pPoint2, esriSegmentExtension.esriNoExtension, True, My.Resources.str17533)
                            pVertexArray(lCount).FID = fKey
                            lCount = lCount + 1
                        Next j
                    End If
HaveNexTk0:
                    ' The pair is marked in both orders here, including pairs that turned out not
                    ' to cross.
                    analysedKeys.Add(pSFeatureID.ToString & "_" & fKey.ToString)
                    analysedKeys.Add(fKey.ToString & "_" & pSFeatureID.ToString)
                Next fKey

                '******************************************************************
                '***** Progressor
                '-----------------------------------
                lJuns = 2
                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str23582 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If
                ProgIndex = ProgIndex + 1

            Next pSFeatureID


            lJuns = 4
            ' The array is cut to the entries written. With none it becomes a single empty slot,
            ' which the caller reads as no crossings.
            If lCount >= 1 Then
                ReDim Preserve pVertexArray(lCount - 1)
            Else
                ReDim pVertexArray(0)
            End If
            lJuns = 5
            'Delete the statusbar
            stepP.Hide()

            ET_GetIntFeatures2 = pVertexArray

            Exit Function
        Catch

            MsgBox(Err.Description & My.Resources.str23631 & lJuns)
            ET_GetIntFeatures2 = Nothing
            Exit Function
        End Try
    End Function
#End Region

#Region "ET_DeleteSelectedDangles("
    ''' <summary>
    ''' An end point counts as dangling when no other searched line ends there. A line with such an
    ''' end is deleted when it lies wholly inside pGeom and is shorter than dDangTol.
    ''' </summary>
    Function ET_DeleteSelectedDangles(ByVal pFeatureClass As IFeatureClass, ByVal inSref As ISpatialReference, ByVal pGeom As IGeometry, _
                ByVal dDangTol As Double, ByVal pApp As IApplication) As Boolean


        ' ****************************************************
        ' ****** ET_DeleteSelectedDangles
        ' ******
        ' ****** Delete Dangles selected by pGeom
        ' ******

        Dim pFeature As IFeature
        Dim pFCursor As IFeatureCursor = Nothing
        Dim pPline As IPolyline
        Dim pFromPoint As IPoint
        Dim pToPoint As IPoint
        Dim sFrom As String
        Dim sTo As String
        Dim sValue As String
        Dim oldValue As String
        Dim pSFilter As ISpatialFilter
        Dim iJun0 As Integer
        Dim pDelIDs As List(Of String)
        Dim aValue As String()
        Dim pRelated As IRelationalOperator
        ET_DeleteSelectedDangles = False

        Try
            ' *** Checking featureCount
            ' ******************************************************************************************
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_DeleteSelectedDangles = False
                    Exit Function
                End If
            End If


            ' A tolerance of zero or less is replaced by 999999999999, so every dangling line
            ' inside pGeom qualifies whatever its length.
            If dDangTol <= 0 Then dDangTol = 999999999999
            Dim iFuzzy As Double = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatureClass)

            Dim numDec As Integer = ArcObjectHelpers.GetDecimalDigits(iFuzzy)

            ' *** Collecting the features at each end point
            Dim oValueList As New Dictionary(Of String, String)

            pSFilter = New SpatialFilter
            With pSFilter
                .GeometryField = pFeatureClass.ShapeFieldName
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            End With
            ' Output shapes are projected into inSref, so their end points are compared in one
            ' reference.
            pSFilter.OutputSpatialReference(pSFilter.GeometryField) = inSref
            pSFilter.Geometry = pGeom
            pFCursor = pFeatureClass.Search(pSFilter, False)
            pFeature = pFCursor.NextFeature()
            Dim uFeature As Integer = pFeatureClass.FeatureCount(pSFilter)
            Dim i1 As Integer = 0
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pPline = pFeature.Shape
                    If pFeature.Shape.IsEmpty = False Then

                        iJun0 = pFeature.OID
                        pToPoint = pPline.ToPoint
                        pFromPoint = pPline.FromPoint
                        ' End points are keyed as text formatted to numDec decimals, so ends that
                        ' agree after rounding count as one node.
                        sTo = FormatNumber(pToPoint.X, numDec) & Chr(9) & FormatNumber(pToPoint.Y, numDec)
                        sFrom = FormatNumber(pFromPoint.X, numDec) & Chr(9) & FormatNumber(pFromPoint.Y, numDec)

                        ' Each key collects the tab-separated OIDs of the lines ending there. A
                        ' line whose two ends coincide adds its OID twice to one key, so that node
                        ' is never read as a dangle.
                        If oValueList.ContainsKey(sTo) = True Then
                            oldValue = oValueList.Item(sTo)
                            oValueList.Item(sTo) = oldValue & Chr(9) & iJun0.ToString
                        Else
                            oValueList.Add(sTo, iJun0.ToString)
                        End If
                        If oValueList.ContainsKey(sFrom) = True Then
                            oldValue = oValueList.Item(sFrom)
                            oValueList.Item(sFrom) = oldValue & Chr(9) & iJun0.ToString
                        Else
                            oValueList.Add(sFrom, iJun0.ToString)
                        End If
                    End If
                End If
                pFeature = pFCursor.NextFeature
                i1 = i1 + 1
            Loop

            Dim borgName As String
            Dim pDel As IFeature
            Dim pDels As String()

            pDelIDs = New List(Of String)
            For Each sValue In oValueList.Keys
                aValue = Split(sValue, Chr(9), 2)
                borgName = oValueList.Item(sValue)
                pDels = Split(borgName, Chr(9))
                ' A single OID at a key means only one line ends there. A deleted line must lie
                ' inside pGeom, so any line sharing its ends also intersects pGeom and was
                ' counted.
                If UBound(pDels) = 0 Then
                    ' pDelIDs keeps a line with two dangling ends from being fetched again after
                    ' it has been deleted.
                    If pDelIDs.Contains(pDels(0)) = False Then
                        pDel = pFeatureClass.GetFeature(CInt(pDels(0)))
                        pPline = pDel.Shape
                        pRelated = CType(pGeom, IRelationalOperator)
                        ' Contains tests the whole line, so lines that only cross the boundary of
                        ' pGeom are kept.
                        If pRelated.Contains(pDel.Shape) = True Then
                            If pPline.Length < dDangTol Then
                                pDelIDs.Add(pDels(0))
                                pDel.Delete()
                            End If
                        End If
                    End If
                End If
            Next
            ET_DeleteSelectedDangles = True
            Exit Function
        Catch

            MsgBox(vbNewLine & "Error Number: " & Err.Number & vbNewLine & "Error Description: " & Err.Description & vbNewLine & "Error Source: " & Err.Source & vbCrLf & My.Resources.str23674, MsgBoxStyle.OkOnly)
            ET_DeleteSelectedDangles = False
            Exit Function
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pFCursor)
        End Try

    End Function

#End Region

#Region "ET Shape- based Functions "

#Region "ET RemoveRedundantNodes"
    ''' <summary>
    ''' The line ends found inside pEnv are gathered as distinct points, and a single node is
    ''' derived from them. Each recorded end is then moved to that node and the feature is saved
    ''' with Store. The node's Z and M are filled in when the class has them.
    ''' </summary>
    Function ET_RemoveRedundantNodes(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal pInSref As ISpatialReference, _
                  ByVal pEnv As IEnvelope, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal pApp As IApplication) As Boolean

        ' ****************************************************
        ' ****** ET_RemoveRedundantNodes
        ' ******
        ' ****** Deletes the lines inside the envelope and joins the line ends inside it to one node
        ' ******

        ' ***** AO Declarations
        ' *****
        Dim dTolerance As Double
        Dim iJun0 As Integer
        Dim bSuccess As Boolean

        ET_RemoveRedundantNodes = False


        Try
            Dim pArea As IArea
            Dim pLabelPoint As IPoint
            Dim pPoly As IPolygon
            Dim pTestLine As ILine
            Dim pFromPoint As IPoint
            Dim pToPoint As IPoint
            Dim pPLine As IPolyline
            Dim sX0 As String
            Dim sX1 As String
            Dim vString As String
            Dim bHasM As Boolean
            Dim bHasZ As Boolean
            Dim mMin As Double
            Dim iJun2 As Double
            Dim mMax As Double
            Dim fuzzyFilter As Double
            Dim zmin As Double
            Dim iJun1 As Double
            Dim zMax As Double
            Dim hashJun As Dictionary(Of Integer, String)
            Dim ProgIndex As Integer
            Dim lStep As Integer
            Dim initFeatureKeys As List(Of String)
            Dim lNumGrad As Integer
            Dim iPt As Integer
            Dim pFeature As IFeature
            Dim pMPoint As IMAware
            Dim pZPoint As IZAware
            Dim pPtGeom As IPoint
            Dim pCollection As IPointCollection
            Dim stepP As IStepProgressor
            Dim pQueryF As IRelationalOperator
            Dim stx As IStatusBar

            Dim lFCount0 As Integer = pFeatureClass.FeatureCount(Nothing)
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount0 >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_RemoveRedundantNodes = False
                    Exit Function
                End If
            End If

            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep
            zMax = 0.0
            zmin = 0.0
            mMax = 0.0
            mMin = 0.0
            bSuccess = ArcObjectHelpers.ET_GetZDomain(pFeatureClass, zMax, zmin)
            If bSuccess = False Then
                zMax = -999999999
                zmin = 999999999
            End If
            bSuccess = ArcObjectHelpers.ET_GetMDomain(pFeatureClass, mMax, mMin)
            If bSuccess = False Then
                mMax = -999999999
                mMin = 999999999
            End If
            bHasZ = LayerUtilities.ET_HasZ(pFeatureClass)
            bHasM = LayerUtilities.ET_HasM(pFeatureClass)
            ' fuzzyFilter is used only to choose the number of decimals for the end keys.
            fuzzyFilter = 0.000000000000001

            lNumGrad = ArcObjectHelpers.GetDecimalDigits(fuzzyFilter)
            iJun0 = 1
            hashJun = New Dictionary(Of Integer, String)

            initFeatureKeys = New List(Of String)

            pQueryF = CType(pEnv, IRelationalOperator)
            pCollection = New Multipoint
            pFeature = pFeatureCursor.NextFeature
            ProgIndex = 0
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pPLine = pFeature.ShapeCopy
                    If pPLine.IsEmpty = True Then
                        ' Empty lines are deleted as they are met.
                        pFeature.Delete()
                    Else
                        pFromPoint = pPLine.FromPoint
                        pToPoint = pPLine.ToPoint
                        pRefresh.Add(pPLine)
                        ' Lines wholly inside pEnv are deleted, and their ends are not gathered.
                        If pQueryF.Contains(pPLine) = True Then
                            ' *** The line lies completely inside the envelope
                            iJun0 = 11022
                            pFeature.Delete()
                        Else
                            sX0 = FormatNumber(pFromPoint.X, lNumGrad) & Chr(9) & FormatNumber(pFromPoint.Y, lNumGrad)
                            sX1 = FormatNumber(pToPoint.X, lNumGrad) & Chr(9) & FormatNumber(pToPoint.Y, lNumGrad)
                            ' hashJun tags each feature with the ends it has inside pEnv: spfrom
                            ' for both ends, spto for the from end only, epto for the to end only.
                            ' Only distinct end keys reach pCollection.
                            If Not pQueryF.Contains(pFromPoint) And Not pQueryF.Contains(pToPoint) Then
                                ' *** No end inside the envelope
                            ElseIf pQueryF.Contains(pFromPoint) And pQueryF.Contains(pToPoint) Then
                                iJun0 = 110202
                                hashJun.Add(pFeature.OID, "spfrom")
                                If initFeatureKeys.Contains(sX0) = False Then
                                    pCollection.AddPoint(pFromPoint)
                                    initFeatureKeys.Add(sX0)
                                End If
                                If initFeatureKeys.Contains(sX1) = False Then
                                    pCollection.AddPoint(pToPoint)
                                    initFeatureKeys.Add(sX1)
                                End If
                            ElseIf pQueryF.Contains(pFromPoint) Then
                                hashJun.Add(pFeature.OID, "spto")
                                If initFeatureKeys.Contains(sX0) = False Then
                                    pCollection.AddPoint(pFromPoint)
                                    initFeatureKeys.Add(sX0)
                                End If
                            Else
                                hashJun.Add(pFeature.OID, "epto")
                                If initFeatureKeys.Contains(sX1) = False Then
                                    pCollection.AddPoint(pToPoint)
                                    initFeatureKeys.Add(sX1)
                                End If
                            End If
                        End If
                        iJun0 = 9999
                    End If
                End If

                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str22768 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1
            Loop
            stepP.Hide()
            pFeature = Nothing
            ' *** Getting the new node
            ' ***
            '**************************************************************
            iJun0 = 121
            ' With more than two distinct ends, the node is the centroid of a polygon built from
            ' them: ET_GetRedundantPointFromShape2 is tried first, then ET_SinglePatchShape3. If
            ' both give nothing, the midpoint of the first two points is used.
            If initFeatureKeys.Count > 2 Then
                pPoly = GeometryBuilder.ET_GetRedundantPointFromShape2(pCollection)
                If Not pPoly Is Nothing Then
                    pArea = pPoly
                    pLabelPoint = pArea.Centroid
                Else
                    pPoly = GeometryBuilder.ET_SinglePatchShape3(pCollection, dTolerance)
                    If Not pPoly Is Nothing Then
                        pArea = pPoly
                        pLabelPoint = pArea.Centroid
                    Else
                        pTestLine = New LineClass
                        pTestLine.PutCoords(pCollection.Point(0), pCollection.Point(1))
                        pLabelPoint = New PointClass
                        pTestLine.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pLabelPoint)
                    End If
                End If
            ElseIf initFeatureKeys.Count = 2 Then
                ' Two ends meet at their midpoint. Example: (0,0) and (4,2) give the node (2,1).
                pTestLine = New LineClass
                pTestLine.PutCoords(pCollection.Point(0), pCollection.Point(1))
                pLabelPoint = New PointClass
                pTestLine.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pLabelPoint)
            Else
                ' With fewer than two ends nothing moves, but lines wholly inside pEnv have
                ' already been deleted by this point.
                ET_RemoveRedundantNodes = True
                Exit Function
            End If

            iJun0 = 2
            ' *** setting z-value for new point
            ' ***
            ' ***************************************************************************

            pZPoint = CType(pLabelPoint, IZAware)
            pMPoint = CType(pLabelPoint, IMAware)
            ' The node takes the class's Z and M awareness, so the values set below are kept.
            pZPoint.ZAware = bHasZ
            pMPoint.MAware = bHasM
            iJun0 = 21
            ' Z and M start from the domain minimum, or from -999999999 without a domain, and
            ' rise to the largest value found at the touched ends. Values that ET_PointXYZOK
            ' rejects are ignored.
            If bHasZ = True Or bHasM = True Then
                iJun1 = Math.Min(zMax, zmin)
                iJun2 = Math.Min(mMax, mMin)
                For Each iPt In hashJun.Keys
                    pFeature = pFeatureClass.GetFeature(iPt)
                    pPLine = CType(pFeature.Shape, IPolyline)
                    vString = hashJun.Item(iPt)
                    Select Case vString
                        Case "spfrom"
                            ' spto reads the from end, matching the end that is moved below.
                            pPtGeom = pPLine.FromPoint
                        Case "spto"
                            pPtGeom = pPLine.FromPoint
                        Case "epto"
                            pPtGeom = pPLine.ToPoint
                        Case Else
                            pPtGeom = New PointClass
                    End Select
                    If bHasZ = True Then
                        If GeometryTools.ET_PointXYZOK(pPtGeom, True) = True Then
                            If pPtGeom.Z > iJun1 Then iJun1 = pPtGeom.Z
                        End If
                    End If
                    If bHasM = True Then
                        If GeometryTools.ET_PointXYZOK(pPtGeom, False) = True Then
                            If pPtGeom.M > iJun2 Then iJun2 = pPtGeom.M
                        End If
                    End If
                Next

                If bHasZ = True Then pLabelPoint.Z = iJun1
                If bHasM = True Then pLabelPoint.M = iJun2
            End If

            iJun0 = 3
            For Each iPt In hashJun.Keys
                pFeature = pFeatureClass.GetFeature(iPt)
                pPLine = CType(pFeature.Shape, IPolyline)
                vString = hashJun.Item(iPt)
                ' A line with both ends inside gets both ends set to the node, which turns it into
                ' a closed loop at that point.
                If vString = "spfrom" Then
                    pPLine.FromPoint = pLabelPoint
                    pPLine.ToPoint = pLabelPoint
                ElseIf vString = "spto" Then
                    pPLine.FromPoint = pLabelPoint
                ElseIf vString = "epto" Then
                    pPLine.ToPoint = pLabelPoint
                End If
                ' The shape is read fresh from GetFeature for each feature, changed, and stored
                ' with Store.
                pFeature.Shape = CType(pPLine, IGeometry)
                pFeature.Store()
            Next

            iJun0 = 4
            ET_RemoveRedundantNodes = True
            Exit Function
        Catch

            MsgBox(Err.Description & My.Resources.str21065 & iJun0 & My.Resources.str23760)
            ET_RemoveRedundantNodes = False
            Exit Function
        End Try
    End Function
#End Region

#Region "ET_RemovePseudo"
    ''' <summary>
    ''' Merges pairs of lines that meet end to end at a node inside pEnv, where only those two lines
    ''' end and their values in field lDisIndex agree. When lDisIndex is -1, all values agree. The
    ''' first line of each pair absorbs the second, attributes are combined by the rules from
    ''' ET_GetAttDic, and the second line is deleted. Merges chain, so a line built by earlier
    ''' merges can absorb more lines.
    ''' </summary>
    Function ET_RemovePseudo(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal lDisIndex As Integer, ByVal fCount As Integer, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, ByVal pEnv As IEnvelope, ByVal pApp As IApplication) As Boolean

        Dim iJun0 As Integer

        ET_RemovePseudo = False

        Try
            Dim pPoint1 As IPoint
            Dim pPoint0 As IPoint
            Dim objFeature As IFeature
            Dim pDelFeature As IFeature
            Dim pPLine As IPolyline
            Dim pSectPLine As IPolyline
            Dim bPLine As IPolyline
            Dim pBool As Boolean
            Dim bHasM As Boolean
            Dim bHasZ As Boolean
            Dim sX1 As String
            Dim sX0 As String
            Dim arr1 As String()
            Dim iFI1 As Integer
            Dim hashPairs As Dictionary(Of Integer, Integer)
            Dim vValue As String
            Dim arPair As String()
            Dim arUpdPair As String()
            Dim pPair As String
            Dim pUpdPair As String
            Dim sPairValue As String
            Dim sUpdValue As String
            Dim lXTol As Double
            Dim pVal1 As Double
            Dim pVal2 As Double
            Dim dCount As Integer
            Dim pairOID As Integer
            Dim pairOID0 As Integer
            Dim arUpd As String()
            Dim pDel As String
            Dim lStep As Integer
            Dim lJun1 As Integer
            Dim aValue As String
            Dim ProgIndex As Integer
            Dim pVertex As String
            Dim pKey As String
            Dim lFCount0 As Integer
            Dim pClosedPLine As IPolyline
            Dim updOID As Integer
            Dim pFeature As IFeature
            Dim iFI2 As Integer
            Dim sPairField As String
            Dim lineId As Integer
            Dim pNewPoint As IPoint
            Dim nextPLine As IPolyline
            Dim stepP As IStepProgressor
            Dim pQueryF As IRelationalOperator
            Dim stx As IStatusBar
            Dim sUpdField As String
            Dim pVal12 As Double
            Dim pVal22 As Double
            Dim etVertexDict As Dictionary(Of String, String)
            Dim attRulesDic As Dictionary(Of String, AppContext.attRulesX)

            Dim pInFeatureClass As IFeatureClass = pFLayer.FeatureClass
            ' *** Checking featureCount
            ' ******************************************************************************************
            lFCount0 = pInFeatureClass.FeatureCount(Nothing)
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If lFCount0 >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_RemovePseudo = False
                    Exit Function
                End If
            End If

            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep
            iJun0 = 101

            attRulesDic = AttributeUtilities.ET_GetAttDic(pFLayer.Name)
            bHasZ = LayerUtilities.ET_HasZ(pInFeatureClass)
            bHasM = LayerUtilities.ET_HasM(pInFeatureClass)

            ' *** Getting Spatial Reference Information
            ' ************************************************************************
            lXTol = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pInFeatureClass)
            lJun1 = ArcObjectHelpers.GetDecimalDigits(lXTol)

            etVertexDict = New Dictionary(Of String, String)
            hashPairs = New Dictionary(Of Integer, Integer)
            pFeature = pFeatureCursor.NextFeature

            pQueryF = CType(pEnv, IRelationalOperator)
            ProgIndex = 0
            iJun0 = 1
            Do Until pFeature Is Nothing
                iJun0 = 2
                If Not pFeature.Shape Is Nothing Then
                    bPLine = pFeature.ShapeCopy
                    If bPLine.IsEmpty = False Then
                        pRefresh.Add(bPLine)
                        lineId = pFeature.OID
                        iJun0 = 41
                        ' NUL marks the absence of a dissolve field and NULL a null value. Both
                        ' are compared as text, so two null values still match each other.
                        If lDisIndex = -1 Then
                            vValue = "NUL"
                        Else
                            iJun0 = 43
                            If Not IsDBNull(pFeature.Value(lDisIndex)) Then
                                vValue = pFeature.Value(lDisIndex).ToString()
                            Else
                                vValue = "NULL"
                            End If
                        End If

                        iJun0 = 5
                        pPoint1 = bPLine.ToPoint
                        pPoint0 = bPLine.FromPoint
                        sX1 = FormatNumber(pPoint1.X, lJun1) & Chr(9) & FormatNumber(pPoint1.Y, lJun1)
                        sX0 = FormatNumber(pPoint0.X, lJun1) & Chr(9) & FormatNumber(pPoint0.Y, lJun1)
                        iJun0 = 6
                        ' A line whose two ends share a key is closed and is not recorded, so it
                        ' cannot be merged here.
                        If sX1 <> sX0 Then
                            ' Only ends inside pEnv are recorded. Each key lists OID__value
                            ' entries joined by tabs.
                            If pQueryF.Contains(pPoint1) = True Then
                                If etVertexDict.ContainsKey(sX1) = False Then
                                    etVertexDict.Add(sX1, CStr(lineId) & "__" & vValue)
                                Else
                                    aValue = etVertexDict.Item(sX1)
                                    etVertexDict.Item(sX1) = aValue & Chr(9) & CStr(lineId) & "__" & vValue
                                End If
                            End If
                            If pQueryF.Contains(pPoint0) = True Then
                                If etVertexDict.ContainsKey(sX0) = False Then
                                    etVertexDict.Add(sX0, CStr(lineId) & "__" & vValue)
                                Else
                                    aValue = etVertexDict.Item(sX0)
                                    etVertexDict.Item(sX0) = aValue & Chr(9) & CStr(lineId) & "__" & vValue
                                End If
                            End If
                        End If
                        iJun0 = 5
                    End If
                End If

                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str22768 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If
                pFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1
                '*******************************************

            Loop
            stepP.Hide()
            ' The second pass has its own progress range, sized by the number of end keys.
            dCount = etVertexDict.Count
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = dCount + 1
            stepP.StepValue = lStep
            ProgIndex = 0

            For Each pVertex In etVertexDict.Keys
                iJun0 = 81
                arr1 = Split(pVertex, Chr(9), 2)
                pDel = etVertexDict.Item(pVertex)
                arUpd = Split(pDel, Chr(9))
                updOID = UBound(arUpd)
                iJun0 = 82
                ' An upper bound of 1 means exactly two entries at this node. Nodes with one line,
                ' or with three or more, are left as they are.
                If updOID = 1 Then
                    ' *** Exactly two lines meet at this node
                    pPair = arUpd(0)
                    pUpdPair = arUpd(1)
                    arPair = Split(pPair, "__")
                    arUpdPair = Split(pUpdPair, "__")
                    iJun0 = 83
                    pairOID = CInt(arPair(0))
                    sPairValue = arPair(1)
                    pairOID0 = CInt(arUpdPair(0))
                    sUpdValue = arUpdPair(1)
                    If pairOID <> pairOID0 Then
                        ' hashPairs maps each deleted OID to the OID that absorbed it, and the
                        ' loops below follow it to the current survivor. Example: B merged into A
                        ' stores B -> A; a later node listing B and C resolves B to A and merges C
                        ' into A.
                        If sPairValue = sUpdValue Then
                            ' *** Follow the features that were merged already
                            Do While hashPairs.ContainsKey(pairOID) = True
                                pairOID = hashPairs.Item(pairOID)
                            Loop
                            objFeature = pInFeatureClass.GetFeature(pairOID)
                            If Not objFeature Is Nothing Then
                                Do While hashPairs.ContainsKey(pairOID0) = True
                                    pairOID0 = hashPairs.Item(pairOID0)
                                Loop
                                ' Both OIDs can resolve to the same feature when the chain closes
                                ' a loop; such a node is skipped.
                                If pairOID <> pairOID0 Then
                                    iJun0 = 84
                                    pDelFeature = pInFeatureClass.GetFeature(pairOID0)
                                    If Not pDelFeature Is Nothing Then
                                        pSectPLine = pDelFeature.Shape
                                        pPLine = objFeature.Shape
                                        pBool = GeometryTools.ET_MergeCandidate(pPLine, pSectPLine)
                                        ' ET_MergeLinesExtra builds the joined line from the kept
                                        ' line and the line to be deleted.
                                        pPLine = GeometryTools.ET_MergeLinesExtra(pPLine, pSectPLine)
                                        iJun0 = 85

                                        ' For each rule key the union mode decides the kept value,
                                        ' branch by branch: str23823 leaves the value, str23834
                                        ' copies the deleted line's value, str23843 keeps the
                                        ' larger of the two, str23858 the smaller, and str23873
                                        ' stores their sum.
                                        For Each pKey In attRulesDic.Keys
                                            sUpdField = attRulesDic(pKey).union
                                            sPairField = attRulesDic(pKey).pair
                                            iFI1 = pInFeatureClass.FindField(pKey)
                                            iFI2 = pInFeatureClass.FindField(sPairField)

                                            iJun0 = 851
                                            Select Case sUpdField
                                                Case My.Resources.str23823
                                                Case My.Resources.str23834
                                                    objFeature.Value(iFI1) = pDelFeature.Value(iFI1)
                                                Case My.Resources.str23843
                                                    If CDbl(objFeature.Value(iFI1)) < CDbl(pDelFeature.Value(iFI1)) Then
                                                        objFeature.Value(iFI1) = pDelFeature.Value(iFI1)
                                                    End If
                                                Case My.Resources.str23858
                                                    If CDbl(objFeature.Value(iFI1)) > CDbl(pDelFeature.Value(iFI1)) Then
                                                        objFeature.Value(iFI1) = pDelFeature.Value(iFI1)
                                                    End If
                                                Case My.Resources.str23873
                                                    objFeature.Value(iFI1) = CDbl(pDelFeature.Value(iFI1)) + CDbl(objFeature.Value(iFI1))
                                                Case Else
                                                    iJun0 = 86
                                                    ' Any other mode with a pair field compares four
                                                    ' numbers: pVal1 and pVal12 from the kept line,
                                                    ' pVal2 and pVal22 from the deleted one. When pVal1
                                                    ' <= pVal12 and pVal1 <= pVal2, pVal1 stays and the
                                                    ' pair field takes pVal22. Example: 0, 100, 100, 250
                                                    ' give 0 and 250. Mode str23880 adds a test on
                                                    ' whether pVal1 or pVal2 is positive, which can
                                                    ' switch the values kept.
                                                    If Len(sPairField) > 0 Then
                                                        If IsNumeric(objFeature.Value(iFI1)) And IsNumeric(objFeature.Value(iFI2)) And IsNumeric(pDelFeature.Value(iFI1)) And IsNumeric(pDelFeature.Value(iFI2)) Then
                                                            pVal1 = CDbl(objFeature.Value(iFI1))
                                                            pVal12 = CDbl(objFeature.Value(iFI2))
                                                            pVal2 = CDbl(pDelFeature.Value(iFI1))
                                                            pVal22 = CDbl(pDelFeature.Value(iFI2))
                                                            If pVal1 <= pVal12 Then
                                                                If pVal1 <= pVal2 Then
                                                                    If sUpdField = My.Resources.str23880 Then
                                                                        If pVal1 > 0 Then
                                                                            objFeature.Value(iFI1) = pVal1
                                                                            objFeature.Value(iFI2) = pVal22
                                                                        Else
                                                                            objFeature.Value(iFI1) = pVal2
                                                                            objFeature.Value(iFI2) = pVal22
                                                                        End If
                                                                    Else
                                                                        objFeature.Value(iFI1) = pVal1
                                                                        objFeature.Value(iFI2) = pVal22
                                                                    End If
                                                                Else
                                                                    If sUpdField = My.Resources.str23880 Then
                                                                        If pVal2 > 0 Then
                                                                            objFeature.Value(iFI1) = pVal2
                                                                            objFeature.Value(iFI2) = pVal12
                                                                        Else
                                                                            objFeature.Value(iFI1) = pVal1
                                                                            objFeature.Value(iFI2) = pVal12
                                                                        End If
                                                                    Else
                                                                        objFeature.Value(iFI1) = pVal2
                                                                        objFeature.Value(iFI2) = pVal12
                                                                    End If
                                                                End If
                                                            ElseIf pVal1 <= pVal2 Then
                                                                If sUpdField = My.Resources.str23880 Then
                                                                    If pVal1 > 0 Then
                                                                        objFeature.Value(iFI1) = pVal2
                                                                        objFeature.Value(iFI2) = pVal12
                                                                    Else
                                                                        objFeature.Value(iFI1) = pVal2
                                                                        objFeature.Value(iFI2) = pVal22
                                                                    End If
                                                                Else
                                                                    objFeature.Value(iFI1) = pVal2
                                                                    objFeature.Value(iFI2) = pVal12
                                                                End If
                                                            Else
                                                                If sUpdField = My.Resources.str23880 Then
                                                                    If pVal2 > 0 Then
                                                                        objFeature.Value(iFI1) = pVal1
                                                                        objFeature.Value(iFI2) = pVal22
                                                                    Else
                                                                        objFeature.Value(iFI1) = pVal1
                                                                        objFeature.Value(iFI2) = pVal12
                                                                    End If
                                                                Else
                                                                    objFeature.Value(iFI1) = pVal1
                                                                    objFeature.Value(iFI2) = pVal22
                                                                End If
                                                            End If
                                                        Else
                                                            ' When any of the four values is not numeric, each
                                                            ' field keeps its own value if it is numeric and
                                                            ' otherwise takes the deleted line's value.
                                                            If IsNumeric(objFeature.Value(iFI1)) = True Then
                                                                objFeature.Value(iFI1) = objFeature.Value(iFI1)
                                                            Else
                                                                objFeature.Value(iFI1) = pDelFeature.Value(iFI1)
                                                            End If
                                                            If IsNumeric(objFeature.Value(iFI2)) = True Then
                                                                objFeature.Value(iFI2) = objFeature.Value(iFI2)
                                                            Else
                                                                objFeature.Value(iFI2) = pDelFeature.Value(iFI2)
                                                            End If
                                                        End If
                                                    Else
                                                        ' Without a pair field, the deleted line's value is
                                                        ' copied.
                                                        objFeature.Value(iFI1) = pDelFeature.Value(iFI1)
                                                    End If
                                            End Select
                                        Next pKey

                                        iJun0 = 9
                                        ' The absorbed OID is pointed at the keeper before
                                        ' deletion, so later nodes that name it resolve to the
                                        ' keeper.
                                        If hashPairs.ContainsKey(pairOID0) = True Then
                                            hashPairs.Item(pairOID0) = pairOID
                                        Else
                                            hashPairs.Add(pairOID0, pairOID)
                                        End If
                                        pDelFeature.Delete()
                                        pClosedPLine = pPLine
                                        ' A merge that closes the line goes to
                                        ' ET_ShrinkClosedPolyline. When that returns a point,
                                        ' ET_Shrink reshapes the line from it; if ET_Shrink gives
                                        ' nothing, the feature keeps its old shape but its new
                                        ' attributes are still stored.
                                        If pClosedPLine.IsClosed = True Then
                                            pNewPoint = GeometryTools.ET_ShrinkClosedPolyline(pClosedPLine, pInFeatureClass, objFeature.OID)
                                            If pNewPoint Is Nothing Then
                                                iJun0 = 91
                                                pClosedPLine.SnapToSpatialReference()
                                                objFeature.Shape = pClosedPLine
                                                objFeature.Store()
                                                iJun0 = 92
                                            Else
                                                iJun0 = 93
                                                nextPLine = GeometryTools.ET_Shrink(pClosedPLine, pNewPoint)
                                                If Not nextPLine Is Nothing Then
                                                    nextPLine.SnapToSpatialReference()
                                                    objFeature.Shape = nextPLine
                                                End If
                                                iJun0 = 94
                                                objFeature.Store()
                                                iJun0 = 95
                                            End If
                                        Else
                                            ' Open results are snapped to the reference and stored
                                            ' together with the updated attributes.
                                            pPLine.SnapToSpatialReference()
                                            objFeature.Shape = pPLine
                                            objFeature.Store()
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If dCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str23907 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If
                ProgIndex = ProgIndex + 1
            Next
            stepP.Hide()
            ET_RemovePseudo = True
            Exit Function

        Catch
            MsgBox(Err.Description & My.Resources.str23952 & iJun0 & My.Resources.str23961, MsgBoxStyle.OkOnly)
            ET_RemovePseudo = False
            Exit Function
        End Try
    End Function
#End Region

#End Region

    ''' <summary>
    ''' Offsets only the first feature of pFeatureCursor by dOffDist, measured in pMapSRef, and
    ''' inserts the result as a new feature with the same attributes. With bCopy False, the source
    ''' is deleted after a successful insert.
    ''' </summary>
    Function ET_OffsetPolyline(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal pEndPoint As IPoint, _
                             ByVal vMethod As Integer, ByVal dOffDist As Double, ByVal bCopy As Boolean, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                             ByVal pInSref As ISpatialReference, ByVal pMapSRef As ISpatialReference) As Boolean


        ' ****************************************************
        ' ****** ET_OffsetPolyline
        ' ******
        ' ****** The side of the offset is given by the end point
        ' ******


        ' **** Declarations
        ' ****
        ET_OffsetPolyline = False

        Dim iJun0 As Long

        ' ***** AO Declarations
        ' *****
        Dim dFrom As Double
        Dim dTo As Double
        Dim bRight As Boolean
        Dim bSuccess As Boolean
        Dim pFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFeatureCursor2 As IFeatureCursor = Nothing
        Dim pConstruct As IConstructCurve
        Dim pFeature As IFeature
        Dim pTmpPLine As IPolyline
        Dim pOpLayerPLine As IPolyline

        Try
            pFeature = pFeatureCursor.NextFeature
            pTmpPLine = CType(pFeature.ShapeCopy, IPolyline)
            pRefresh.Add(pTmpPLine)

            ' bRight tells whether pEndPoint lies to the right of the line, with tangents extended
            ' past its ends. On the left the distance is negated, so the offset falls on the
            ' point's side.
            pTmpPLine.QueryPointAndDistance(esriSegmentExtension.esriExtendTangents, pEndPoint, True, Nothing, dFrom, dTo, bRight)

            If bRight = False Then
                dOffDist = dOffDist * -1
            End If

            '*** Setting the Offline 
            iJun0 = 3
            ' The line is declared to be in pInSref and moved into pMapSRef, so dOffDist is in map
            ' units. The offset is moved back before it is inserted.
            pTmpPLine.SpatialReference = pInSref
            pTmpPLine.Project(pMapSRef)
            '***************************************************************
            pConstruct = New Polyline
            iJun0 = 4
            ' vMethod is raised by one before it is passed as the offset method flag.
            pConstruct.ConstructOffset(CType(pTmpPLine, IPolycurve), dOffDist, vMethod + 1)
            iJun0 = 5

            pOpLayerPLine = CType(pConstruct, IPolyline)
            ' An empty or missing offset inserts nothing, yet the function still returns True.
            If Not pOpLayerPLine Is Nothing Then
                If pOpLayerPLine.IsEmpty = False Then
                    pOpLayerPLine.SpatialReference = pMapSRef
                    pOpLayerPLine.Project(pInSref)
                    pFeatureCursor2 = pFeatureClass.Insert(True)
                    pFeatureBuffer = pFeatureClass.CreateFeatureBuffer

                    iJun0 = 98
                    ' Nothing is passed for the attribute rules.
                    bSuccess = PolygonEditor.ET_InsertFeature(pFeatureCursor2, pFeatureBuffer, pFeature, pOpLayerPLine, Nothing)
                    iJun0 = 99
                    pRefresh.Add(pOpLayerPLine)

                    ' The source is kept when bCopy is True or when the insert failed.
                    If bCopy = False And bSuccess = True Then
                        pFeature.Delete()
                    End If
                End If

            End If

            ET_OffsetPolyline = True
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str21065 & iJun0 & My.Resources.str23994)
            ET_OffsetPolyline = False
            Exit Function
        Finally
            ' *** Releasing memory
            ' ******************************************************************************************
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor2)
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureBuffer)
        End Try
    End Function

    ''' <summary>
    ''' Builds offsets at +dOffDist and -dOffDist for each non-empty line and inserts both. Both
    ''' offsets must be non-empty, or neither is inserted. With bCopy False, the source is deleted
    ''' only when both inserts succeed. Any skipped or failed line is reported once at the end, and
    ''' the result is still True.
    ''' </summary>
    Function ET_OffsetDouble(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal fCount As Integer, _
                            ByVal vMethod As Integer, ByVal dOffDist As Double, ByVal bCopy As Boolean, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                            ByVal pInSref As ISpatialReference, ByVal pMapSRef As ISpatialReference, ByVal pApp As IApplication) As Boolean


        ' ****************************************************
        ' ****** ET_OffsetDouble
        ' ******
        ' ****** Creates offset lines on both sides
        ' ******


        ' **** Declarations
        ' ****
        ET_OffsetDouble = False

        Dim iJun0 As Long

        ' ***** AO Declarations
        ' *****
        Dim pInPLine As IPolyline
        Dim pOutPLine As IPolyline
        Dim pOutPLine2 As IPolyline
        Dim pFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFeatureCursor2 As IFeatureCursor = Nothing
        Dim pConstruct As IConstructCurve
        Dim pFeature As IFeature
        Dim stx As IStatusBar
        Dim stepP As IStepProgressor
        Dim ProgIndex As Integer
        Dim lStep As Integer
        Dim uFeature As Integer
        Dim bSuccess As Boolean
        Dim bFeatOK As Boolean

        Try
            uFeature = pFeatureClass.FeatureCount(Nothing)
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If uFeature >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_OffsetDouble = False
                    Exit Function
                End If
            End If

            'Set up the progress bar
            stx = pApp.StatusBar
            stepP = stx.ProgressBar
            lStep = fCount / 100
            stepP.MinRange = 1
            stepP.MaxRange = fCount + 1
            stepP.StepValue = lStep
            pFeature = pFeatureCursor.NextFeature
            ProgIndex = 0
            bSuccess = True

            ' One buffered insert cursor and one buffer serve the whole run; both are released in
            ' Finally.
            pFeatureCursor2 = pFeatureClass.Insert(True)
            pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    pInPLine = CType(pFeature.ShapeCopy, IPolyline)
                    If pInPLine.IsEmpty = True Then GoTo HaveNextFeature

                    pRefresh.Add(pInPLine)
                    pInPLine.SpatialReference = pInSref
                    pInPLine.Project(pMapSRef)
                    '***************************************************************
                    pConstruct = New Polyline
                    pConstruct.ConstructOffset(CType(pInPLine, IPolycurve), dOffDist, vMethod + 1)
                    pOutPLine = CType(pConstruct, IPolyline)
                    pConstruct = New Polyline
                    pConstruct.ConstructOffset(CType(pInPLine, IPolycurve), dOffDist * -1, vMethod + 1)
                    pOutPLine2 = CType(pConstruct, IPolyline)
                    bFeatOK = False
                    ' A Nothing first offset leaves bFeatOK False, which is counted as a failure
                    ' below.
                    If Not pOutPLine Is Nothing Then
                        If pOutPLine.IsEmpty = False And pOutPLine2.IsEmpty = False Then

                            pOutPLine.SpatialReference = pMapSRef
                            pOutPLine.Project(pInSref)
                            pOutPLine2.SpatialReference = pMapSRef
                            pOutPLine2.Project(pInSref)
                            iJun0 = 98
                            bFeatOK = PolygonEditor.ET_InsertFeature(pFeatureCursor2, pFeatureBuffer, pFeature, pOutPLine, Nothing)

                            ' If the first insert works and the second fails, the first new line
                            ' stays and the source is kept.
                            If PolygonEditor.ET_InsertFeature(pFeatureCursor2, pFeatureBuffer, pFeature, pOutPLine2, Nothing) = False Then bFeatOK = False

                            iJun0 = 99
                            pRefresh.Add(pOutPLine)
                            pRefresh.Add(pOutPLine2)
                            iJun0 = 100
                        Else
                            bSuccess = False
                        End If

                    End If

                    ' A failure on one feature does not stop the loop; it only sets the flag for
                    ' the closing message.
                    If bFeatOK = False Then bSuccess = False
                    If bCopy = False And bFeatOK = True Then
                        pFeature.Delete()
                    End If
                End If
HaveNextFeature:
                If fCount > ProgIndex Then
                    stepP.Position = ProgIndex
                    stepP.Message = My.Resources.str24033 & Str(ProgIndex)
                    stepP.Step()
                    stepP.Show()
                End If
                iJun0 = 101
                pFeature = pFeatureCursor.NextFeature
                ProgIndex = ProgIndex + 1
            Loop
            stepP.Hide()
            If bSuccess = False Then
                MsgBox(My.Resources.str24078)
            End If
            ET_OffsetDouble = True
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str21065 & iJun0 & My.Resources.str24232)
            ET_OffsetDouble = False
            Exit Function
        Finally
            ' *** Releasing memory
            ' ******************************************************************************************
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor2)
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureBuffer)
        End Try
    End Function

    ''' <summary>
    ''' Builds lNumber offsets of the first feature at 1, 2, up to lNumber times dOffDist, all on
    ''' the side of pEndPoint, and inserts each as a new feature; the source is kept. Example:
    ''' dOffDist 5 with pEndPoint on the left and lNumber 3 gives offsets at -5, -10 and -15.
    ''' </summary>
    Function ET_OffsetPolylineMulti(ByVal pFeatureClass As IFeatureClass, ByVal pFeatureCursor As IFeatureCursor, ByVal pEndPoint As IPoint, _
                             ByVal vMethod As Integer, ByVal dOffDist As Double, ByVal lNumber As Long, ByVal pRefresh As ESRI.ArcGIS.Geodatabase.IInvalidArea, _
                             ByVal pInSref As ISpatialReference, ByVal pMapSRef As ISpatialReference, ByVal pApp As IApplication) As Boolean


        ' ****************************************************
        ' ****** ET_OffsetPolylineMulti
        ' ******
        ' ****** The side of the offsets is given by the end point
        ' ******


        ' **** Declarations
        ' ****
        ET_OffsetPolylineMulti = False

        Dim iJun0 As Long

        ' ***** AO Declarations
        ' *****
        Dim pInPLine As IPolyline
        Dim pOutPLine As IPolyline
        Dim dFrom As Double
        Dim dTo As Double
        Dim bRight As Boolean
        Dim pFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFeatureCursor2 As IFeatureCursor = Nothing
        Dim pConstruct As IConstructCurve
        Dim pFeature As IFeature
        Dim uFeature As Integer
        Dim bSuccess As Boolean
        Dim dDistModi As Double
        Dim i0 As Long

        Try
            uFeature = pFeatureClass.FeatureCount(Nothing)
            If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                If uFeature >= 100 Then
                    MsgBox(My.Resources.str11171)
                    ET_OffsetPolylineMulti = False
                    Exit Function
                End If
            End If

            pFeature = pFeatureCursor.NextFeature
            pInPLine = CType(pFeature.ShapeCopy, IPolyline)
            pRefresh.Add(pInPLine)
            iJun0 = 2
            pInPLine.QueryPointAndDistance(esriSegmentExtension.esriExtendTangents, pEndPoint, True, Nothing, dFrom, dTo, bRight)

            If bRight = False Then
                dOffDist = dOffDist * -1
            End If

            '*** Setting the Offline 
            iJun0 = 3
            pInPLine.SpatialReference = pInSref
            pInPLine.Project(pMapSRef)
            '***************************************************************
            dDistModi = dOffDist
            ' One IConstructCurve is reused: each ConstructOffset call replaces its geometry with
            ' the next offset.
            pConstruct = New Polyline
            iJun0 = 4
            ' An lNumber of zero or less runs no offsets, and the function returns True without
            ' inserting anything.
            For i0 = 1 To lNumber
                dOffDist = dDistModi * i0
                pConstruct.ConstructOffset(CType(pInPLine, IPolycurve), dOffDist, vMethod + 1)
                iJun0 = 5

                pOutPLine = CType(pConstruct, IPolyline)
                If Not pOutPLine Is Nothing Then
                    If pOutPLine.IsEmpty = False Then
                        pOutPLine.SpatialReference = pMapSRef
                        pOutPLine.Project(pInSref)
                        ' The insert cursor and buffer are created at the first non-empty offset,
                        ' so a run with no usable offset opens neither.
                        If pFeatureCursor2 Is Nothing Then pFeatureCursor2 = pFeatureClass.Insert(True)
                        If pFeatureBuffer Is Nothing Then pFeatureBuffer = pFeatureClass.CreateFeatureBuffer

                        iJun0 = 98

                        bSuccess = PolygonEditor.ET_InsertFeature(pFeatureCursor2, pFeatureBuffer, pFeature, pOutPLine, Nothing)
                        iJun0 = 99
                        pRefresh.Add(pOutPLine)

                    End If

                End If
            Next i0
            ET_OffsetPolylineMulti = True
            Exit Function
        Catch
            MsgBox(Err.Description & My.Resources.str21065 & iJun0 & My.Resources.str24267)
            ET_OffsetPolylineMulti = False
            Exit Function
        Finally
            ' *** Releasing memory
            ' ******************************************************************************************
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor2)
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureBuffer)
        End Try
    End Function

End Module
End Namespace
