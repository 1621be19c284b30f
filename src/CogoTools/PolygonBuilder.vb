Imports System.Math
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    ''' <summary>
    ''' Builds polygons for the polygon tools and edits polygon layers with them: drawn shapes
    ''' (rectangles, regular polygons, pie segments), polygons closed by lines, a polygon cut in two
    ''' by a line, and the gap, overlap, merge and reshape edits.
    ''' </summary>
    Module PolygonBuilder

        ''' <summary>
        ''' Builds the polygons that the line closes, on its own or together with the boundaries of
        ''' the layer's polygons it meets, and stores each one that lies outside every existing
        ''' polygon as a new feature of the layer (auto-complete: a line from one polygon's edge
        ''' round to another's closes the area between them). The line work is noded and turned into
        ''' faces by ArcGeometryConverter.ET_ConvertGeometries; loose ends are dropped. Each new
        ''' polygon is added to pRefresh. True when at least one polygon was stored.
        ''' </summary>
        Public Function ET_BuildPolygonFromPolyline(ByVal pFLayer As IFeatureLayer, ByVal pPolyline As IGeometry, ByVal pRefresh As IInvalidArea) As Boolean

            Dim pCursor As IFeatureCursor = Nothing

            Try
                Dim pFClass As IFeatureClass = pFLayer.FeatureClass
                If Not LicenceAllows(pFClass) Then Return False

                Dim pGeoDataset As IGeoDataset = pFClass
                Dim pSRef As ISpatialReference = pGeoDataset.SpatialReference

                ' The line and the boundaries of the polygons it meets, noded by the unions.
                Dim pLines As IGeometry = New Polyline
                pLines.SpatialReference = pSRef
                pLines = CType(pLines, ITopologicalOperator).Union(pPolyline)

                Dim pExisting As New List(Of IPolygon)
                pCursor = LayerUtilities.ET_SearchByGeometry(pPolyline, pFClass, pSRef, pFClass.ShapeFieldName, "")
                If Not pCursor Is Nothing Then
                    Dim pFeature As IFeature = pCursor.NextFeature
                    Do Until pFeature Is Nothing
                        If Not pFeature.Shape Is Nothing Then
                            If Not pFeature.Shape.IsEmpty Then
                                Dim pPg As IPolygon = pFeature.ShapeCopy
                                pExisting.Add(pPg)
                                pLines = CType(pLines, ITopologicalOperator).Union(CType(pPg, ITopologicalOperator).Boundary)
                            End If
                        End If
                        pFeature = pCursor.NextFeature
                    Loop
                End If

                Dim pEdges As IGeometryCollection = New GeometryBag
                Dim pParts As IGeometryCollection = pLines
                For i As Integer = 0 To pParts.GeometryCount - 1
                    Dim pEdge As IGeometryCollection = New Polyline
                    pEdge.AddGeometry(pParts.Geometry(i))
                    CType(pEdge, IGeometry).SpatialReference = pSRef
                    pEdges.AddGeometry(CType(pEdge, IGeometry))
                Next

                Dim pFaces As IGeometryCollection = ArcGeometryConverter.ET_ConvertGeometries(pEdges, Nothing, False)
                If pFaces Is Nothing Then Return False

                Dim bStored As Boolean = False
                For i As Integer = 0 To pFaces.GeometryCount - 1
                    Dim pFace As IPolygon = pFaces.Geometry(i)
                    pFace.SpatialReference = pSRef
                    CType(pFace, ITopologicalOperator).Simplify()
                    If pFace.IsEmpty Then Continue For
                    ' A face inside an existing polygon is that polygon (or a piece of it), not a
                    ' new area.
                    Dim pInside As IPoint = GeometryBuilder.ETGetMostDistantPointGeometryFromPoint_ALT1(pFace, False)
                    Dim bCovered As Boolean = False
                    For Each pPg As IPolygon In pExisting
                        If CType(pPg, IRelationalOperator).Contains(pInside) Then
                            bCovered = True
                            Exit For
                        End If
                    Next
                    If bCovered Then Continue For
                    StoreNewPolygon(pFClass, pFace)
                    pRefresh.Add(pFace)
                    bStored = True
                Next

                Return bStored

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(14921), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pCursor)
            End Try

        End Function

        ''' <summary>
        ''' The gaps among the layer's polygons in pEnv: the holes of the union of the polygons that
        ''' meet the envelope (areas closed in by polygons but covered by none). With bFill each gap
        ''' becomes a new feature of the layer (every gap method sName the settings hold makes a new
        ''' polygon); otherwise each gap is drawn as a graphic named sName with pFillSymbol (a plain
        ''' fill when Nothing). Every gap is added to pRefresh. True when a gap was found.
        ''' </summary>
        Public Function ETGridHighlightSelected(ByVal pFLayer As IFeatureLayer, ByVal pEnv As IEnvelope, ByVal pRefresh As IInvalidArea, _
                                                ByVal pFillSymbol As ISimpleFillSymbol, ByVal bFill As Boolean, ByVal sName As String, _
                                                ByVal pApp As IApplication) As Boolean

            Dim pCursor As IFeatureCursor = Nothing

            Try
                Dim pFClass As IFeatureClass = pFLayer.FeatureClass
                If bFill Then
                    If Not LicenceAllows(pFClass) Then Return False
                End If
                Dim pGeoDataset As IGeoDataset = pFClass
                Dim pSRef As ISpatialReference = pGeoDataset.SpatialReference

                Dim pUnion As IGeometry = New Polygon
                pUnion.SpatialReference = pSRef
                pCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFClass, pSRef, pFClass.ShapeFieldName, "")
                If pCursor Is Nothing Then Return False
                Dim pFeature As IFeature = pCursor.NextFeature
                Do Until pFeature Is Nothing
                    If Not pFeature.Shape Is Nothing Then
                        If Not pFeature.Shape.IsEmpty Then
                            pUnion = CType(pUnion, ITopologicalOperator).Union(pFeature.ShapeCopy)
                        End If
                    End If
                    pFeature = pCursor.NextFeature
                Loop

                ' The union lists each outer ring before its holes; the holes (counter-clockwise,
                ' negative area) are the gaps.
                CType(pUnion, ITopologicalOperator).Simplify()
                Dim pRings As IGeometryCollection = pUnion
                Dim bFound As Boolean = False
                For i As Integer = 0 To pRings.GeometryCount - 1
                    Dim pRing As IGeometry = pRings.Geometry(i)
                    If CType(pRing, IArea).Area >= 0 Then Continue For

                    Dim pGap As IGeometryCollection = New Polygon
                    pGap.AddGeometry(pRing)
                    Dim pGapPolygon As IPolygon = pGap
                    pGapPolygon.SpatialReference = pSRef
                    ' The hole's ring runs counter-clockwise; on its own it is an outer ring.
                    CType(pGapPolygon, ITopologicalOperator).Simplify()
                    If Not pEnv Is Nothing Then
                        If CType(pEnv, IRelationalOperator).Disjoint(pGapPolygon) Then Continue For
                    End If

                    If bFill Then
                        StoreNewPolygon(pFClass, pGapPolygon)
                    Else
                        AddPolygonGraphic(pGapPolygon, pFillSymbol, sName)
                    End If
                    pRefresh.Add(pGapPolygon)
                    bFound = True
                Next

                Return bFound

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(76927), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pCursor)
            End Try

        End Function

        ''' <summary>
        ''' Removes the overlaps among the layer's polygons that meet pEnv (all of the layer's
        ''' polygons when pEnv is Nothing): the features are taken in OID order and each loses the
        ''' area it shares with the ones before it, so the earliest keeps an overlap. A feature left
        ''' with nothing is deleted. Changed shapes are added to pRefresh. lCount is the number of
        ''' features the caller found in the envelope. True when the run ends without an error.
        ''' </summary>
        Public Function ET_CleanOverlaps(ByVal pFLayer As IFeatureLayer, ByVal lCount As Integer, ByVal pRefresh As IInvalidArea, _
                                         ByVal pEnv As IEnvelope, ByVal pApp As IApplication) As Boolean

            Try
                Dim pFClass As IFeatureClass = pFLayer.FeatureClass
                If Not LicenceAllows(pFClass) Then Return False

                Dim pFeatures As List(Of IFeature) = PolygonFeatures(pFClass, pEnv)
                Dim pDone As New List(Of IPolygon)
                For Each pFeature As IFeature In pFeatures
                    Dim pShape As IPolygon = pFeature.ShapeCopy
                    Dim bChanged As Boolean = False
                    For Each pBefore As IPolygon In pDone
                        If CType(pShape, IRelationalOperator).Disjoint(pBefore) Then Continue For
                        Dim pOverlap As IGeometry = CType(pShape, ITopologicalOperator).Intersect(pBefore, esriGeometryDimension.esriGeometry2Dimension)
                        If pOverlap.IsEmpty Then Continue For
                        If CType(pOverlap, IArea).Area <= 0 Then Continue For
                        pShape = CType(pShape, ITopologicalOperator).Difference(pBefore)
                        bChanged = True
                    Next
                    If bChanged Then
                        pRefresh.Add(pFeature.ShapeCopy)
                        If pShape.IsEmpty Then
                            pFeature.Delete()
                            Continue For
                        End If
                        pFeature.Shape = pShape
                        pFeature.Store()
                    End If
                    pDone.Add(pShape)
                Next

                Return True

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(76927), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Draws the overlaps among the layer's polygons that meet pEnv (every area two of them
        ''' share) as graphics filled with pFillSymbol (a plain fill when Nothing), and adds them to
        ''' pRefresh. lCount is the number of features the caller found in the envelope. True when
        ''' an overlap was found.
        ''' </summary>
        Public Function SketchRectangle(ByVal pFLayer As IFeatureLayer, ByVal lCount As Integer, ByVal pRefresh As IInvalidArea, _
                                        ByVal pEnv As IEnvelope, ByVal pFillSymbol As ISimpleFillSymbol, ByVal pApp As IApplication) As Boolean

            Try
                Dim pFeatures As List(Of IFeature) = PolygonFeatures(pFLayer.FeatureClass, pEnv)
                Dim bFound As Boolean = False
                For i As Integer = 0 To pFeatures.Count - 1
                    Dim pA As IPolygon = pFeatures(i).ShapeCopy
                    For j As Integer = i + 1 To pFeatures.Count - 1
                        Dim pB As IPolygon = pFeatures(j).ShapeCopy
                        If CType(pA, IRelationalOperator).Disjoint(pB) Then Continue For
                        Dim pOverlap As IGeometry = CType(pA, ITopologicalOperator).Intersect(pB, esriGeometryDimension.esriGeometry2Dimension)
                        If pOverlap.IsEmpty Then Continue For
                        If CType(pOverlap, IArea).Area <= 0 Then Continue For
                        AddPolygonGraphic(CType(pOverlap, IPolygon), pFillSymbol, "")
                        pRefresh.Add(pOverlap)
                        bFound = True
                    Next
                Next
                Return bFound

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(76927), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Merges the polygon under pPoint2 into the polygon under pPoint1: the first one takes the
        ''' union of both shapes and keeps its attributes, the second one is deleted. Both shapes
        ''' are added to pRefresh. True when two different polygons were merged.
        ''' </summary>
        Public Function ET_MergePolygons(ByVal pFLayer As IFeatureLayer, ByVal pPoint1 As IPoint, ByVal pPoint2 As IPoint, _
                           ByVal pRefresh As IInvalidArea, ByVal pApp As IApplication) As Boolean

            Try
                Dim pFClass As IFeatureClass = pFLayer.FeatureClass
                If Not LicenceAllows(pFClass) Then Return False

                Dim pKeep As IFeature = FeatureAt(pFClass, pPoint1)
                Dim pGone As IFeature = FeatureAt(pFClass, pPoint2)
                If pKeep Is Nothing Or pGone Is Nothing Then Return False
                If pKeep.OID = pGone.OID Then Return False

                Dim pShape As IGeometry = CType(pKeep.ShapeCopy, ITopologicalOperator).Union(pGone.ShapeCopy)
                CType(pShape, ITopologicalOperator).Simplify()
                pRefresh.Add(pKeep.ShapeCopy)
                pRefresh.Add(pGone.ShapeCopy)
                pKeep.Shape = pShape
                pKeep.Store()
                pGone.Delete()
                Return True

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(89388), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' A rectangle as GeometryTools.ETCreateRectangle builds it (centre or corner insertion, turned by dAngle
        ''' degrees), made ready for the feature class: projected into its spatial reference and
        ''' given Z (0) and M awareness where the class has them.
        ''' </summary>
        Public Function ETCreateRectangleForFeatureClass(ByVal pFClass As IFeatureClass, ByVal pPoint As IPoint, ByVal dWidth As Double, ByVal dHeight As Double, _
                           ByVal sInsertion As String, ByVal dAngle As Double) As IPolygon

            Return ForFeatureClass(GeometryTools.ETCreateRectangle(pPoint, dWidth, dHeight, sInsertion, dAngle), pFClass)

        End Function

        ''' <summary>
        ''' A regular polygon as GeometryTools.ETCreateRegularPolygon builds it (iSides sides of size dSize of the size
        ''' type sSizeType, first vertex at dAngle degrees), made ready for the feature class.
        ''' </summary>
        Public Function ETCreateRegularPolygonForFeatureClass(ByVal pFClass As IFeatureClass, ByVal pPoint As IPoint, ByVal iSides As Integer, ByVal dSize As Double, _
                           ByVal sSizeType As String, ByVal dAngle As Double) As IPolygon

            Return ForFeatureClass(GeometryTools.ETCreateRegularPolygon(pPoint, iSides, dSize, sSizeType, dAngle), pFClass)

        End Function

        ''' <summary>
        ''' A pie segment around pCenter: the radius dRadius, the opening dAngle degrees, centred on
        ''' the direction dDirection degrees counter-clockwise from east. Its ring runs clockwise
        ''' from the centre out to the end of the opening, back along a true arc, and in again.
        ''' Example: radius 10, opening 90, direction 45 gives the quarter disc between east and
        ''' north, area 78.54. An opening of 360 or more gives the whole circle. Nothing for a
        ''' radius or opening not above 0, or an empty centre.
        ''' </summary>
        Public Function ETCreatePieSegmentAngleDir(ByVal pCenter As IPoint, ByVal dRadius As Double, ByVal dAngle As Double, _
                                                   ByVal dDirection As Double) As IPolygon

            Try
                If pCenter Is Nothing Then Return Nothing
                If pCenter.IsEmpty Or dRadius <= 0 Or dAngle <= 0 Then Return Nothing
                If dAngle >= 360 Then Return GeometryBuilder.CreateCircle(pCenter, dRadius)

                Dim dStart As Double = (dDirection - dAngle / 2) * PI / 180
                Dim dEnd As Double = (dDirection + dAngle / 2) * PI / 180
                Dim pStart As IPoint = New ESRI.ArcGIS.Geometry.Point
                pStart.PutCoords(pCenter.X + dRadius * Cos(dStart), pCenter.Y + dRadius * Sin(dStart))
                Dim pEnd As IPoint = New ESRI.ArcGIS.Geometry.Point
                pEnd.PutCoords(pCenter.X + dRadius * Cos(dEnd), pCenter.Y + dRadius * Sin(dEnd))

                Dim pLineOut As ILine = New Line
                pLineOut.PutCoords(pCenter, pEnd)
                Dim pArc As ICircularArc = New CircularArc
                pArc.PutCoords(pCenter, pEnd, pStart, esriArcOrientation.esriArcClockwise)
                Dim pLineIn As ILine = New Line
                pLineIn.PutCoords(pStart, pCenter)

                Dim pRing As ISegmentCollection = New Ring
                pRing.AddSegment(CType(pLineOut, ISegment))
                pRing.AddSegment(CType(pArc, ISegment))
                pRing.AddSegment(CType(pLineIn, ISegment))

                Dim pGC As IGeometryCollection = New Polygon
                pGC.AddGeometry(CType(pRing, IGeometry))
                Dim pPolygon As IPolygon = pGC
                pPolygon.SpatialReference = pCenter.SpatialReference
                Return pPolygon
            Catch
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The pie segment of ETCreatePieSegmentAngleDir made ready for the feature class.
        ''' </summary>
        Public Function ETCreatePieSegmentForFeatureClass(ByVal pFClass As IFeatureClass, ByVal pCenter As IPoint, ByVal dRadius As Double, _
                                                          ByVal dAngle As Double, ByVal dDirection As Double) As IPolygon

            Return ForFeatureClass(ETCreatePieSegmentAngleDir(pCenter, dRadius, dAngle, dDirection), pFClass)

        End Function

        ''' <summary>
        ''' Reshapes the layer's polygon at pPoint with the sketched polygon: it grows by the sketch.
        ''' Where the grown shape meets other polygons of the layer, iPriority decides: above 0 the
        ''' reshaped polygon wins and the others lose the shared area (a polygon left with nothing is
        ''' deleted); otherwise the others keep it and the reshaped polygon does not take it. All
        ''' changed shapes are added to pRefresh. True when the polygon was reshaped.
        ''' </summary>
        Public Function ET_ReshapeLayerPoly(ByVal pFLayer As IFeatureLayer, ByVal pSketch As IPolygon, ByVal iPriority As Short, _
                                            ByVal pRefresh As IInvalidArea, ByVal pPoint As IPoint, ByVal pApp As IApplication) As Boolean

            Dim pCursor As IFeatureCursor = Nothing

            Try
                Dim pFClass As IFeatureClass = pFLayer.FeatureClass
                If Not LicenceAllows(pFClass) Then Return False
                Dim pGeoDataset As IGeoDataset = pFClass
                Dim pSRef As ISpatialReference = pGeoDataset.SpatialReference

                Dim pTarget As IFeature = FeatureAt(pFClass, pPoint)
                If pTarget Is Nothing Then Return False

                Dim pShape As IGeometry = CType(pTarget.ShapeCopy, ITopologicalOperator).Union(pSketch)
                pRefresh.Add(pTarget.ShapeCopy)

                pCursor = LayerUtilities.ET_SearchByGeometry(pSketch, pFClass, pSRef, pFClass.ShapeFieldName, "")
                If Not pCursor Is Nothing Then
                    Dim pOther As IFeature = pCursor.NextFeature
                    Do Until pOther Is Nothing
                        If pOther.OID <> pTarget.OID Then
                            Dim pOtherShape As IGeometry = pOther.ShapeCopy
                            If Not CType(pOtherShape, IRelationalOperator).Disjoint(pShape) Then
                                If iPriority > 0 Then
                                    Dim pRest As IGeometry = CType(pOtherShape, ITopologicalOperator).Difference(pShape)
                                    pRefresh.Add(pOtherShape)
                                    If pRest.IsEmpty Then
                                        pOther.Delete()
                                    Else
                                        pOther.Shape = pRest
                                        pOther.Store()
                                    End If
                                Else
                                    pShape = CType(pShape, ITopologicalOperator).Difference(pOtherShape)
                                End If
                            End If
                        End If
                        pOther = pCursor.NextFeature
                    Loop
                End If

                CType(pShape, ITopologicalOperator).Simplify()
                If pShape.IsEmpty Then Return False
                pTarget.Shape = pShape
                pTarget.Store()
                pRefresh.Add(pShape)
                Return True

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(2158), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pCursor)
            End Try

        End Function

        ''' <summary>
        ''' Adds to pPoints the vertices of the polygon that lie within dTolerance of the line: the
        ''' vertices the cut made, which the neighbouring polygons take over. True when any was
        ''' found.
        ''' </summary>
        Public Function ETbreakVertices(ByVal pPolygon As IPolygon, ByVal pPolyline As IPolyline, ByRef pPoints As IPointCollection, _
                                        ByVal dTolerance As Double) As Boolean

            Try
                If pPoints Is Nothing Then pPoints = New Multipoint
                Dim pProx As IProximityOperator = pPolyline
                Dim pPC As IPointCollection = pPolygon
                Dim bFound As Boolean = False
                For i As Integer = 0 To pPC.PointCount - 1
                    Dim pVertex As IPoint = pPC.Point(i)
                    If pProx.ReturnDistance(pVertex) <= dTolerance Then
                        pPoints.AddPoint(pVertex)
                        bFound = True
                    End If
                Next
                Return bFound
            Catch
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Cuts the polygon in two along the line: pLeft gets the part on the left of the line's
        ''' direction and pRight the rest. The line's ends are carried on along their directions past
        ''' the polygon, so a line that stops short still cuts right through. True when both parts
        ''' have an area; otherwise False and the parts are Nothing. Example: the square (0,0)-(10,10)
        ''' cut by (4,-1)-(4,11) gives a left part of area 40 and a right part of area 60.
        ''' </summary>
        Public Function ETcleaveAPolygon(ByVal pPolyline As IPolyline, ByVal pPolygon As IPolygon, ByRef pLeft As IPolygon, _
                                         ByRef pRight As IPolygon) As Boolean

            pLeft = Nothing
            pRight = Nothing
            Try
                If pPolyline Is Nothing Or pPolygon Is Nothing Then Return False
                If pPolyline.IsEmpty Or pPolygon.IsEmpty Then Return False

                Dim pLine As IPolyline = CType(CType(pPolyline, IClone).Clone, IPolyline)
                pLine.Densify(0, 0)
                Dim pPC As IPointCollection = pLine
                Dim pts As New List(Of Double())
                For i As Integer = 0 To pPC.PointCount - 1
                    Dim p As IPoint = pPC.Point(i)
                    If pts.Count = 0 OrElse pts(pts.Count - 1)(0) <> p.X OrElse pts(pts.Count - 1)(1) <> p.Y Then
                        pts.Add(New Double() {p.X, p.Y})
                    End If
                Next
                If pts.Count < 2 Then Return False

                ' A box well round both shapes; the line is carried on to its edge at both ends.
                Dim pEnv As IEnvelope = pPolygon.Envelope
                pEnv.Union(pPolyline.Envelope)
                Dim dMargin As Double = pEnv.Width + pEnv.Height + 1
                Dim x0 As Double = pEnv.XMin - dMargin, y0 As Double = pEnv.YMin - dMargin
                Dim x1 As Double = pEnv.XMax + dMargin, y1 As Double = pEnv.YMax + dMargin

                Dim pStart() As Double = RayToBox(pts(0), pts(1), x0, y0, x1, y1)
                Dim pEnd() As Double = RayToBox(pts(pts.Count - 1), pts(pts.Count - 2), x0, y0, x1, y1)

                ' The left side: the carried-on line, then round the box counter-clockwise from its
                ' end back to its start.
                Dim pRingPC As IPointCollection = New Ring
                AddXY(pRingPC, pStart)
                For Each p() As Double In pts
                    AddXY(pRingPC, p)
                Next
                AddXY(pRingPC, pEnd)
                Dim tEnd As Double = BoxPosition(pEnd, x0, y0, x1, y1)
                Dim tStart As Double = BoxPosition(pStart, x0, y0, x1, y1)
                If tStart <= tEnd Then tStart += 4
                Dim corners()() As Double = {New Double() {x1, y0}, New Double() {x1, y1}, New Double() {x0, y1}, New Double() {x0, y0}}
                For iCorner As Integer = CInt(Floor(tEnd)) + 1 To CInt(Ceiling(tStart)) - 1
                    AddXY(pRingPC, corners((iCorner - 1) Mod 4))
                Next
                CType(pRingPC, IRing).Close()

                Dim pSideGC As IGeometryCollection = New Polygon
                pSideGC.AddGeometry(CType(pRingPC, IGeometry))
                Dim pSide As IPolygon = pSideGC
                pSide.SpatialReference = pPolygon.SpatialReference
                CType(pSide, ITopologicalOperator).Simplify()

                Dim pA As IPolygon = CType(pPolygon, ITopologicalOperator).Intersect(pSide, esriGeometryDimension.esriGeometry2Dimension)
                Dim pB As IPolygon = CType(pPolygon, ITopologicalOperator).Difference(pSide)
                If pA.IsEmpty Or pB.IsEmpty Then Return False
                If CType(pA, IArea).Area <= 0 Or CType(pB, IArea).Area <= 0 Then Return False

                pLeft = pA
                pRight = pB
                Return True
            Catch
                pLeft = Nothing
                pRight = Nothing
                Return False
            End Try

        End Function

        ' ---- helpers ----------------------------------------------------------------------------

        ''' <summary>
        ''' False, after the licence message, when the licence is not Advanced and the class already
        ''' holds 100 or more features (the limit every editing module keeps).
        ''' </summary>
        Private Function LicenceAllows(ByVal pFClass As IFeatureClass) As Boolean
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If pFClass.FeatureCount(Nothing) >= 100 Then
                    MsgBox(StringTable.GetString(13737), MsgBoxStyle.OkOnly)
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' The polygon projected into the class's spatial reference (or given it, when it has none)
        ''' and made Z aware (Z 0) and M aware where the class is. Nothing stays Nothing.
        ''' </summary>
        Private Function ForFeatureClass(ByVal pPolygon As IPolygon, ByVal pFClass As IFeatureClass) As IPolygon
            If pPolygon Is Nothing Or pFClass Is Nothing Then Return pPolygon
            Dim pGeoDataset As IGeoDataset = pFClass
            Dim pSRef As ISpatialReference = pGeoDataset.SpatialReference
            If Not pSRef Is Nothing Then
                If pPolygon.SpatialReference Is Nothing Then
                    pPolygon.SpatialReference = pSRef
                Else
                    pPolygon.Project(pSRef)
                End If
            End If
            If LayerUtilities.ET_HasZ(pFClass) Then
                CType(pPolygon, IZAware).ZAware = True
                CType(pPolygon, IZ).SetConstantZ(0)
            End If
            If LayerUtilities.ET_HasM(pFClass) Then CType(pPolygon, IMAware).MAware = True
            Return pPolygon
        End Function

        ''' <summary>Stores the polygon as a new feature of the class, ready for it.</summary>
        Private Sub StoreNewPolygon(ByVal pFClass As IFeatureClass, ByVal pPolygon As IPolygon)
            Dim pFeature As IFeature = pFClass.CreateFeature
            pFeature.Shape = ForFeatureClass(pPolygon, pFClass)
            pFeature.Store()
        End Sub

        ''' <summary>Adds the polygon to the focus map's graphics, named sName.</summary>
        Private Sub AddPolygonGraphic(ByVal pPolygon As IPolygon, ByVal pFillSymbol As ISimpleFillSymbol, ByVal sName As String)
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            Dim pContainer As IGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
            If pFillSymbol Is Nothing Then pFillSymbol = New SimpleFillSymbol
            Dim pElement As IFillShapeElement = New PolygonElement
            pElement.Symbol = pFillSymbol
            CType(pElement, IElement).Geometry = pPolygon
            CType(pElement, IElementProperties).Name = sName
            pContainer.AddElement(CType(pElement, IElement), 0)
        End Sub

        ''' <summary>The polygon features of the class meeting pEnv (all when Nothing), in OID order.</summary>
        Private Function PolygonFeatures(ByVal pFClass As IFeatureClass, ByVal pEnv As IEnvelope) As List(Of IFeature)
            Dim pList As New List(Of IFeature)
            Dim pCursor As IFeatureCursor
            If pEnv Is Nothing Then
                pCursor = pFClass.Search(Nothing, False)
            Else
                Dim pGeoDataset As IGeoDataset = pFClass
                pCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFClass, pGeoDataset.SpatialReference, pFClass.ShapeFieldName, "")
            End If
            If pCursor Is Nothing Then Return pList
            Dim pFeature As IFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                If Not pFeature.Shape Is Nothing Then
                    If Not pFeature.Shape.IsEmpty Then pList.Add(pFeature)
                End If
                pFeature = pCursor.NextFeature
            Loop
            ArcObjectHelpers.ET_ReleaseObject(pCursor)
            pList.Sort(Function(a, b) a.OID.CompareTo(b.OID))
            Return pList
        End Function

        ''' <summary>The first polygon feature of the class at the point; Nothing when none is there.</summary>
        Private Function FeatureAt(ByVal pFClass As IFeatureClass, ByVal pPoint As IPoint) As IFeature
            Dim pGeoDataset As IGeoDataset = pFClass
            Dim pCursor As IFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPoint, pFClass, pGeoDataset.SpatialReference, pFClass.ShapeFieldName, "")
            If pCursor Is Nothing Then Return Nothing
            Dim pFeature As IFeature = pCursor.NextFeature
            ArcObjectHelpers.ET_ReleaseObject(pCursor)
            Return pFeature
        End Function

        Private Sub AddXY(ByVal pPC As IPointCollection, ByVal xy() As Double)
            Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
            p.PutCoords(xy(0), xy(1))
            pPC.AddPoint(p)
        End Sub

        ''' <summary>Where the ray from pFrom away from pToward leaves the box.</summary>
        Private Function RayToBox(ByVal pFrom() As Double, ByVal pToward() As Double, ByVal x0 As Double, ByVal y0 As Double, _
                                  ByVal x1 As Double, ByVal y1 As Double) As Double()
            Dim dx As Double = pFrom(0) - pToward(0), dy As Double = pFrom(1) - pToward(1)
            Dim t As Double = Double.MaxValue
            If dx > 0 Then t = Min(t, (x1 - pFrom(0)) / dx)
            If dx < 0 Then t = Min(t, (x0 - pFrom(0)) / dx)
            If dy > 0 Then t = Min(t, (y1 - pFrom(1)) / dy)
            If dy < 0 Then t = Min(t, (y0 - pFrom(1)) / dy)
            Return New Double() {pFrom(0) + t * dx, pFrom(1) + t * dy}
        End Function

        ''' <summary>
        ''' The place of a point on the box edge, counter-clockwise from the lower left corner: 0 to
        ''' 1 along the bottom, 1 to 2 up the right side, 2 to 3 along the top, 3 to 4 down the left.
        ''' </summary>
        Private Function BoxPosition(ByVal p() As Double, ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double) As Double
            Dim dTol As Double = (x1 - x0 + y1 - y0) * 0.000000001
            If Abs(p(1) - y0) <= dTol And p(0) < x1 Then Return (p(0) - x0) / (x1 - x0)
            If Abs(p(0) - x1) <= dTol And p(1) < y1 Then Return 1 + (p(1) - y0) / (y1 - y0)
            If Abs(p(1) - y1) <= dTol And p(0) > x0 Then Return 2 + (x1 - p(0)) / (x1 - x0)
            Return 3 + (y1 - p(1)) / (y1 - y0)
        End Function

    End Module
End Namespace
