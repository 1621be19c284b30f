' Turns features read from a cursor into graphic elements on the focus map of the running ArcMap
' application, and its last function turns graphic elements back into features of a layer. Most
' feature functions walk the whole cursor and copy each non-empty shape. They derive a new
' geometry from it through GeometryBuilder, GeometryTools or the shape's own interfaces, and pass
' the result to GraphicsDrawing with a label that can come from an attribute field. While looping
' they move the status-bar step progressor and gather every input shape in an InvalidArea, which
' is invalidated once after the loop so the display redraws that region. ET_GraphicPointAtDistance
' handles only the first feature and has no progressor. Errors are caught, shown in a message box
' and returned as False, and the Finally blocks release the document and map references.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Namespace CogoTools

''' <summary>
''' The functions share no module-level state: each one builds its own document, map, progressor and
''' InvalidArea references from the IApplication it receives, so they can be called in any order and
''' independently of each other.
''' </summary>
Module GraphicsGenerators

    ' 生成外接圆graphic
    Public Function ET_BoundingCircleGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
        Optional ByVal bSingle As Boolean = False) As Boolean

        ' Draws bounding-circle polygon graphics. With bSingle False, each polyline or polygon
        ' with at least two vertices gets its own circle from
        ' GeometryBuilder.ET_GetBoundingCircle. With bSingle True, their vertices are pooled into
        ' one multipoint and a single circle is drawn after the loop. Point features are pooled
        ' whatever bSingle is. Returns True when the walk completes, and False when the cursor is
        ' Nothing or any step throws.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        ' pGeom starts as Nothing because it is read after the loop, where it holds the last shape
        ' copied from the cursor; that shape's geometry type decides whether the pooled multipoint
        ' is turned into a circle.
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry = Nothing
        Dim pPointColl As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pCirclePolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim j As Integer
        ' lLenth is set to a stage number before each step and appended to the error message in
        ' the Catch block, so a message ending in 5, for example, means the failure happened in
        ' the geometry-specific work for some feature.
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pTempGeoColl As ESRI.ArcGIS.Geometry.IPointCollection
        ' Passed to ET_GetBoundingCircle on every call, both per feature and for the pooled
        ' multipoint; this function does not read it afterwards.
        Dim varRadius As Double

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            ' IMap and IActiveView are two interfaces of the same map object, so this assignment
            ' only switches interface; the active view supplies the screen display that the
            ' InvalidArea needs below.
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            ' A Nothing cursor returns False before the progressor or display is touched; the
            ' Finally block still runs, so pMxDoc and pMap are released on this path too.
            If pFeatureCursor Is Nothing Then
                ET_BoundingCircleGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            ' lCount is the caller's feature count and only drives the progressor. The / result is
            ' rounded to even when assigned to an Integer: 250 gives 2.5, which becomes 2, and 350
            ' gives 3.5, which becomes 4. Counts of 50 or less give a step value of 0.
            lDivide = lCount / 100

            pStepPro.MinRange = 1
            ' The range is one wider than lCount. The loop writes positions only while j is below
            ' lCount, so for lCount 100 the positions written are 0 through 99.
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            lLenth = 15
            ' The InvalidArea gathers the extent of every processed input shape and is invalidated
            ' once after the loop, instead of the display being refreshed for each feature.
            pInvalidArea = New InvalidArea

            lLenth = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay

            lLenth = 17
            ' The first feature is read before the loop because its Fields collection is used to
            ' resolve the label field once for the whole cursor; every feature from one cursor
            ' shares the same field list.
            pFeature = pFeatureCursor.NextFeature
            'Check for existing name field
            lLenth = 18
            ' A blank or whitespace-only sName means no label field; otherwise sName is treated as
            ' a field name. If FindField returns -1 because no such field exists, the loop skips
            ' the per-feature lookup and the caller's sName text becomes the label of every
            ' graphic.
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            j = 0
            lLenth = 2
            ' Shared pool for bSingle mode and for point features; a Multipoint accepts single
            ' points through AddPoint and whole vertex sets through AddPointCollection.
            pTempGeoColl = New Multipoint

            ' One pass per feature. The cursor advances at the bottom, after the Other label, so
            ' features skipped for an empty shape still move the progressor and the counter.
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    ' ShapeCopy returns a clone of the stored shape, so adding it to the pool or
                    ' the invalid area leaves the feature's own geometry untouched.
                    pGeom = pFeature.ShapeCopy
                    ' An empty shape jumps straight to the progress update. pGeom keeps this empty
                    ' copy, and if it is the last feature, its type still drives the decision
                    ' after the loop.
                    If pGeom.IsEmpty Then GoTo Other

                    ' Only the input shape's extent is registered here, before any derived
                    ' geometry exists.
                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    ' With a label field, sName is overwritten for each non-empty feature: a
                    ' DBNull value gives an empty label and anything else gives its ToString text.
                    ' After the loop, sName holds the last such feature's label, which is also the
                    ' label of the pooled circle.
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If

                    lLenth = 5
                    ' Polylines and polygons both implement IPointCollection, so their vertices
                    ' can be pooled or measured directly. Multipoints, multipatches and other
                    ' types match neither branch and produce nothing.
                    If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pPointColl = pGeom
                        If bSingle = False Then
                            ' Shapes with fewer than two vertices are skipped, so
                            ' ET_GetBoundingCircle is only called per feature with two or more
                            ' vertices.
                            If pPointColl.PointCount >= 2 Then
                                pCirclePolygon = GeometryBuilder.ET_GetBoundingCircle(pPointColl, varRadius)
                                ' A Nothing result from the builder is skipped without a message,
                                ' so one shape that yields no circle does not stop the run.
                                If Not pCirclePolygon Is Nothing Then
                                    GraphicsDrawing.ET_DrawPolygonGraphic(pCirclePolygon, sName)
                                End If
                            End If
                        Else
                            ' In single mode nothing is drawn per feature; the vertices are
                            ' appended to the shared multipoint, and the one circle is built after
                            ' the loop.
                            pTempGeoColl.AddPointCollection(pPointColl)
                        End If
                    ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                        ' Points are pooled in both modes, because one point alone would never
                        ' pass the two-vertex test used for per-feature circles.
                        pTempGeoColl.AddPoint(CType(pGeom, ESRI.ArcGIS.Geometry.IPoint))
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    ' The progressor is only updated while j is below lCount, so a count smaller
                    ' than the real number of features just stops the bar from moving. The message
                    ' is a StringTable text followed by Str(j), which puts a leading space before
                    ' non-negative numbers, for example " 7".
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    ' Position is set to j before Step, so each update starts from the feature
                    ' index rather than from the sum of earlier steps.
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                ' j counts every feature read, including those skipped for a missing or empty
                ' shape.
                j = j + 1
            Loop

            ' The pool is used only if the last geometry read was a polyline or polygon with
            ' bSingle True, or a point. Example: a cursor of three points followed by one polygon,
            ' with bSingle False, draws one circle for the polygon and no circle for the points,
            ' because the last type is polygon and bSingle is False.
            If Not pGeom Is Nothing Then
                If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    If bSingle = True Then
                        If pTempGeoColl.PointCount >= 2 Then
                            pCirclePolygon = GeometryBuilder.ET_GetBoundingCircle(pTempGeoColl, varRadius)
                            If Not pCirclePolygon Is Nothing Then
                                GraphicsDrawing.ET_DrawPolygonGraphic(pCirclePolygon, sName)
                            End If
                        End If
                    End If
                ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                    ' For a point as the last geometry the pool is used whatever bSingle is; two
                    ' or more pooled points give one circle around everything pooled, including
                    ' any polyline or polygon vertices added in single mode.
                    If pTempGeoColl.PointCount >= 2 Then
                        pCirclePolygon = GeometryBuilder.ET_GetBoundingCircle(pTempGeoColl, varRadius)
                        If Not pCirclePolygon Is Nothing Then
                            GraphicsDrawing.ET_DrawPolygonGraphic(pCirclePolygon, sName)
                        End If
                    End If
                End If
            End If

            ' The progressor is hidden and the invalid area flushed only when the loop finishes;
            ' an exception goes straight to the Catch block.
            pStepPro.Hide()
            ' esriAllScreenCaches asks the display to redraw every cache over the gathered area;
            ' the CShort matches the parameter type of Invalidate.
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ET_BoundingCircleGraphics = True
        Catch ex As Exception
            ' Err.Description gives the text of the caught exception. The stage marker at the end
            ' of the message shows which step failed.
            MsgBox(Err.Description & StringTable.GetString(18024) & lLenth)
            ET_BoundingCircleGraphics = False
        Finally
            ' Because these calls sit in Finally, the document and map references are released on
            ' success, on the early exit and after an error alike.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try

    End Function

    ' 生成凸包graphic
    Public Function ET_ConvexGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
        Optional ByVal bSingle As Boolean = False) As Boolean

        ' Same walk as ET_BoundingCircleGraphics, but the derived shape is the convex hull from
        ' GeometryBuilder.ET_CalcConvexHull. A shape needs more than two vertices before a hull is
        ' attempted. bSingle pools polyline and polygon vertices into one multipoint for a single
        ' hull, and points are pooled in both modes.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry = Nothing
        Dim pPointColl As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pPolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pTempGeoColl As ESRI.ArcGIS.Geometry.IPointCollection

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_ConvexGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            ' As in the circle function, for lCount 1000 the step value is 10, and the loop still
            ' resets Position to j before each Step.
            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            lLenth = 15
            pInvalidArea = New InvalidArea

            lLenth = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay

            lLenth = 17
            pFeature = pFeatureCursor.NextFeature
            'Check for existing name field
            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            j = 0
            lLenth = 2
            ' Multipoint pool for bSingle mode and for point features; it receives vertex
            ' collections and single points alike.
            pTempGeoColl = New Multipoint

            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy
                    ' An empty shape skips the hull work but still leaves its copy in pGeom for
                    ' the test after the loop.
                    If pGeom.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If

                    lLenth = 5
                    If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pPointColl = pGeom
                        If bSingle = False Then
                            ' At least three vertices are required, the smallest count that can
                            ' enclose area, so a two-vertex polyline is skipped here even though
                            ' the bounding-circle variant would accept it.
                            If pPointColl.PointCount > 2 Then
                                pPolygon = GeometryBuilder.ET_CalcConvexHull(pPointColl)
                                If Not pPolygon Is Nothing Then
                                    GraphicsDrawing.ET_DrawPolygonGraphic(pPolygon, sName)
                                End If
                            End If
                        Else
                            pTempGeoColl.AddPointCollection(pPointColl)
                        End If
                    ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                        pTempGeoColl.AddPoint(CType(pGeom, ESRI.ArcGIS.Geometry.IPoint))
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            If Not pGeom Is Nothing Then
                If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    If bSingle = True Then
                        ' Same three-point minimum for the pooled hull: if only two points were
                        ' pooled, no graphic is drawn after the loop.
                        If pTempGeoColl.PointCount > 2 Then
                            pPolygon = GeometryBuilder.ET_CalcConvexHull(pTempGeoColl)
                            If Not pPolygon Is Nothing Then
                                GraphicsDrawing.ET_DrawPolygonGraphic(pPolygon, sName)
                            End If
                        End If
                    End If
                ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                    ' With a point as the last geometry, the pooled hull is drawn whatever bSingle
                    ' is, provided at least three points were gathered.
                    If pTempGeoColl.PointCount > 2 Then
                        pPolygon = GeometryBuilder.ET_CalcConvexHull(pTempGeoColl)
                        If Not pPolygon Is Nothing Then
                            GraphicsDrawing.ET_DrawPolygonGraphic(pPolygon, sName)
                        End If
                    End If
                End If
            End If

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ET_ConvexGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult
            ' Same report format as the other functions, with a different StringTable entry
            ' between the exception text and the stage marker.
            x = MsgBox(Err.Description & StringTable.GetString(18083) & lLenth)

            ET_ConvexGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try

    End Function

    ' 生成外包矩形graphic
    Public Function ET_EnvelopeGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
         Optional ByVal bSingle As Boolean = False) As Boolean

        ' Draws rectangular envelope polygons: a shape's Envelope is turned into a polygon by
        ' GeometryBuilder.ET_Envelop2Polygon. Unlike the two variants above, single mode and point
        ' features pool whole geometries in a GeometryBag rather than vertices, and the bag's
        ' Envelope covers all members at once.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry = Nothing
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pPolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        ' IGeometryBag view of the same object as pGeometryColl: the collection interface is used
        ' to add members, and the bag interface is used to read the combined Envelope.
        Dim pTempGeoColl As ESRI.ArcGIS.Geometry.IGeometryBag
        Dim pGeometryColl As ESRI.ArcGIS.Geometry.IGeometryCollection

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_EnvelopeGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            lLenth = 15
            pInvalidArea = New InvalidArea

            lLenth = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay

            lLenth = 17
            pFeature = pFeatureCursor.NextFeature
            'Check for existing name field

            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            j = 0

            lLenth = 2
            ' The bag starts empty, and its GeometryCount stays 0 when nothing is pooled; the
            ' tests after the loop check that count.
            pGeometryColl = New GeometryBag

            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy
                    If pGeom.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If

                    lLenth = 5
                    If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        If bSingle = False Then
                            ' No vertex minimum here, because any non-empty polyline or polygon
                            ' has an envelope.
                            pEnvelope = pGeom.Envelope
                            pPolygon = GeometryBuilder.ET_Envelop2Polygon(pEnvelope)
                            GraphicsDrawing.ET_DrawPolygonGraphic(pPolygon, sName)
                        Else
                            ' The shape itself is pooled, not its vertices. For example, envelopes
                            ' from (0,0)-(10,5) and (20,0)-(22,2) combine into (0,0)-(22,5) when
                            ' the bag's envelope is read.
                            pGeometryColl.AddGeometry(pGeom)
                        End If

                    ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                        pGeometryColl.AddGeometry(pGeom)
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            If Not pGeom Is Nothing Then
                If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                    If bSingle = True Then
                        ' One pooled geometry is enough, since a single shape still has an
                        ' envelope; a single pooled point gives an envelope of zero width and
                        ' height.
                        If pGeometryColl.GeometryCount > 0 Then
                            ' Only the interface changes here; the bag is the same object that
                            ' received the AddGeometry calls.
                            pTempGeoColl = pGeometryColl
                            pEnvelope = pTempGeoColl.Envelope
                            pPolygon = GeometryBuilder.ET_Envelop2Polygon(pEnvelope)
                            GraphicsDrawing.ET_DrawPolygonGraphic(pPolygon, sName)
                        End If
                    End If
                ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                    If pGeometryColl.GeometryCount > 0 Then
                        pTempGeoColl = pGeometryColl
                        ' Points are pooled in both modes, so with a point as the last geometry
                        ' this rectangle covers every pooled member.
                        pEnvelope = pTempGeoColl.Envelope
                        pPolygon = GeometryBuilder.ET_Envelop2Polygon(pEnvelope)
                        GraphicsDrawing.ET_DrawPolygonGraphic(pPolygon, sName)
                    End If
                End If
            End If

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ET_EnvelopeGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18126) & lLenth)

            ET_EnvelopeGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    '生成要素的外接矩形
    Public Function ET_BoundingRectangleGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws, for each polyline or polygon, the rectangle returned by
        ' GeometryBuilder.ET_GetBoundingRectangle. There is no single mode, and points and other
        ' types are skipped. The label lookup and progress reporting follow the same pattern as
        ' the functions above.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeomIn As ESRI.ArcGIS.Geometry.IGeometry
        Dim pPolycurve As ESRI.ArcGIS.Geometry.IPolycurve
        Dim pRectanglePoly As ESRI.ArcGIS.Geometry.IPolygon
        Dim dLength As Double, dWidth As Double
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pMapSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            pMapSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_BoundingRectangleGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            ' Unlike the earlier functions, lLenth is not set before these setup steps, so a
            ' failure here reports the Integer default of 0.
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pActiveView.ScreenDisplay

            pFeature = pFeatureCursor.NextFeature
            'Check for existing name field
            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            j = 0

            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeomIn = pFeature.ShapeCopy
                    ' An empty shape goes to the progress update; no pooling happens in this
                    ' function, so the copy is not kept for later use.
                    If pGeomIn.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeomIn)

                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If

                    lLenth = 5
                    If pGeomIn.GeometryType = esriGeometryType.esriGeometryPolyline Or pGeomIn.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        ' Both polylines and polygons implement IPolycurve, which is the type
                        ' handed to ET_GetBoundingRectangle.
                        pPolycurve = pGeomIn
                        ' The second argument is a StringTable text supplied by this caller; what
                        ' it selects is decided inside ET_GetBoundingRectangle.
                        pRectanglePoly = GeometryBuilder.ET_GetBoundingRectangle(pPolycurve, StringTable.GetString(18173), dLength, dWidth)
                        If Not pRectanglePoly Is Nothing Then
                            GraphicsDrawing.ET_DrawPolygonGraphic(pRectanglePoly, sName)
                        End If
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ET_BoundingRectangleGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18182) & lLenth)

            ET_BoundingRectangleGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 生成等面积圆graphic
    Public Function ET_EACircleGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws, for each polygon, the circle produced by GeometryBuilder.ET_GetEACircle from the
        ' whole polygon. Polylines, points and other types are read and counted but produce
        ' nothing.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pEACirclePolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_EACircleGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature = pFeatureCursor.NextFeature

            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'Main loop through the recordset
            j = 0
            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy
                    If pGeom.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If

                    lLenth = 5
                    ' Only polygons qualify; the builder receives the polygon geometry itself
                    ' rather than a vertex collection.
                    If pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pEACirclePolygon = GeometryBuilder.ET_GetEACircle(pGeom)
                        If Not pEACirclePolygon Is Nothing Then
                            GraphicsDrawing.ET_DrawPolygonGraphic(pEACirclePolygon, sName)
                        End If
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ET_EACircleGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            ' CStr here and the implicit conversion used in the other functions give the same text
            ' for the stage marker.
            x = MsgBox(Err.Description & StringTable.GetString(18337) & CStr(lLenth))

            ET_EACircleGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 缓冲区graphic
    Public Function ET_BufferGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal dBuf As Double, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Buffers each non-empty shape by dBuf, in the units of the shape's spatial reference, and
        ' draws the result as a polygon graphic. No geometry type is filtered out.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pTopoOp As ESRI.ArcGIS.Geometry.ITopologicalOperator
        Dim pBufferPolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_BufferGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature = pFeatureCursor.NextFeature
            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'Main loop through the recordset 
            'show a info to indicate progress of conversion
            j = 0

            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then

                    pGeom = pFeature.ShapeCopy

                    If pGeom.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lLenth = 5
                    ' No type test comes before the buffer: points, polylines and polygons all
                    ' implement ITopologicalOperator, so each gets a buffer polygon.
                    pTopoOp = CType(pGeom, ITopologicalOperator)

                    ' Perform the buffer operation
                    lLenth = 51
                    ' Stage markers 51 and 52 surround the buffer call, so an error message ending
                    ' in 51 points at this call rather than at the drawing that follows.
                    pBufferPolygon = CType(pTopoOp.Buffer(dBuf), ESRI.ArcGIS.Geometry.IPolygon)
                    lLenth = 52

                    If Not pBufferPolygon Is Nothing Then
                        GraphicsDrawing.ET_DrawPolygonGraphic(pBufferPolygon, sName)
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ET_BufferGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18247) & lLenth)
            ET_BufferGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 中心点graphic
    Public Function ET_CentroidGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws a point graphic at the centroid of each polygon, read through the polygon's IArea
        ' interface; other types produce nothing.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pArea As ESRI.ArcGIS.Geometry.IArea
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_CentroidGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature = pFeatureCursor.NextFeature
            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'Main loop through the recordset 
            'show a info to indicate progress of conversion
            j = 0

            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then

                    pGeom = pFeature.ShapeCopy

                    If pGeom.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                            sName = pFeature.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lLenth = 5
                    If pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        pArea = pGeom
                        ' IArea.Centroid is the centre of gravity and can fall outside a concave
                        ' polygon; for a U shape, for example, it lies in the opening.
                        pPoint = pArea.Centroid
                        GraphicsDrawing.ET_DrawPointGraphic(pPoint, sName)
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ET_CentroidGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult
            x = MsgBox(Err.Description & StringTable.GetString(18290) & lLenth)
            ET_CentroidGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 按距离生成点graphic
    Public Function ET_GraphicPointAtDistance(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal dSplitLength As Double, ByVal pEnv1 As IEnvelope, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Handles only the first feature from the cursor. It places one point graphic at distance
        ' dSplitLength along the feature's line, or along a polygon's boundary. Returns False
        ' without drawing when the cursor is Nothing, the shape is missing or empty, its length is
        ' 0, or the distance is longer than the shape. There is no progressor here.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pNewPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim pPolycurve As ESRI.ArcGIS.Geometry.IPolycurve
        Dim pTopoOp As ESRI.ArcGIS.Geometry.ITopologicalOperator2
        Dim lLenth As Integer
        ' Declared Long here while the other functions use Integer; FindField's -1 compares the
        ' same way with either type.
        Dim lFieldIndex As Long
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim dRatio As Double, dLength As Double
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If

            ' Only one NextFeature call is made, so any further features in the cursor are left
            ' unread.
            pFeature = pFeatureCursor.NextFeature

            If pFeature.Shape Is Nothing Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            pGeom = pFeature.ShapeCopy
            If pGeom.IsEmpty Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            ' A polygon's Boundary gives its outline as a polyline, which can be walked by
            ' distance; any other type is cast directly to IPolycurve, and a cast that fails is
            ' reported through the Catch block.
            If pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pTopoOp = CType(pGeom, ITopologicalOperator2)
                pPolycurve = CType(pTopoOp.Boundary, ESRI.ArcGIS.Geometry.IPolycurve)
            Else
                pPolycurve = CType(pGeom, ESRI.ArcGIS.Geometry.IPolycurve)
            End If
            dLength = pPolycurve.Length
            ' A zero length would make the ratio below a division by zero, so such shapes return
            ' False first.
            If dLength = 0 Then
                ET_GraphicPointAtDistance = False
                Exit Function
            End If
            lLenth = 1
            pInvalidArea = New InvalidArea
            lLenth = 16
            pInvalidArea.Display = pActiveView.ScreenDisplay
            pInvalidArea.Add(pGeom)

            lLenth = 17
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            If lFieldIndex <> -1 Then
                If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                    sName = pFeature.Value(lFieldIndex).ToString
                Else
                    sName = ""
                End If
            End If

            ' The distance becomes a fraction of the length because QueryPoint is called with
            ' asRatio True. For example, dSplitLength 25 on a 100-unit line gives 0.25, one
            ' quarter of the way from the start; 150 gives 1.5 and is refused with a message.
            dRatio = dSplitLength / dLength
            If dRatio > 1 Then
                MsgBox(StringTable.GetString(18384))
                ET_GraphicPointAtDistance = False
                Exit Function
            End If

            pNewPoint = New ESRI.ArcGIS.Geometry.Point
            ' esriNoExtension keeps the query on the curve itself, and the ratio was capped at 1
            ' just above, so the point is never placed past the end.
            pPolycurve.QueryPoint(ESRI.ArcGIS.Geometry.esriSegmentExtension.esriNoExtension, dRatio, True, pNewPoint)
            If Not pNewPoint Is Nothing Then
                GraphicsDrawing.ET_DrawPointGraphic(pNewPoint, sName)
            End If

            lLenth = 2
            ' The invalid area holds only this one feature's shape, so the redraw covers just that
            ' feature.
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ET_GraphicPointAtDistance = True
        Catch ex As Exception
            Dim x As MsgBoxResult
            x = MsgBox(Err.Description & StringTable.GetString(18536) & CStr(lLenth))
            ET_GraphicPointAtDistance = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    '--------------------------MAP->Graphic
    Public Function ET_FeaturesToGraphicsRun(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Copies each feature shape unchanged into a graphic and picks the point, polyline or
        ' polygon drawing routine by geometry type; other types are skipped. pFeature2 holds the
        ' cursor's current feature.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim j As Integer
        Dim lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature2 As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_FeaturesToGraphicsRun = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature2 = pFeatureCursor.NextFeature

            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature2.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'show a info to indicate progress of conversion
            j = 0

            lLenth = 2
            Do While Not pFeature2 Is Nothing
                lLenth = 3
                If Not pFeature2.Shape Is Nothing Then

                    pGeom = pFeature2.ShapeCopy

                    If pGeom.IsEmpty Then GoTo Other

                    pInvalidArea.Add(pGeom)
                    lLenth = 4
                    If lFieldIndex <> -1 Then
                        If IsDBNull(pFeature2.Value(lFieldIndex)) = False Then
                            sName = pFeature2.Value(lFieldIndex).ToString
                        Else
                            sName = ""
                        End If
                    End If
                    lLenth = 5
                    If pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                        ' Each branch passes the same copied shape to a different GraphicsDrawing
                        ' routine, so a cursor with mixed types produces markers, lines and fills
                        ' in one run.
                        GraphicsDrawing.ET_DrawPointGraphic(pGeom, sName)
                    ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Then
                        GraphicsDrawing.ET_DrawPolylineGraphic(pGeom, sName)
                    ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                        GraphicsDrawing.ET_DrawPolygonGraphic(pGeom, sName)
                    End If
                    lLenth = 6
                End If
Other:
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature2 = pFeatureCursor.NextFeature

                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ET_FeaturesToGraphicsRun = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18595) & lLenth)

            ET_FeaturesToGraphicsRun = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 生成随机point graphics on graphic polygon
    Public Function ET_RandomGraphicsPg(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal lNumPoints As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Asks GeometryTools.ET_PolygonRandomPoints for lNumPoints points for each polygon and
        ' draws each returned point as a separate graphic; other types produce nothing.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pNewPointColl As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pRadformPolygon As ESRI.ArcGIS.Geometry.IPolygon
        Dim j As Integer
        Dim k As Integer, lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_RandomGraphicsPg = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature = pFeatureCursor.NextFeature

            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'show a info to indicate progress of conversion
            j = 0
            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy

                    ' Empty shapes are skipped with a nested If instead of the GoTo used above;
                    ' the result is the same, and the progress update still runs.
                    If Not pGeom.IsEmpty Then
                        pInvalidArea.Add(pGeom)
                        lLenth = 4
                        If lFieldIndex <> -1 Then
                            If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                                sName = pFeature.Value(lFieldIndex).ToString
                            Else
                                sName = ""
                            End If
                        End If

                        lLenth = 5
                        ' Only polygons are handed to the point generator; polylines, points and
                        ' other types are counted but drawn nothing for.
                        If pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                            pRadformPolygon = CType(pGeom, ESRI.ArcGIS.Geometry.IPolygon)
                            pNewPointColl = GeometryTools.ET_PolygonRandomPoints(pRadformPolygon, lNumPoints)
                            If Not pNewPointColl Is Nothing Then
                                ' The loop uses the returned PointCount, not lNumPoints, so the
                                ' collection is drawn as the tool returns it; for an empty
                                ' collection the loop body does not run.
                                For k = 0 To pNewPointColl.PointCount - 1
                                    GraphicsDrawing.ET_DrawPointGraphic(pNewPointColl.Point(k), sName)
                                Next
                            End If

                        End If
                        lLenth = 6
                    End If
                End If
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ET_RandomGraphicsPg = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18652) & lLenth)

            ET_RandomGraphicsPg = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 线状生成随机point graphics
    Public Function ET_RandomGraphicsPl(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal lNumPoints As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Line counterpart of ET_RandomGraphicsPg: each polyline goes as a plain geometry to
        ' GeometryTools.ET_RandomPointsOnPolyline with lNumPoints, and each returned point becomes
        ' a point graphic.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pNewPointColl As ESRI.ArcGIS.Geometry.IPointCollection
        Dim j As Integer
        Dim k As Integer, lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then
                ET_RandomGraphicsPl = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature = pFeatureCursor.NextFeature

            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'show a info to indicate progress of conversion
            j = 0
            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy

                    If Not pGeom.IsEmpty Then
                        pInvalidArea.Add(pGeom)
                        lLenth = 4
                        If lFieldIndex <> -1 Then
                            If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                                sName = pFeature.Value(lFieldIndex).ToString
                            Else
                                sName = ""
                            End If
                        End If
                        lLenth = 5
                        ' Only polylines qualify here; polygon features are counted but produce no
                        ' points, since they are handled by the polygon variant.
                        If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Then

                            pNewPointColl = GeometryTools.ET_RandomPointsOnPolyline(pGeom, lNumPoints)
                            If Not pNewPointColl Is Nothing Then
                                ' As in the polygon variant, the drawn count follows the returned
                                ' collection, and a Nothing result draws nothing.
                                For k = 0 To pNewPointColl.PointCount - 1
                                    GraphicsDrawing.ET_DrawPointGraphic(pNewPointColl.Point(k), sName)
                                Next
                            End If

                        End If
                        lLenth = 6
                    End If
                End If
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()
                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ET_RandomGraphicsPl = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18699) & lLenth)

            ET_RandomGraphicsPl = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 生成顶点
    Public Function ET_VertexGraphics(ByVal pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal sName As String, ByVal lCount As Integer, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Draws a point graphic at each vertex of every polyline and polygon, each labelled with
        ' its feature's label.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
        Dim pPointColl As ESRI.ArcGIS.Geometry.IPointCollection
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim j As Integer
        Dim k As Integer, lLenth As Integer
        Dim lFieldIndex As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim lDivide As Integer
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim ipSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim pStepPro As ESRI.ArcGIS.esriSystem.IStepProgressor

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea

        Try
            ' Get the the map of the ArcGIS application.
            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            ipSpatialRef = pMap.SpatialReference

            If pFeatureCursor Is Nothing Then

                ET_VertexGraphics = False
                Exit Function
            End If

            pStatusBar = pApp.StatusBar
            pStepPro = pStatusBar.ProgressBar

            lDivide = lCount / 100

            pStepPro.MinRange = 1
            pStepPro.MaxRange = lCount + 1
            pStepPro.StepValue = lDivide

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pActiveView.ScreenDisplay

            'Check for existing name field
            pFeature = pFeatureCursor.NextFeature

            lLenth = 18
            If Len(Trim(sName)) > 0 Then
                lFieldIndex = pFeature.Fields.FindField(sName)
            Else
                lFieldIndex = -1
            End If

            'Main loop through the recordset 
            'show a info to indicate progress of conversion
            j = 0
            lLenth = 2
            Do While Not pFeature Is Nothing
                lLenth = 3
                If Not pFeature.Shape Is Nothing Then
                    pGeom = pFeature.ShapeCopy

                    If Not pGeom.IsEmpty Then
                        pInvalidArea.Add(pGeom)
                        lLenth = 4
                        If lFieldIndex <> -1 Then
                            If IsDBNull(pFeature.Value(lFieldIndex)) = False Then
                                sName = pFeature.Value(lFieldIndex).ToString
                            Else
                                sName = ""
                            End If
                        End If
                        lLenth = 5
                        ' Point features are skipped, because only polylines and polygons are read
                        ' through IPointCollection here.
                        If pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Or pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Then

                            pPointColl = pGeom
                            ' Vertices are read in collection order. A polygon ring repeats its
                            ' first vertex as its closing point, so a square ring yields five
                            ' point graphics, two of them at the same place.
                            For k = 0 To pPointColl.PointCount - 1
                                pPoint = pPointColl.Point(k)
                                GraphicsDrawing.ET_DrawPointGraphic(pPoint, sName)
                            Next

                        End If
                        lLenth = 6
                    End If
                End If
                lLenth = 8

                ' refresh status bar
                If lCount > j Then
                    pStepPro.Position = j
                    pStepPro.Message = StringTable.GetString(17993) & Str(j)
                    pStepPro.Step()
                    pStepPro.Show()

                End If

                pFeature = pFeatureCursor.NextFeature
                j = j + 1
            Loop

            pStepPro.Hide()
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ET_VertexGraphics = True
        Catch ex As Exception
            Dim x As MsgBoxResult

            x = MsgBox(Err.Description & StringTable.GetString(18746) & lLenth)

            ET_VertexGraphics = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

    ' 基本Graphic处理
    Public Function ET_Gr2ShapeDo(ByVal pFLayer As ESRI.ArcGIS.Carto.IFeatureLayer, ByVal pRefresh As IInvalidArea, ByVal sIn1 As String, ByVal sOut As String, ByVal iPriority As Integer, _
                                            ByVal sPlA As String, ByVal sPg2Pl As String, ByVal sPl2Pg As String, ByVal bSel As Boolean, ByVal lCount As Integer, ByVal dBuff As Double, ByVal bDelete As Boolean, ByVal bOver As Boolean, ByVal pApp As ESRI.ArcGIS.Framework.IApplication) As Boolean

        ' Converts graphic elements of the focus map into features of pFLayer: only the selected
        ' elements when bSel is True, otherwise every element in the map's graphics container.
        ' Fill-type elements become polygons or lines, line elements become lines or polygons, and
        ' marker elements become points. Each is projected from the map's spatial reference into
        ' the feature class's before PolygonEditor or PolygonBuilder writes it. With bDelete,
        ' elements whose conversion returned True are deleted afterwards.
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pElement As ESRI.ArcGIS.Carto.IElement
        Dim pElementColl As ESRI.ArcGIS.Carto.IElementCollection
        ' Created before the Try so it exists for the delete step at the end; it only gathers
        ' elements whose conversion returned True.
        pElementColl = New ESRI.ArcGIS.Carto.ElementCollection
        Dim pPolycurve3 As ESRI.ArcGIS.Geometry.IPolycurve2
        Dim bCal As Boolean, pPolyline As ESRI.ArcGIS.Geometry.IPolyline
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint, lSelCount As Integer
        Dim i As Integer
        Dim lZOrder As Integer
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay

        Dim pPTGeoDS As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pMapSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pOutSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference

        Dim lTotalCount As Integer
        Dim pTopoOp As ESRI.ArcGIS.Geometry.ITopologicalOperator2
        Dim bUnionRight As Boolean
        Dim sUnionType As String
        Dim pGraphicContainer As ESRI.ArcGIS.Carto.IGraphicsContainer
        Dim pGraphicContainerSelect As ESRI.ArcGIS.Carto.IGraphicsContainerSelect
        Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Try
            pFeatureClass = pFLayer.FeatureClass
            ' FeatureCount(Nothing) counts every feature of the class with no filter, and that
            ' total is what the licence check compares.
            lTotalCount = pFeatureClass.FeatureCount(Nothing)
            ' Without a valid licence level, layers that already hold 100 or more features are
            ' refused with a message and a False return; smaller layers are processed normally.
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If lTotalCount >= 100 Then
                    MsgBox(StringTable.GetString(13737))
                    ET_Gr2ShapeDo = False
                    Exit Function
                End If
            End If

            pMxDoc = pApp.Document

            pMap = pMxDoc.FocusMap
            pActiveView = pMap
            pMapSpatialRef = pMap.SpatialReference
            pPTGeoDS = CType(pFeatureClass, ESRI.ArcGIS.Geodatabase.IGeoDataset)
            ' Output geometries are projected into this reference, which belongs to the feature
            ' class, not to the map.
            pOutSpatialRef = pPTGeoDS.SpatialReference
            pScreenDisplay = pActiveView.ScreenDisplay
            ' Defaults used when sIn1 matches neither StringTable entry tested below: bUnionRight
            ' True with the entry-2122 type.
            bUnionRight = True
            sUnionType = StringTable.GetString(2122)
            ' sIn1 chooses which option string sets the union values: sPg2Pl when sIn1 equals
            ' entry 1992, sPlA when it equals entry 3024. Entries 3040 and 8959 reuse the type of
            ' 3029 and 8948 but with bUnionRight True; 8959, for example, gives True with type
            ' 8948.
            If sIn1 = StringTable.GetString(1992) Then
                If sPg2Pl = StringTable.GetString(2122) Then
                    bUnionRight = True
                    sUnionType = StringTable.GetString(2122)
                ElseIf sPg2Pl = StringTable.GetString(3029) Then
                    bUnionRight = False
                    sUnionType = StringTable.GetString(3029)
                ElseIf sPg2Pl = StringTable.GetString(3040) Then
                    bUnionRight = True
                    sUnionType = StringTable.GetString(3029)
                ElseIf sPg2Pl = StringTable.GetString(8948) Then
                    bUnionRight = False
                    sUnionType = StringTable.GetString(8948)
                ElseIf sPg2Pl = StringTable.GetString(8959) Then
                    bUnionRight = True
                    sUnionType = StringTable.GetString(8948)
                Else
                    bUnionRight = True
                    sUnionType = StringTable.GetString(2122)
                End If

            End If
            ' The sPlA table has no 8948 or 8959 cases; any value it does not list falls back to
            ' True with type 2122.
            If sIn1 = StringTable.GetString(3024) Then
                If sPlA = StringTable.GetString(2122) Then
                    bUnionRight = True
                    sUnionType = StringTable.GetString(2122)
                ElseIf sPlA = StringTable.GetString(3029) Then
                    bUnionRight = False
                    sUnionType = StringTable.GetString(3029)
                ElseIf sPlA = StringTable.GetString(3040) Then
                    bUnionRight = True
                    sUnionType = StringTable.GetString(3029)
                Else
                    bUnionRight = True
                    sUnionType = StringTable.GetString(2122)
                End If
            End If

            ' The selection interface is obtained even when bSel is False, because the delete step
            ' below also uses it to select the collected elements.
            pGraphicContainerSelect = CType(pMap, ESRI.ArcGIS.Carto.IGraphicsContainerSelect)
            If bSel = True Then
                lSelCount = pGraphicContainerSelect.ElementSelectionCount
                ' Selection mode with nothing selected returns False without converting anything;
                ' Finally still releases the references.
                If lSelCount = 0 Then
                    ET_Gr2ShapeDo = False
                    Exit Function
                End If
                For i = 0 To lSelCount - 1 Step 1
                    pElement = pGraphicContainerSelect.SelectedElement(i)

                    ' Or evaluates every TypeOf, so an element implementing any of the listed
                    ' fill-type interfaces comes here and never reaches the line or marker tests.
                    If TypeOf pElement Is ESRI.ArcGIS.Carto.IEllipseElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.ICircleElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.IPolygonElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.IRectangleElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.IFillShapeElement Then
                        ' Fill elements are converted only when sIn1 equals entry 1992; otherwise
                        ' they are passed over and kept even with bDelete.
                        If sIn1 = StringTable.GetString(1992) Then
                            pPolycurve3 = CType(pElement.Geometry, ESRI.ArcGIS.Geometry.IPolycurve2)
                            If TypeOf pElement Is ESRI.ArcGIS.Carto.IEllipseElement Then
                                ' Ellipse elements are densified by angle so their curves become
                                ' line segments before projection and writing.
                                pPolycurve3.DensifyByAngle(999999, 0.1)
                            End If
                            ' The map's spatial reference is assigned before Project so the
                            ' projection starts from the map's coordinate system whatever
                            ' reference the element geometry carried.
                            pPolycurve3.SpatialReference = pMap.SpatialReference
                            pPolycurve3.Project(pOutSpatialRef)
                            If sOut = StringTable.GetString(1992) Then
                                ' Polygon output goes to ET_AddPolygon with iPriority; any other
                                ' output goes to ET_PolygonAsPolyline with the union values,
                                ' lCount and bOver.
                                bCal = PolygonEditor.ET_AddPolygon(pFLayer, pPolycurve3, iPriority, pRefresh)
                            Else
                                bCal = PolygonEditor.ET_PolygonAsPolyline(pFLayer, pPolycurve3, pRefresh, lCount, bUnionRight, sUnionType, bOver)
                            End If
                            ' An element joins the delete list only when bDelete is set and the
                            ' writing call returned True, so failed conversions keep their
                            ' graphics.
                            If bDelete = True Then
                                If bCal = True Then
                                    pElementColl.Add(pElement)
                                End If
                            End If
                        End If

                    ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.ILineElement Then
                        ' Line elements are converted only when sIn1 equals entry 3024.
                        If sIn1 = StringTable.GetString(3024) Then
                            pPolyline = CType(pElement.Geometry, ESRI.ArcGIS.Geometry.IPolyline)
                            pPolyline.SpatialReference = pMap.SpatialReference
                            pPolyline.Project(pOutSpatialRef)
                            If sOut = StringTable.GetString(1992) Then
                                ' With polygon output, sPl2Pg equal to entry 9038 buffers the line
                                ' by dBuff and adds the buffer polygon; any other value passes the
                                ' line to ET_BuildPolygonFromPolyline.
                                If sPl2Pg = StringTable.GetString(9038) Then
                                    pTopoOp = CType(pPolyline, ESRI.ArcGIS.Geometry.ITopologicalOperator2)
                                    pPolycurve3 = CType(pTopoOp.Buffer(dBuff), ESRI.ArcGIS.Geometry.IPolycurve2)
                                    bCal = PolygonEditor.ET_AddPolygon(pFLayer, pPolycurve3, iPriority, pRefresh)
                                Else
                                    bCal = PolygonBuilder.ET_BuildPolygonFromPolyline(pFLayer, pPolyline, pRefresh)
                                End If

                            Else
                                ' Line-to-line output also receives pApp, which the polygon paths
                                ' do not.
                                bCal = PolygonEditor.ET_AddPolyline(pFLayer, pPolyline, pRefresh, lCount, bUnionRight, sUnionType, bOver, pApp)
                            End If
                            If bDelete = True Then
                                If bCal = True Then
                                    pElementColl.Add(pElement)
                                End If
                            End If
                        End If

                    ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.IMarkerElement Then
                        ' Markers depend only on sOut equalling entry 1085, not on sIn1.
                        If sOut = StringTable.GetString(1085) Then
                            pPoint = CType(pElement.Geometry, ESRI.ArcGIS.Geometry.IPoint)
                            pPoint.SpatialReference = pMap.SpatialReference
                            pPoint.Project(pOutSpatialRef)
                            bCal = PolygonEditor.ET_AddPoint(pFLayer, pPoint, pRefresh)
                            If bDelete = True Then
                                If bCal = True Then
                                    pElementColl.Add(pElement)
                                End If
                            End If
                        End If
                    End If
                Next i
            Else
                pGraphicContainer = CType(pMap, ESRI.ArcGIS.Carto.IGraphicsContainer)
                ' Reset rewinds the container so Next starts from the first element; Next returns
                ' Nothing after the last one, which ends the loop.
                pGraphicContainer.Reset()
                pElement = pGraphicContainer.Next
                Do While Not pElement Is Nothing
                    ' Same per-element rules as the selection branch above, applied to every
                    ' graphic in the map.
                    If TypeOf pElement Is ESRI.ArcGIS.Carto.IEllipseElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.ICircleElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.IPolygonElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.IRectangleElement Or TypeOf pElement Is ESRI.ArcGIS.Carto.IFillShapeElement Then
                        If sIn1 = StringTable.GetString(1992) Then
                            pPolycurve3 = CType(pElement.Geometry, ESRI.ArcGIS.Geometry.IPolycurve2)
                            If TypeOf pElement Is ESRI.ArcGIS.Carto.IEllipseElement Then
                                pPolycurve3.DensifyByAngle(999999, 0.1)
                            End If
                            pPolycurve3.SpatialReference = pMap.SpatialReference
                            pPolycurve3.Project(pOutSpatialRef)
                            If sOut = StringTable.GetString(1992) Then
                                bCal = PolygonEditor.ET_AddPolygon(pFLayer, pPolycurve3, iPriority, pRefresh)
                            Else
                                bCal = PolygonEditor.ET_PolygonAsPolyline(pFLayer, pPolycurve3, pRefresh, lCount, bUnionRight, sUnionType, bOver)
                            End If
                            If bDelete = True Then
                                If bCal = True Then
                                    pElementColl.Add(pElement)
                                End If
                            End If
                        End If

                    ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.ILineElement Then
                        If sIn1 = StringTable.GetString(3024) Then
                            pPolyline = CType(pElement.Geometry, ESRI.ArcGIS.Geometry.IPolyline)
                            pPolyline.SpatialReference = pMap.SpatialReference
                            pPolyline.Project(pOutSpatialRef)
                            If sOut = StringTable.GetString(1992) Then
                                If sPl2Pg = StringTable.GetString(9038) Then
                                    pTopoOp = CType(pPolyline, ESRI.ArcGIS.Geometry.ITopologicalOperator2)
                                    pPolycurve3 = CType(pTopoOp.Buffer(dBuff), ESRI.ArcGIS.Geometry.IPolycurve2)
                                    bCal = PolygonEditor.ET_AddPolygon(pFLayer, pPolycurve3, iPriority, pRefresh)
                                Else
                                    bCal = PolygonBuilder.ET_BuildPolygonFromPolyline(pFLayer, pPolyline, pRefresh)
                                End If
                            Else
                                bCal = PolygonEditor.ET_AddPolyline(pFLayer, pPolyline, pRefresh, lCount, bUnionRight, sUnionType, bOver, pApp)
                            End If
                            If bDelete = True Then
                                If bCal = True Then
                                    pElementColl.Add(pElement)
                                End If
                            End If
                        End If
                    ElseIf TypeOf pElement Is ESRI.ArcGIS.Carto.IMarkerElement Then
                        If sOut = StringTable.GetString(1085) Then
                            pPoint = CType(pElement.Geometry, ESRI.ArcGIS.Geometry.IPoint)
                            pPoint.SpatialReference = pMap.SpatialReference
                            pPoint.Project(pOutSpatialRef)
                            bCal = PolygonEditor.ET_AddPoint(pFLayer, pPoint, pRefresh)
                            If bDelete = True Then
                                If bCal = True Then
                                    pElementColl.Add(pElement)
                                End If
                            End If
                        End If
                    End If
                    pElement = pGraphicContainer.Next
                Loop
            End If

            If bDelete = True Then
                ' Deleting after the walk keeps the graphics container unchanged while Next is
                ' iterating it. The selection is cleared and refilled with exactly the collected
                ' elements, so that is the selection in place when DeleteGraphicElement runs.
                pGraphicContainerSelect.UnselectAllElements()
                For i = 0 To pElementColl.Count - 1 Step 1
                    pElement = Nothing
                    ' QueryItem fills both the element and its z-order, and only the element is
                    ' used. pElement is reset to Nothing before each call, so a query that yields
                    ' nothing is skipped instead of selecting the previous element again.
                    pElementColl.QueryItem(i, pElement, lZOrder)
                    If Not pElement Is Nothing Then
                        pGraphicContainerSelect.SelectElement(pElement)
                    End If
                Next i
                ' bCal is overwritten here, and the function returns True regardless of this
                ' result.
                bCal = GraphicsDrawing.DeleteGraphicElement()
            End If

            ET_Gr2ShapeDo = True
        Catch ex As Exception
            ' Unlike the feature functions, this message has no stage marker after the StringTable
            ' text.
            MsgBox(Err.Description & StringTable.GetString(18789))
            ET_Gr2ShapeDo = False
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Function

End Module

End Namespace
