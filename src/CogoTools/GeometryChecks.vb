Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI

Namespace CogoTools
    Module GeometryChecks

        ''' <summary>Separators of the coordinate keys built below.</summary>
        Private Const conDELIM_COMMA As String = ","
        Private Const conDELIM_SEMICOLON As String = ";"

        ''' <summary>The parts of the error message: number, description, source, place.</summary>
        Private Const conERROR_TXT_Description As String = "Error Number: "
        Private Const conERROR_TXT_Description1 As String = vbCrLf & "Error Description: "
        Private Const conERROR_TXT_Source As String = vbCrLf & "Error Source: "
        Private Const conERROR_TXT_Description2 As String = vbCrLf & "Error in GeometryChecks "

        ''' <summary>The message when the licence refuses a class of 100 or more features.</summary>
        Private Const conSELECT_SEARCH_METHOD_WARN As String = "Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence."

        ''' <summary>
        ''' The search option "current extent only" (the hidden string 17033 the tools pass); any other
        ''' value searches the whole feature class.
        ''' </summary>
        Private ReadOnly conST_TXT_Each_Extent As String = StringTable.GetString(17033)

#Region "Geometric Network"


        ''' <summary>
        ''' Returns True after drawing, or False on refusal or error. bChecked is written only when
        ''' the count limit refuses the run.
        ''' </summary>
        Function ET_ArrowPoints(ByVal pActiveView As IActiveView, ByVal pFeatureClass As IFeatureClass, ByVal inSref As ISpatialReference, _
                  ByVal sWhat As String, ByRef bChecked As Boolean, ByVal Display As IDisplay, ByVal pAMSymbol As IArrowMarkerSymbol, _
                  ByVal pSymbol As IMarkerSymbol, ByVal lMax As Long, ByVal dAlong As Double) As Boolean

            '########################################################################################################################
            'Purpose: To add arrow marker symbol on the last segment of each line
            'Input: Feature class, search extent option, symbols, maximum feature count, position along the segment
            'Output: Screen graphics
            '########################################################################################################################
            Dim pGeometry As IGeometry
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pGeometryCollection As IGeometryCollection
            Dim pSegmentCol As ISegmentCollection
            Dim pToSegment As ISegment
            Dim pEnvelope As IEnvelope
            Dim pSpatFilter As ISpatialFilter
            Dim pMap As IMap
            Dim iCount As Long
            Dim dAngle, dAlongDistance As Double
            Dim pLine As ILine
            Dim lLoop As Long
            Dim lCount As Long
            Dim pPolyline As IPolyline
            Dim pPoint As IPoint


            Try

                pSpatFilter = New SpatialFilter
                With pSpatFilter
                    .GeometryField = pFeatureClass.ShapeFieldName
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End With

                'Get Map
                pMap = pActiveView.FocusMap

                Select Case sWhat
                    Case conST_TXT_Each_Extent

                        'Set extent of queryFilter
                        pEnvelope = pActiveView.Extent
                        pGeometry = pEnvelope
                        ' The view extent is in map coordinates. It is tagged with the map
                        ' reference and projected into inSref so that the filter geometry matches
                        ' the data being searched.
                        pGeometry.SpatialReference = pMap.SpatialReference
                        pGeometry.Project(inSref)
                        pSpatFilter.OutputSpatialReference(pSpatFilter.GeometryField) = inSref
                        pSpatFilter.Geometry = pGeometry

                        pFeatureCursor = pFeatureClass.Search(pSpatFilter, False)
                        pFeature = pFeatureCursor.NextFeature

                        'Determine if too many to display
                        iCount = pFeatureClass.FeatureCount(pSpatFilter)
                        ' The count limit applies only in current-extent mode. On refusal,
                        ' bChecked is cleared and False is returned, and Finally releases the
                        ' cursor opened above.
                        Select Case iCount
                            Case Is > lMax
                                bChecked = False
                                ET_ArrowPoints = False
                                Exit Function
                            Case Else
                        End Select

                    Case Else 'Entire Feature Class

                        pFeatureCursor = pFeatureClass.Search(Nothing, False)
                        pFeature = pFeatureCursor.NextFeature

                        iCount = pFeatureClass.FeatureCount(Nothing)

                End Select

                'Initalize
                lCount = 0
                lLoop = 1

                While Not pFeature Is Nothing
                    ' This Do loop runs only once. Exit Do skips features with no shape or an
                    ' empty shape, and the cursor still advances below.
                    Do While (Not pFeature.Shape Is Nothing)
                        If pFeature.Shape.IsEmpty Then Exit Do

                        'Cast the geometry as a IGeometryCollection
                        pGeometryCollection = pFeature.Shape
                        'Loop through the number of geometries
                        For i = 0 To pGeometryCollection.GeometryCount - 1
                            pSegmentCol = pGeometryCollection.Geometry(i)
                            ' Only the last segment of each part is used. A multipart line gets
                            ' one arrow per part, following its last segment's direction.
                            pToSegment = pSegmentCol.Segment(pSegmentCol.SegmentCount - 1)
                            ' The arrow goes 5 pixels, converted to map units, back from the end
                            ' of the last segment. A segment no longer than that uses its full
                            ' length, so short lines still get an arrow. For example, at 2 units
                            ' per pixel the offset is 10: a segment 50 long gives 40, and one 8
                            ' long gives -2, which falls back to 8.
                            dAlongDistance = pToSegment.Length - ConvertPixelsToRW(5)
                            If dAlongDistance <= 0 Then
                                dAlongDistance = pToSegment.Length
                            End If
                            ' lLoop is a progress marker reported by the error message: 2 inside
                            ' the part loop, 21 once drawing starts.
                            lLoop = 2
                            If dAlongDistance > 0 Then
                                lLoop = 21
                                pLine = New Line
                                If TypeOf pToSegment Is ICircularArc Then
                                    ' For arcs, the tangent at dAlongDistance gives the direction
                                    ' near the end, which the chord from FromPoint to ToPoint
                                    ' would not. Only the tangent's direction and start point are
                                    ' used, so its length of 1 does not matter.
                                    pToSegment.QueryTangent(esriSegmentExtension.esriExtendTangentAtTo, dAlongDistance, False, 1, pLine)
                                Else
                                    ' Straight segments take their own direction. The arrow
                                    ' position then comes from dAlong along a copy of the segment.
                                    pLine.PutCoords(pToSegment.FromPoint, pToSegment.ToPoint)
                                End If
                                dAngle = GeometryTools.ET_GetAngle2(pLine.FromPoint, pLine.ToPoint)
                                pAMSymbol.Angle = dAngle
                                Display.SetSymbol(pSymbol)
                                If TypeOf pToSegment Is ICircularArc Then
                                    pPoint = pLine.FromPoint
                                Else
                                    pPolyline = New Polyline
                                    pPolyline.FromPoint = pLine.FromPoint
                                    pPolyline.ToPoint = pLine.ToPoint
                                    pPoint = GeometryTools.ET_PointAtPosition(pPolyline, dAlong, True)

                                End If
                                ' Geometry arrives in inSref because of the filter's output
                                ' spatial reference. The point is projected to the map's reference
                                ' before drawing because the display works in map coordinates.
                                pPoint.SpatialReference = inSref
                                pPoint.Project(pMap.SpatialReference)
                                Display.DrawPoint(pPoint)
                            End If

                        Next
                        Exit Do
                    Loop
                    pFeature = pFeatureCursor.NextFeature
                    lCount = lCount + 1
                End While

                'Return values
                ET_ArrowPoints = True

            Catch ex As Exception
                ' lLoop is included to show how far the last feature got before the failure.
                MsgBox(conERROR_TXT_Description & Err.Number & _
                        conERROR_TXT_Description1 & Err.Description & _
                        conERROR_TXT_Source & Err.Source & _
                        conERROR_TXT_Description2 & lLoop)
                ET_ArrowPoints = False
            Finally
                'Release feature cursor
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try
        End Function

        Function ConvertPixelsToRW(ByVal pixelUnits As Double) As Double
            '*********************************************************************************************************************************
            'Purpose: Converts pixel units to real world units
            'Input: Device (pixel) units; mxdocument.focusmap
            'Returns: Real world distance units (projection of the data frame)
            '*********************************************************************************************************************************
            Dim mxDoc As IMxDocument = Nothing

            Try
                mxDoc = CType(AppContext.MxApplication, AppRef).Document
                ' The scale comes from the application document's focus map, not from any view
                ' passed to the callers.
                Dim pActiveView As IActiveView = mxDoc.FocusMap
                Dim pDisplayTrans As IDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
                Dim displayRect As tagRECT = pDisplayTrans.DeviceFrame
                Dim pixelExtent As Long = displayRect.right - displayRect.left
                Dim realWorldDisplayExtent As Double = pDisplayTrans.VisibleBounds.Width
                ' Map units per pixel is the visible width divided by the device width. For
                ' example, 2000 units across 1000 pixels gives 2, so 5 pixels is 10 units. A
                ' zero-width frame divides a Double by zero and gives an infinite or NaN scale
                ' rather than an exception.
                Dim pixelScale As Double = realWorldDisplayExtent / pixelExtent
                Dim RWunits As Double = pixelUnits * pixelScale
                ConvertPixelsToRW = RWunits
            Catch ex As Exception
                MsgBox(conERROR_TXT_Description & Err.Number & _
              conERROR_TXT_Description1 & Err.Description & _
              conERROR_TXT_Source & Err.Source & _
              conERROR_TXT_Description2)
                ' Returns 0 on failure. In ET_ArrowPoints this places the arrow at the full
                ' segment length.
                ConvertPixelsToRW = 0
            Finally
                'Release object
                ArcObjectHelpers.ET_ReleaseObject(mxDoc)
            End Try


        End Function

#End Region

#Region "Find Self-Intersect Polylines"
        ''' <summary>
        ''' There is no registration check here, and the search is always limited to the current
        ''' extent.
        ''' </summary>
        Function ET_GetVertices(ByVal pActiveView As IActiveView, ByVal pFLayer As IFeatureLayer, ByVal sRef As ISpatialReference, _
                        ByRef bChecked As Boolean, ByVal lMaxFeatures As Long) As IPointCollection

            '########################################################################################################################
            'Purpose: To get all the vertices within the current extent
            'Input: Feature layer, spatial reference, maximum feature count
            'Output: Multipoint collection of the vertices
            '########################################################################################################################
            Dim pGeometry, pGeometry2 As IGeometry
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pPointCollection, pPointCollection2 As IPointCollection
            Dim pEnvelope As IEnvelope
            Dim pSpatFilter As ISpatialFilter
            Dim pMap As IMap
            Dim iCount, lCount As Integer

            Try

                pSpatFilter = New SpatialFilter
                With pSpatFilter
                    .GeometryField = pFLayer.FeatureClass.ShapeFieldName
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End With

                'Get Map
                pMap = pActiveView.FocusMap

                'Set extent of queryFilter
                pEnvelope = pActiveView.Extent
                pGeometry = pEnvelope
                pGeometry.SpatialReference = pMap.SpatialReference
                pGeometry.Project(sRef)
                pSpatFilter.OutputSpatialReference(pSpatFilter.GeometryField) = sRef
                pSpatFilter.Geometry = pGeometry

                'Get the count of features to be searched 
                iCount = pFLayer.FeatureClass.FeatureCount(pSpatFilter)

                ' The limit is checked before any cursor opens. Going over the limit returns
                ' Nothing and clears bChecked. An error also returns Nothing but leaves bChecked
                ' untouched, so callers tell the two cases apart by bChecked.
                Select Case iCount
                    Case Is > lMaxFeatures
                        ET_GetVertices = Nothing
                        bChecked = False
                        Exit Function
                    Case Else
                End Select

                'Initiate the multipoint class
                pPointCollection2 = New Multipoint

                lCount = 0
                'Search the features
                pFeatureCursor = pFLayer.Search(pSpatFilter, False)
                pFeature = pFeatureCursor.NextFeature
                While Not pFeature Is Nothing
                    Do While (Not pFeature.Shape Is Nothing)
                        If Not pFeature.Shape.IsEmpty Then
                            ' ShapeCopy is used, so adding to the multipoint works on a copy of
                            ' the feature's geometry. Vertices shared by several features are
                            ' added once per feature.
                            pGeometry2 = pFeature.ShapeCopy
                            pPointCollection = pGeometry2
                            pPointCollection2.AddPointCollection(pPointCollection)
                        End If
                        Exit Do
                    Loop
                    pFeature = pFeatureCursor.NextFeature
                    lCount = lCount + 1
                End While
                ET_GetVertices = pPointCollection2

            Catch ex As Exception
                MsgBox(Err.Description & " in GetVertices")
                ET_GetVertices = Nothing
            Finally
                'Release feature cursor
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try
        End Function

        Function ET_FindDupPolylines(ByVal pActiveView As IActiveView, ByVal pFeatureClass As IFeatureClass, ByVal inSref As ISpatialReference, _
           ByVal sWhat As String, ByVal dFuzzy As Double, ByVal lMax As Long, ByRef bChecked As Boolean) As IGeometryCollection
            Const conERROR_TXT As String = " in ET_FindDupPolylines"
            '********************************************************************************************************************************************************
            'Purpose: To work out the FROM and TO point of the polyline and check whether there is any overlaping polylines
            'Input: pActiveView(IActiveView), pFeatureClass(IFeatureClass), inSref(ISpatialReference), sWhat(String), dFuzzy(Double), lMax(long), bChecked(Boolean)
            'Return: Geometry(IgeometryCollection)
            '********************************************************************************************************************************************************
            Dim pSpatFilter As ISpatialFilter
            Dim pEnvelope As IEnvelope 'the envelope of the current map extent
            Dim pGeometry As IGeometry 'project the pEnvelope in source map coordiate system
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pMap As IMap
            Dim lFCount As Long 'the total number of features
            Dim lDigit As Integer
            Dim ePoint, sPoint As IPoint 'the FROM and TO point
            Dim sFromLoc, sToLoc, sFromLoc2, sToLoc2 As String 'the X and Y of each FROM and TO points
            Dim FirstCombin, SecondCombin As String 'X and Y FROM and TO points then put them on one string
            Dim FirstCombin2, SecondCombin2 As String 'Y and X FROM and TO points then put them on one string
            Dim pDicPoints As Dictionary(Of String, String)
            Dim lLoop As Integer
            Dim lLoop2 As Long
            Dim lRowID As Long
            Dim pPolyline As IPolyline
            Dim pOutGeometryColl As IGeometryCollection

            Try
                'Check for 100 features
                lLoop = pFeatureClass.FeatureCount(Nothing)
                ' Unregistered copies refuse any feature class with 100 or more features in total,
                ' even when only the current extent is searched.
                If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                    If lLoop < 100 Then
                    Else
                        MsgBox(conSELECT_SEARCH_METHOD_WARN)
                        bChecked = False
                        ET_FindDupPolylines = Nothing
                        Exit Function
                    End If
                End If

                'Set number of decimal digits from the fuzzy tolerance
                lDigit = ArcObjectHelpers.GetDecimalDigits(dFuzzy)

                pDicPoints = New Dictionary(Of String, String) 'intial a dictionary 
                pSpatFilter = New SpatialFilter
                With pSpatFilter
                    .GeometryField = pFeatureClass.ShapeFieldName
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End With

                pMap = pActiveView.FocusMap
                Select Case sWhat
                    Case conST_TXT_Each_Extent
                        'Set extent of queryFilter
                        pEnvelope = pActiveView.Extent
                        pGeometry = pEnvelope
                        pGeometry.SpatialReference = pMap.SpatialReference
                        pGeometry.Project(inSref)
                        pSpatFilter.OutputSpatialReference(pSpatFilter.GeometryField) = inSref
                        pSpatFilter.Geometry = pGeometry

                        'Determine if too many to display
                        pFeatureCursor = pFeatureClass.Search(pSpatFilter, False)
                        pFeature = pFeatureCursor.NextFeature
                        lFCount = pFeatureClass.FeatureCount(pSpatFilter)
                        ' The count limit applies only in current-extent mode. The whole-class
                        ' path is limited only by the registration check. The cursor opened above
                        ' is released in Finally on this early exit.
                        If Not (lFCount <= lMax) Then
                            bChecked = False
                            ET_FindDupPolylines = Nothing
                            Exit Function
                        End If
                    Case Else 'Entire Feature Class
                        pFeatureCursor = pFeatureClass.Search(Nothing, False)
                        pFeature = pFeatureCursor.NextFeature
                        lFCount = pFeatureClass.FeatureCount(Nothing)
                End Select

                'loop the all the polylines
                pOutGeometryColl = New GeometryBag
                lLoop2 = 0
                While pFeature IsNot Nothing
                    Do While (Not pFeature.Shape Is Nothing)
                        pPolyline = pFeature.Shape  'Cast the polyline
                        If pFeature.Shape.IsEmpty = True Then Exit Do

                        lRowID = pFeature.OID
                        'Set Points of the polylines
                        ePoint = pPolyline.ToPoint
                        sPoint = pPolyline.FromPoint
                        ePoint = New Point
                        sPoint = New Point

                        ' With asRatio True, these points are taken at 0.1% and 99.9% of the
                        ' length, just inside each end. The key therefore depends on where the
                        ' line runs near its ends, not only on its end vertices. ePoint gets the
                        ' point near the from end and sPoint the point near the to end.
                        pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.001, True, ePoint)
                        pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.999, True, sPoint)

                        'Put the point into string
                        sFromLoc = Math.Round(ePoint.X, lDigit).ToString
                        sToLoc = Math.Round(ePoint.Y, lDigit).ToString
                        sFromLoc2 = Math.Round(sPoint.X, lDigit).ToString
                        sToLoc2 = Math.Round(sPoint.Y, lDigit).ToString

                        FirstCombin = sFromLoc & conDELIM_COMMA & sToLoc
                        SecondCombin = sFromLoc2 & conDELIM_COMMA & sToLoc2
                        ' Both orders of the pair are built, so a line digitised in the opposite
                        ' direction matches the stored key and is reported. Only the first order
                        ' is ever stored.
                        FirstCombin2 = FirstCombin & conDELIM_SEMICOLON & SecondCombin
                        SecondCombin2 = SecondCombin & conDELIM_SEMICOLON & FirstCombin
                        ' The first line with a given key stays in the dictionary and is not
                        ' output. Each later match is added to the bag, so n copies of a line give
                        ' n-1 outputs.
                        If Not pDicPoints.ContainsKey(FirstCombin2) And Not pDicPoints.ContainsKey(SecondCombin2) Then
                            pDicPoints.Add(FirstCombin2, lRowID)
                        Else
                            pOutGeometryColl.AddGeometry(pPolyline)
                        End If
                        Exit Do
                    Loop
                    pFeature = pFeatureCursor.NextFeature
                    lLoop2 = lLoop2 + 1
                End While
                'Output
                ET_FindDupPolylines = pOutGeometryColl

            Catch ex As Exception
                MsgBox(Err.Description & conERROR_TXT)
                ET_FindDupPolylines = Nothing
            Finally
                'Release feature cursor
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function

        Function ET_FindDupPoints(ByVal pActiveView As IActiveView, ByVal pFeatureClass As IFeatureClass, ByVal inSref As ISpatialReference, _
           ByVal sWhat As String, ByVal lMax As Long, ByVal dFuzzy As Double, ByRef bChecked As Boolean) As IPointCollection
            Const conERROR_TXT As String = " in ET_FindDupPoints "
            '********************************************************************************************************************************************************
            'Purpose: To check whether there are any points at the same location
            'Input: pActiveView(IActiveView), pFeatureClass(IFeatureClass), inSref(ISpatialReference), sWhat(String), lMax(long), dFuzzy(Double), bChecked(Boolean)
            'Return: Duplicate points(IPointCollection)
            '********************************************************************************************************************************************************
            Dim pSpatFilter As ISpatialFilter
            Dim pEnvelope As IEnvelope 'the envelope of the current map extent
            Dim pGeometry As IGeometry 'project the pEnvelope in source map coordiate system
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pMap As IMap
            Dim lFCount As Integer 'the number of features to be searched
            Dim lFeatCount As Integer 'the total number of features
            Dim lDigit As Integer
            Dim pPoint As IPoint
            Dim sXLoc, sYLoc As String 'the X and Y of the point
            Dim sKey As String 'X and Y put on one string
            Dim pDicPoints As Dictionary(Of String, String)
            Dim lLoop As Long
            Dim lLoop2 As Integer
            Dim lRowID As Integer
            Dim pOutPoints As IPointCollection

            Try
                'Check for 100 features
                lFeatCount = pFeatureClass.FeatureCount(Nothing)
                ' Unregistered copies refuse any feature class with 100 or more features in total,
                ' whatever search option is chosen.
                If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                    If lFeatCount < 100 Then
                    Else
                        MsgBox(conSELECT_SEARCH_METHOD_WARN)
                        bChecked = False
                        ET_FindDupPoints = Nothing
                        Exit Function
                    End If
                End If

                ' lLoop is a progress marker shown in the error message: 1 after the licence
                ' check, 2 once the filter is built, 5 after a feature has been processed.
                lLoop = 1
                'Set number of decimal digits from the fuzzy tolerance
                lDigit = ArcObjectHelpers.GetDecimalDigits(dFuzzy)

                pDicPoints = New Dictionary(Of String, String)
                pSpatFilter = New SpatialFilter
                With pSpatFilter
                    .GeometryField = pFeatureClass.ShapeFieldName
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End With

                pMap = pActiveView.FocusMap
                lLoop = 2
                Select Case sWhat
                    Case conST_TXT_Each_Extent
                        'Set extent of queryFilter
                        pEnvelope = pActiveView.Extent
                        pGeometry = pEnvelope
                        pGeometry.SpatialReference = pMap.SpatialReference
                        pGeometry.Project(inSref)
                        pSpatFilter.OutputSpatialReference(pSpatFilter.GeometryField) = inSref
                        pSpatFilter.Geometry = pGeometry

                        'Determine if too many to display
                        pFeatureCursor = pFeatureClass.Search(pSpatFilter, False)
                        pFeature = pFeatureCursor.NextFeature
                        lFCount = pFeatureClass.FeatureCount(pSpatFilter)
                        ' The count limit applies only in current-extent mode. The cursor opened
                        ' above is released in Finally on this early exit.
                        If Not (lFCount <= lMax) Then
                            bChecked = False
                            ET_FindDupPoints = Nothing
                            Exit Function
                        End If
                    Case Else 'Entire Feature Class
                        pFeatureCursor = pFeatureClass.Search(Nothing, False)
                        pFeature = pFeatureCursor.NextFeature
                        lFCount = pFeatureClass.FeatureCount(Nothing)
                End Select

                'loop the all the points
                pOutPoints = New Multipoint
                lLoop2 = 0
                While pFeature IsNot Nothing
                    Do While (Not pFeature.Shape Is Nothing)
                        ' The feature class must hold points. Any other shape fails this cast and
                        ' goes to the error handler.
                        pPoint = pFeature.Shape  'Cast the point
                        If pFeature.Shape.IsEmpty Then Exit Do

                        lRowID = pFeature.OID

                        'Put the point into string
                        sXLoc = Math.Round(pPoint.X, lDigit).ToString
                        sYLoc = Math.Round(pPoint.Y, lDigit).ToString
                        sKey = sXLoc & conDELIM_COMMA & sYLoc
                        ' The first point at a rounded key is kept and not output. Each later one
                        ' is added, so three coincident points give two output points.
                        If Not pDicPoints.ContainsKey(sKey) Then
                            pDicPoints.Add(sKey, lRowID)
                        Else
                            pOutPoints.AddPoint(pPoint)
                        End If
                        lLoop = 5
                        Exit Do
                    Loop
                    pFeature = pFeatureCursor.NextFeature
                    lLoop2 = lLoop2 + 1
                End While
                'Output
                ET_FindDupPoints = pOutPoints

            Catch ex As Exception
                MsgBox(Err.Description & conERROR_TXT & lLoop)
                ET_FindDupPoints = Nothing
            Finally
                'Release feature cursor
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try

        End Function
#End Region

#Region "Analyse Nodes"

        Function ET_AnalyseNodes(ByVal pActiveView As IActiveView, ByVal pFeatureLayer As IFeatureLayer, ByVal inSref As ISpatialReference, ByVal what As String, _
        ByVal nType As String, ByVal bTrueCoords As Boolean, ByVal lMax As Long, ByRef bChecked As Boolean) As IPointCollection
            '*********************************************************************************************************************************************
            'Purpose: To work out the FROM and TO point of the polyline and check whether there are problems at the nodes
            'Input: pActiveView(IActiveView), pFeatureLayer(IFeatureLayer), inSref(ISpatialReference), what(String), nType(String), lMax(long), bChecked(Boolean)
            'Return: Points showing problems at each node
            '*********************************************************************************************************************************************
            Dim pSpatFilter As ISpatialFilter
            Dim pEnvelope As IEnvelope 'the envelope of the current map extent
            Dim pGeometry As IGeometry 'project the pEnvelope in source map coordiate system
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pFeature As IFeature
            Dim pFeatureClass As IFeatureClass
            Dim pMap As IMap
            Dim lFCount As Long 'the total number of features
            Dim ePoint, sPoint As IPoint 'the FROM and TO point
            Dim sRowID As String
            Dim lRowID As Integer
            Dim sFromLoc, sToLoc As String
            Dim FirstCombin, SecondCombin As String 'X and Y FROM and TO points then put them on one string
            Dim strOIDs() As String
            Dim pDicPoints As Dictionary(Of String, String)
            Dim lLoop2 As Long
            Dim PointArray() As String
            Dim pPointCollection As IPointCollection
            Dim pFromPoint As IPoint
            Dim pPolyline As IPolyline
            Dim iPrecision As Integer 'how many digits for precision
            Dim dMinDist As Double
            Dim lFeatCount As Long
            Dim sFromLocF, sToLocF, sFromLoc2F, sToLoc2F As String 'the X and Y of each FROM and TO points


            Try
                pFeatureClass = pFeatureLayer.FeatureClass
                lFeatCount = pFeatureClass.FeatureCount(Nothing)
                ' Unregistered copies refuse any feature class with 100 or more features in total,
                ' whatever search option is chosen. Registered copies skip this check.
                If KeyData.CheckLicence(KeyData.GetLicenceLevel()) = False Then
                    If lFeatCount < 100 Then
                    Else
                        MsgBox(conSELECT_SEARCH_METHOD_WARN)
                        bChecked = False
                        ET_AnalyseNodes = Nothing
                        Exit Function
                    End If
                End If

                'get min distance per feature class
                dMinDist = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatureClass)
                'get the number of digits 
                iPrecision = ArcObjectHelpers.GetDecimalDigits(dMinDist)
                pDicPoints = New Dictionary(Of String, String)
                pSpatFilter = New SpatialFilter
                With pSpatFilter
                    .GeometryField = pFeatureClass.ShapeFieldName
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End With

                pMap = pActiveView.FocusMap
                Select Case what
                    Case conST_TXT_Each_Extent
                        'Set extent of queryFilter
                        pEnvelope = pActiveView.Extent
                        pGeometry = pEnvelope
                        pGeometry.SpatialReference = pMap.SpatialReference
                        pGeometry.Project(inSref)
                        pSpatFilter.OutputSpatialReference(pSpatFilter.GeometryField) = inSref
                        pSpatFilter.Geometry = pGeometry

                        pFeatureCursor = pFeatureLayer.Search(pSpatFilter, False)
                        pFeature = pFeatureCursor.NextFeature
                        lFCount = pFeatureLayer.FeatureClass.FeatureCount(pSpatFilter)

                        If Not (lFCount <= lMax) Then
                            bChecked = False
                            ET_AnalyseNodes = Nothing
                            Exit Function
                        End If

                    Case Else 'Entire Feature Class
                        pFeatureCursor = pFeatureLayer.Search(Nothing, False)
                        pFeature = pFeatureCursor.NextFeature
                        lFCount = pFeatureLayer.FeatureClass.FeatureCount(Nothing)
                End Select

                'loop the all the polylines
                pPointCollection = New Multipoint
                lLoop2 = 0

                While pFeature IsNot Nothing
                    Do While (Not pFeature.Shape Is Nothing)
                        If pFeature.Shape.IsEmpty Then Exit Do

                        pPolyline = CType(pFeature.ShapeCopy, IPolyline)  'Cast the polyline
                        lRowID = pFeature.OID
                        'Get the From and To Points
                        ePoint = pPolyline.ToPoint
                        sPoint = pPolyline.FromPoint
                        ' Ends are formatted to iPrecision decimals, so ends closer than the
                        ' rounding step usually share a key and count as one node. Ends just
                        ' either side of a rounding boundary stay apart. For example, with
                        ' iPrecision 2, 5.121 and 5.118 both become 5.12. The invariant culture
                        ' keeps the decimal point apart from the comma between X and Y.
                        sFromLocF = ePoint.X.ToString("F" & iPrecision, Globalization.CultureInfo.InvariantCulture) 'pPolyline.ToPoint.X
                        sToLocF = ePoint.Y.ToString("F" & iPrecision, Globalization.CultureInfo.InvariantCulture) 'pPolyline.ToPoint.Y
                        sFromLoc2F = sPoint.X.ToString("F" & iPrecision, Globalization.CultureInfo.InvariantCulture) 'pPolyline.FromPoint.X
                        sToLoc2F = sPoint.Y.ToString("F" & iPrecision, Globalization.CultureInfo.InvariantCulture) 'pPolyline.FromPoint.Y
                        'Build the to and from points as strings
                        FirstCombin = sFromLocF & conDELIM_COMMA & sToLocF
                        SecondCombin = sFromLoc2F & conDELIM_COMMA & sToLoc2F
                        'Check to see if values are already in the dictionary and append the value if they are
                        If Not pDicPoints.ContainsKey(FirstCombin) Then
                            pDicPoints.Add(FirstCombin, lRowID.ToString)
                        Else 'This node is already present, so add node value to the dictionary
                            sRowID = pDicPoints.Item(FirstCombin)
                            pDicPoints.Item(FirstCombin) = sRowID & conDELIM_COMMA & CType(lRowID, String)
                        End If
                        'Check to see if the reverse points (end and start) are in the dictionary
                        If Not pDicPoints.ContainsKey(SecondCombin) Then
                            pDicPoints.Add(SecondCombin, lRowID.ToString)
                        Else 'This node is already present, so add node value to the dictionary
                            sRowID = pDicPoints.Item(SecondCombin)
                            pDicPoints.Item(SecondCombin) = sRowID & conDELIM_COMMA & CType(lRowID, String)
                        End If

                        Exit Do
                    Loop
                    pFeature = pFeatureCursor.NextFeature
                    lLoop2 = lLoop2 + 1
                End While


                'Build a point for each node
                For Each sFromLoc In pDicPoints.Keys
                    ' Split is limited to 2 parts, so everything after the first delimiter is kept
                    ' as the Y text. Keys were formatted in the invariant culture with no digit
                    ' grouping, so no separator adds further delimiters.
                    strOIDs = Split(sFromLoc, conDELIM_COMMA, 2)
                    sToLoc = pDicPoints.Item(sFromLoc)
                    PointArray = Split(sToLoc, conDELIM_COMMA)
                    ' UBound of the OID list is one less than the number of line ends recorded at
                    ' this node. For example, the value "5,9" splits into two entries, UBound is
                    ' 1, and two line ends meet here. A line that starts and ends at the same
                    ' rounded point adds its own OID twice.
                    lRowID = UBound(PointArray)

                    pFromPoint = New Point
                    ' The key strings are converted back to numbers, so each node point sits at
                    ' the rounded coordinates, not at the exact line end.
                    pFromPoint.PutCoords(Double.Parse(strOIDs(0), Globalization.CultureInfo.InvariantCulture), Double.Parse(strOIDs(1), Globalization.CultureInfo.InvariantCulture)) 'Set From Point
                    ' ID holds the end count minus one, as worked out above. Anyone reading it
                    ' must add one to get the number of line ends at the node.
                    pFromPoint.ID = lRowID 'Use ID to store number of lines at node

                    ' nType must match one of these literal strings exactly. Any other value adds
                    ' no points and returns an empty multipoint.
                    If (nType = "All") Then

                        pPointCollection.AddPoint(pFromPoint)

                    ElseIf (nType = "Free Start Nodes") Then
                        ' Keeps nodes touched by exactly one line end.
                        If lRowID = 0 Then
                            pPointCollection.AddPoint(pFromPoint)
                        End If
                    ElseIf (nType = "Free Nodes") Then
                        ' Keeps nodes touched by exactly two line ends.
                        If lRowID = 1 Then
                            pPointCollection.AddPoint(pFromPoint)
                        End If
                    ElseIf (nType = "Pseudo Nodes") Then
                        ' Keeps nodes touched by three or more line ends.
                        If lRowID > 1 Then
                            pPointCollection.AddPoint(pFromPoint)
                        End If
                    ElseIf (nType = "2 or More Features") Then
                        ' Keeps nodes touched by one or two line ends.
                        If lRowID = 0 Or lRowID = 1 Then
                            pPointCollection.AddPoint(pFromPoint)
                        End If
                    ElseIf (nType = "2 or less Features") Then
                        ' Keeps nodes touched by one line end, or by three or more.
                        If lRowID = 0 Or lRowID > 1 Then
                            pPointCollection.AddPoint(pFromPoint)
                        End If
                    ElseIf (nType = "End Nodes") Then
                        ' Keeps nodes touched by two or more line ends.
                        If lRowID >= 1 Then
                            pPointCollection.AddPoint(pFromPoint)
                        End If
                    End If
                Next

                'Return the multi point collection
                ET_AnalyseNodes = pPointCollection

            Catch ex As Exception
                MsgBox(Err.Description & " in ET_AnalyseNodes")
                ET_AnalyseNodes = Nothing
            Finally
                'Release feature cursor
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            End Try
        End Function

#End Region
    End Module
End Namespace
