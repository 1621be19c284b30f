' Draws geometries on the focus map in two ways. drawPl, drawPg, drawPg2 and drawPnt paint
' straight onto the screen display without adding an element to the map. The ET_Draw*Graphic
' methods and ETS_DrawPl add named graphic elements to the map's graphics container and repaint
' only part of the view. The element name is the key the rest of the module works by:
' ET_DeleteGraphicElements deletes by it, ChangeGraphicName rewrites it for the selection, and
' ET_PopulateGraphicsDialog and SelectGraphicElements list and select by name and geometry type
' name. Apart from ET_DeleteGraphicElements and ETFlashGeometry, which are handed their map or
' display, the public methods look up the document and focus map from AppContext on every call.
' ETFlashGeometry briefly flashes a shape, and the private builders supply the red element symbols
' and the green flash symbols.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    Partial Module GraphicsDrawing

        ''' <summary>
        ''' drawPl, drawPg, drawPg2 and drawPnt assign the document, view, display, symbol and
        ''' colour fields on every call instead of using locals, so between calls these fields hold
        ''' the objects of the latest direct draw until the next call replaces them.
        ''' </summary>
        Private m_pMxDoc As IMxDocument
        Private m_pActiveView As IActiveView
        Private m_pScreenDisplay As IScreenDisplay
        Private m_pLineSymbol As ISimpleLineSymbol
        Private m_pFillSymbol As ISimpleFillSymbol
        Private m_pMarkerSymbol As ISimpleMarkerSymbol
        Private m_pRgbColor As IRgbColor
        Private m_pDisplay As IScreenDisplay

        ''' <summary>
        ''' Paints the polyline in colour C, 2 points wide, directly on the focus map's screen
        ''' display. Nothing goes into the graphics container, so the next redraw of that area wipes
        ''' the line, and any failure is swallowed without a message.
        ''' </summary>
        Public Sub drawPl(ByVal pL As IPolyline, ByVal C As System.Drawing.Color)
            Try
                ' The document and focus map are looked up afresh, so the line lands on whichever
                ' map has focus at the moment of the call.
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                m_pMxDoc = CType(pApp.Document, IMxDocument)
                m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)
                m_pScreenDisplay = m_pActiveView.ScreenDisplay
                m_pLineSymbol = New SimpleLineSymbolClass
                m_pRgbColor = New RgbColorClass
                ' Only the R, G and B channels of the System.Drawing.Color are copied, and its
                ' alpha channel is not used.
                m_pRgbColor.Red = C.R
                m_pRgbColor.Green = C.G
                m_pRgbColor.Blue = C.B
                m_pLineSymbol.Color = m_pRgbColor
                m_pLineSymbol.Width = 2
                With m_pScreenDisplay
                    ' StartDrawing and FinishDrawing must bracket the draw calls. A cache id of -1
                    ' (esriNoScreenCache) sends the drawing to the window itself rather than into
                    ' one of the display's caches.
                    .StartDrawing(m_pScreenDisplay.hDC, -1)
                    ' DrawPolyline uses whatever symbol is current on the display, so SetSymbol
                    ' has to come first.
                    .SetSymbol(CType(m_pLineSymbol, ISymbol))
                    .DrawPolyline(pL)
                    .FinishDrawing()
                End With
            Catch ex As Exception
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(m_pMxDoc))
            End Try
        End Sub

        ''' <summary>
        ''' Paints the polygon in colour C directly on the screen display, as drawPl does. Only the
        ''' fill colour is set, so the style and outline stay as a new SimpleFillSymbol has them,
        ''' and failures are swallowed.
        ''' </summary>
        Public Sub drawPg(ByVal pG As IPolygon, ByVal C As System.Drawing.Color)
            Try
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                m_pMxDoc = CType(pApp.Document, IMxDocument)
                m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)
                m_pScreenDisplay = m_pActiveView.ScreenDisplay
                m_pFillSymbol = New SimpleFillSymbolClass
                m_pRgbColor = New RgbColorClass
                m_pRgbColor.Red = C.R
                m_pRgbColor.Green = C.G
                m_pRgbColor.Blue = C.B
                m_pFillSymbol.Color = m_pRgbColor
                With m_pScreenDisplay
                    .StartDrawing(m_pScreenDisplay.hDC, -1)
                    .SetSymbol(CType(m_pFillSymbol, ISymbol))
                    .DrawPolygon(pG)
                    .FinishDrawing()
                End With
            Catch ex As Exception
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(m_pMxDoc))
            End Try
        End Sub

        ''' <summary>
        ''' The same direct polygon draw as drawPg, but with a fill symbol the caller built. Its
        ''' style, outline and colour are used as given, and this method does not change the symbol.
        ''' </summary>
        Public Sub drawPg2(ByVal pG As IPolygon, ByVal pFillSymbol2 As ISimpleFillSymbol)
            Try
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                m_pMxDoc = CType(pApp.Document, IMxDocument)
                m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)
                m_pScreenDisplay = m_pActiveView.ScreenDisplay
                With m_pScreenDisplay
                    .StartDrawing(m_pScreenDisplay.hDC, -1)
                    .SetSymbol(CType(pFillSymbol2, ISymbol))
                    .DrawPolygon(pG)
                    .FinishDrawing()
                End With
            Catch ex As Exception
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(m_pMxDoc))
            End Try
        End Sub

        ''' <summary>
        ''' Paints an 8-point marker of colour C at the point, directly on the screen display. The
        ''' marker keeps the style a new SimpleMarkerSymbol has.
        ''' </summary>
        Public Sub drawPnt(ByVal pnt As IPoint, ByVal C As System.Drawing.Color)
            Try
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                m_pMxDoc = CType(pApp.Document, IMxDocument)
                m_pActiveView = CType(m_pMxDoc.FocusMap, IActiveView)
                m_pScreenDisplay = m_pActiveView.ScreenDisplay
                m_pMarkerSymbol = New SimpleMarkerSymbolClass
                m_pMarkerSymbol.Size = 8
                m_pRgbColor = New RgbColorClass
                m_pRgbColor.Red = C.R
                m_pRgbColor.Green = C.G
                m_pRgbColor.Blue = C.B
                m_pMarkerSymbol.Color = m_pRgbColor
                With m_pScreenDisplay
                    .StartDrawing(m_pScreenDisplay.hDC, -1)
                    .SetSymbol(CType(m_pMarkerSymbol, ISymbol))
                    .DrawPoint(pnt)
                    .FinishDrawing()
                End With
            Catch ex As Exception
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(m_pMxDoc))
            End Try
        End Sub

        Public Sub ET_DrawPointGraphic(ByVal pPoint As IPoint, Optional ByVal sName As String = "")
            Dim pActiveView As IActiveView
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProperties As IElementProperties
            Dim pEnvelope As IEnvelope
            Dim pMap As IMap
            Dim pMarkerSymbol As IMarkerSymbol
            Dim pMxDoc As IMxDocument = Nothing
            Dim pMarkerElement As IMarkerElement
            Dim pScreenDisplay As IScreenDisplay
            Try
                ' The envelope is read before the Nothing check below, so a Nothing point raises
                ' an error here and ends in the message box rather than being skipped.
                pEnvelope = pPoint.Envelope
                pMarkerSymbol = CType(SymbolOfKind(StringTable.GetString(9124)), IMarkerSymbol)
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                pMap = pMxDoc.FocusMap
                pGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
                If pPoint IsNot Nothing Then
                    pMarkerElement = New MarkerElementClass
                    pMarkerElement.Symbol = pMarkerSymbol
                    pElement = CType(pMarkerElement, IElement)
                    pElement.Geometry = pPoint
                    pElementProperties = CType(pMarkerElement, IElementProperties)
                    pElementProperties.Name = sName
                    ' Adding the element to the container makes it survive redraws and lets
                    ' ET_DeleteGraphicElements and SelectGraphicElements find it later by its
                    ' name.
                    pGraphicsContainer.AddElement(pElement, 0)
                    ' Only the area of the new element's envelope is repainted, not the whole
                    ' view. A point's envelope has no size, so it grows by the marker's size (points
                    ' to pixels, then to map units) on each side.
                    If pMarkerSymbol IsNot Nothing Then
                        ' For an 8-point marker on a 96 dpi display, 8 × 96 / 72 ≈ 10.67 pixels is
                        ' turned into map units. Because the envelope grows by that amount on each
                        ' side, the repainted square is about 21.3 pixels wide.
                        Dim dMarker As Double = MarkerSizeInMapUnits(pActiveView.ScreenDisplay, pMarkerSymbol)
                        pEnvelope.Expand(dMarker, dMarker, False)
                    End If
                    ' The element is already in the container when the area is repainted, so it
                    ' shows. Without a marker symbol, the envelope keeps the point's zero size.
                    pActiveView.PartialRefresh(esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
                End If
            Catch ex As Exception
                ' Any failure, including a Nothing point, is reported with the error text followed
                ' by a table message, and is not rethrown.
                MsgBox(Err.Description & StringTable.GetString(68545), MsgBoxStyle.OkOnly)
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
                pActiveView = Nothing
                pScreenDisplay = Nothing
                pGraphicsContainer = Nothing
                pElement = Nothing
                pMarkerElement = Nothing
                pElementProperties = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Adds a polygon element named sName, drawn with SymbolOfKind's polygon symbol, and
        ''' repaints the polygon's envelope. As with points, a Nothing polygon fails at the first
        ''' line of the Try and ends in the message box.
        ''' </summary>
        Public Sub ET_DrawPolygonGraphic(ByVal pPolygon As IPolygon, Optional ByVal sName As String = "")
            Dim pActiveView As IActiveView
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProperties As IElementProperties
            Dim pEnvelope As IEnvelope
            Dim pFillSymbol As IFillSymbol
            Dim pMap As IMap
            Dim pMxDoc As IMxDocument = Nothing
            Dim pFillShapeElement As IFillShapeElement
            Dim pScreenDisplay As IScreenDisplay
            Try
                pEnvelope = pPolygon.Envelope
                pFillSymbol = CType(SymbolOfKind(StringTable.GetString(9092)), IFillSymbol)
                Dim pTopoOperator As ITopologicalOperator
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                pMap = pMxDoc.FocusMap
                pGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
                If pPolygon IsNot Nothing Then
                    pTopoOperator = CType(pPolygon, ITopologicalOperator)
                    ' Simplify alters the caller's polygon object itself, making its geometry
                    ' topologically simple (closed, correctly oriented rings) before the element
                    ' takes it. The refresh envelope was read before this step.
                    pTopoOperator.Simplify()
                    pFillShapeElement = New PolygonElementClass
                    pFillShapeElement.Symbol = pFillSymbol
                    pElement = CType(pFillShapeElement, IElement)
                    pElement.Geometry = pPolygon
                    pElementProperties = CType(pFillShapeElement, IElementProperties)
                    pElementProperties.Name = sName
                    pGraphicsContainer.AddElement(pElement, 0)
                    ' The repaint is limited to the polygon's envelope and runs after AddElement,
                    ' so the new element appears in it.
                    pActiveView.PartialRefresh(esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
                End If
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(68576), MsgBoxStyle.OkOnly)
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
                pActiveView = Nothing
                pScreenDisplay = Nothing
                pFillSymbol = Nothing
                ' The parameter is ByVal, so clearing it only drops this method's reference and
                ' leaves the caller's variable untouched.
                pPolygon = Nothing
                pGraphicsContainer = Nothing
                pElement = Nothing
                pFillShapeElement = Nothing
                pEnvelope = Nothing
                pElementProperties = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Adds a named line element to the focus map, using the symbol from SymbolOfKind for that table
        ''' entry.
        ''' </summary>
        Public Sub ET_DrawPolylineGraphic(ByVal pPl As IPolyline, Optional ByVal sName As String = "")
            Dim lIndex As Long
            Dim pActiveView As IActiveView
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProperties As IElementProperties
            Dim pEnvelope As IEnvelope
            Dim pLineSymbol As ILineSymbol
            Dim pMap As IMap
            Dim pMxDoc As IMxDocument = Nothing
            Dim pLineElement As ILineElement
            Dim pScreenDisplay As IScreenDisplay
            Try
                ' This method takes the symbol before the envelope, but a Nothing polyline still
                ' fails at pPl.Envelope and reaches the message box.
                pLineSymbol = CType(SymbolOfKind(StringTable.GetString(9107)), ILineSymbol)
                pEnvelope = pPl.Envelope
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                pMap = pMxDoc.FocusMap
                pGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
                If pPl IsNot Nothing Then
                    pLineElement = New LineElementClass
                    pLineElement.Symbol = pLineSymbol
                    pElement = CType(pLineElement, IElement)
                    pElement.Geometry = pPl
                    pElementProperties = CType(pLineElement, IElementProperties)
                    pElementProperties.Name = sName
                    pGraphicsContainer.AddElement(pElement, 0)
                    ' Only the line's own envelope is repainted, after the element has been added.
                    pActiveView.PartialRefresh(esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
                End If
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(68605) & CStr(lIndex), MsgBoxStyle.OkOnly)
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
                pActiveView = Nothing
                pScreenDisplay = Nothing
                pGraphicsContainer = Nothing
                pElement = Nothing
                pLineElement = Nothing
                pEnvelope = Nothing
                pElementProperties = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Deletes from the given map's graphics every element whose name equals sElName. With
        ''' bLast, only the first matching element in container order is deleted. Then it repaints
        ''' the union of the deleted envelopes. For example, with three elements named A, bLast
        ''' False deletes all three, while True deletes the first one met and keeps two.
        ''' </summary>
        Public Sub ET_DeleteGraphicElements(ByVal sElName As String, ByVal pMap As IMap, Optional ByVal bLast As Boolean = False)
            Dim bDeleted As Boolean
            Dim lCount As Long
            Dim pActiveView As IActiveView
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProperties As IElementProperties
            Dim pEnvelope As IEnvelope
            Try
                pGraphicsContainer = CType(pMap, IGraphicsContainer)
                pActiveView = CType(pMap, IActiveView)
                ' Reset rewinds the container's enumeration, so Next starts again from the first
                ' element.
                pGraphicsContainer.Reset()
                pElement = pGraphicsContainer.Next()
                pGraphicsContainer.Reset()
                pElement = pGraphicsContainer.Next()
                ' The envelope starts empty and grows by the envelope of each deleted element, so
                ' the refresh covers just the removed shapes. When nothing matches, it stays
                ' empty.
                pEnvelope = New EnvelopeClass
                lCount = 0
                bDeleted = False
                Do While pElement IsNot Nothing
                    lCount = lCount + 1
                    pElementProperties = CType(pElement, IElementProperties)
                    If pElementProperties.Name = sElName Then
                        If bLast Then
                            If Not bDeleted Then
                                pEnvelope.Union(pElement.Geometry.Envelope)
                                pGraphicsContainer.DeleteElement(pElement)
                                bDeleted = True
                            End If
                        Else
                            pEnvelope.Union(pElement.Geometry.Envelope)
                            pGraphicsContainer.DeleteElement(pElement)
                        End If
                    End If
                    pElement = pGraphicsContainer.Next()
                Loop
                ' The graphics phase is the one the removed elements were drawn in, and it is
                ' redrawn only inside the collected envelope.
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnvelope)
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(68699), MsgBoxStyle.OkOnly)
            Finally
                pActiveView = Nothing
                pGraphicsContainer = Nothing
                pElement = Nothing
                pEnvelope = Nothing
                pElementProperties = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Adds a solid line element named sName with colour sColor and a width of iWidth points.
        ''' With bDelete, every element already carrying sName is removed first, so repeated calls
        ''' replace the line instead of stacking copies.
        ''' </summary>
        Public Sub ETS_DrawPl(ByVal pPl As IPolyline, ByVal sName As String, Optional ByVal bDelete As Boolean = False, Optional ByVal sColor As String = "Red", Optional ByVal iWidth As Integer = 1, Optional ByVal iLineStyle As Integer = 0)
            Dim pActiveView As IActiveView
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pElement As IElement
            Dim pElementProperties As IElementProperties
            Dim pEnvelope As IEnvelope
            Dim pFillSymbol As ISimpleFillSymbol
            Dim pMap As IMap
            Dim pMxDoc As IMxDocument = Nothing
            Dim pLineElement As ILineElement
            Dim pRgbColor As IRgbColor
            Dim pScreenDisplay As IScreenDisplay
            Try
                pRgbColor = New RgbColorClass
                ' sColor is matched against three table strings, giving pure red (255, 0, 0),
                ' green (0, 255, 0) or blue (0, 0, 255). Any other text gives black.
                If sColor = StringTable.GetString(69355) Then
                    pRgbColor.Red = 255
                    pRgbColor.Green = 0
                    pRgbColor.Blue = 0
                ElseIf sColor = StringTable.GetString(69362) Then
                    pRgbColor.Red = 0
                    pRgbColor.Green = 255
                    pRgbColor.Blue = 0
                ElseIf sColor = StringTable.GetString(69373) Then
                    pRgbColor.Red = 0
                    pRgbColor.Green = 0
                    pRgbColor.Blue = 255
                Else
                    pRgbColor.Red = 0
                    pRgbColor.Green = 0
                    pRgbColor.Blue = 0
                End If
                Dim pLineSymbol As ISimpleLineSymbol = New SimpleLineSymbolClass
                pLineSymbol.Color = pRgbColor
                pLineSymbol.Style = esriSimpleLineStyle.esriSLSSolid
                pLineSymbol.Width = iWidth
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                pMap = pMxDoc.FocusMap
                pGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
                If pPl IsNot Nothing Then
                    If bDelete Then
                        ' The deletion runs before AddElement, so the name match cannot catch the
                        ' line that is about to be added.
                        ET_DeleteGraphicElements(sName, pMap, False)
                    End If
                    ' The repaint covers the whole visible extent rather than only the line's
                    ' envelope.
                    pEnvelope = pActiveView.Extent
                    pLineElement = New LineElementClass
                    pLineElement.Symbol = pLineSymbol
                    pElement = CType(pLineElement, IElement)
                    pElement.Geometry = pPl
                    pElementProperties = CType(pLineElement, IElementProperties)
                    pElementProperties.Name = sName
                    pGraphicsContainer.AddElement(pElement, 0)
                    pActiveView.PartialRefresh(esriViewDrawPhase.esriViewBackground, Nothing, pEnvelope)
                End If
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(68576), MsgBoxStyle.OkOnly)
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
                pActiveView = Nothing
                pScreenDisplay = Nothing
                pFillSymbol = Nothing
                pRgbColor = Nothing
                pGraphicsContainer = Nothing
                pElement = Nothing
                pLineElement = Nothing
                pEnvelope = Nothing
                pElementProperties = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Flashes a polyline, point or multipoint on pDisplay in green (0, 128, 0), then
        ''' invalidates the area so the normal drawing returns. Nothing, empty shapes and any other
        ''' geometry type, polygons included, return without drawing, and errors are swallowed.
        ''' </summary>
        Public Sub ETFlashGeometry(ByVal pDisplay As IAppDisplay, ByVal pShape As IGeometry, ByVal lTimes As Long)
            Dim nCacheId As Short
            Dim i As Long
            Dim pEnvelope As IEnvelope
            Dim pSymbol As ISymbol
            Try
                If pShape Is Nothing Then
                    Return
                End If
                If pShape.IsEmpty Then
                    Return
                End If
                Select Case pShape.GeometryType
                    Case esriGeometryType.esriGeometryPolyline
                        pSymbol = LineSymbolOf(0, 128, 0, 4)
                    Case esriGeometryType.esriGeometryPoint, esriGeometryType.esriGeometryMultipoint
                        pSymbol = MarkerSymbolOf(0, 128, 0, 12)
                    Case Else
                        Return
                End Select
                With pDisplay
                    ' An active cache of -1 sends the flash to the window rather than into a
                    ' display cache, so the cached map drawing stays untouched.
                    .ActiveCache = -1
                    .StartDrawing(0, -1)
                    .SetSymbol(pSymbol)
                    ' The shape is drawn 3 × lTimes times with a 50 ms pause after each draw. For
                    ' example, lTimes = 2 gives 6 draws and about 300 ms of blocking. With an
                    ' lTimes of 0 or less, nothing is drawn, but the area is still invalidated.
                    For i = 0 To 3 * lTimes - 1
                        Select Case pShape.GeometryType
                            Case esriGeometryType.esriGeometryPolyline
                                .DrawPolyline(pShape)
                            Case esriGeometryType.esriGeometryMultipoint
                                .DrawMultipoint(pShape)
                            Case esriGeometryType.esriGeometryPoint
                                .DrawPoint(pShape)
                        End Select
                        Threading.Thread.Sleep(50)
                    Next
                    .FinishDrawing()
                    ' nCacheId is never assigned in this method, so the display is set back to
                    ' cache 0, and that same id is passed to Invalidate.
                    .ActiveCache = nCacheId
                End With
                pEnvelope = pShape.Envelope
                If pEnvelope.IsEmpty Then
                    Return
                End If
                ' With the ratio flag, the envelope is scaled about its centre: a 10 by 4 envelope
                ' becomes 20 by 8, leaving a margin around the flashed line.
                pEnvelope.Expand(2, 2, True)
                ' A point's envelope has no size to scale, so a marker's envelope also grows by the
                ' marker's size, in points turned to pixels and then to map units, on each side.
                If TypeOf pSymbol Is IMarkerSymbol Then
                    Dim dMarker As Double = MarkerSizeInMapUnits(pDisplay, CType(pSymbol, IMarkerSymbol))
                    pEnvelope.Expand(dMarker, dMarker, False)
                End If
                ' Passing True erases the area before the next paint, so the green flash is
                ' replaced by the redrawn content of that cache.
                pDisplay.Invalidate(pEnvelope, True, nCacheId)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Gives every selected graphic element of the focus map the name sName (the name the
        ''' graphics tools search and delete by). True when an element was renamed.
        ''' </summary>
        Public Function ChangeGraphicName(ByVal sName As String) As Boolean
            Dim pMxDoc As IMxDocument = Nothing
            Try
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                Dim pSelect As IGraphicsContainerSelect = CType(pMxDoc.FocusMap, IGraphicsContainerSelect)
                Dim bRenamed As Boolean = False
                ' With no selection, the loop never runs and the result stays False. With three
                ' elements selected, all three get sName and True is returned. No repaint is made
                ' because only names change.
                For i As Integer = 0 To pSelect.ElementSelectionCount - 1
                    Dim pElementProperties As IElementProperties = CType(pSelect.SelectedElement(i), IElementProperties)
                    pElementProperties.Name = sName
                    bRenamed = True
                Next
                Return bRenamed
            Catch ex As Exception
                ' Elements renamed before a failure keep their new name even though False is
                ' returned.
                MsgBox(Err.Description & StringTable.GetString(10560), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
            End Try
        End Function

        ''' <summary>
        ''' Deletes the selected graphic elements of the focus map and redraws the area they covered.
        ''' With bGroup they are put back as one group element holding them, which is selected. True
        ''' when an element was deleted.
        ''' </summary>
        Public Function DeleteGraphicElement(Optional ByVal bGroup As Boolean = False) As Boolean
            Dim pMxDoc As IMxDocument = Nothing
            Try
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                Dim pContainer As IGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
                Dim pSelect As IGraphicsContainerSelect = CType(pMxDoc.FocusMap, IGraphicsContainerSelect)
                ' The selection is copied first because the loop below unselects each element,
                ' which shrinks ElementSelectionCount and shifts the indices SelectedElement
                ' reads.
                Dim pElements As New List(Of IElement)
                For i As Integer = 0 To pSelect.ElementSelectionCount - 1
                    pElements.Add(pSelect.SelectedElement(i))
                Next
                If pElements.Count = 0 Then Return False

                Dim pEnvelope As IEnvelope = New EnvelopeClass
                Dim pGroup As IGroupElement = New GroupElementClass
                For Each pElement As IElement In pElements
                    ' Elements without geometry are still deleted, but they do not widen the
                    ' repaint area.
                    If Not pElement.Geometry Is Nothing Then pEnvelope.Union(pElement.Geometry.Envelope)
                    pSelect.UnselectElement(pElement)
                    pContainer.DeleteElement(pElement)
                    ' Each element has already been deleted from the container, so with bGroup it
                    ' appears once, inside the group, and not also on its own.
                    If bGroup Then pGroup.AddElement(pElement)
                Next
                If bGroup Then
                    ' The group goes back into the map as one element and is selected, so it can
                    ' be moved or renamed as a unit.
                    pContainer.AddElement(CType(pGroup, IElement), 0)
                    pSelect.SelectElement(CType(pGroup, IElement))
                End If
                CType(pMxDoc.FocusMap, IActiveView).PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pEnvelope)
                Return True
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(68699), MsgBoxStyle.OkOnly)
                Return False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
            End Try
        End Function

        ''' <summary>
        ''' Makes a new selection of the focus map's graphic elements: those named sName whose
        ''' geometry is of the kind sType (as the graphic-elements dialog lists them). Returns the
        ''' number selected.
        ''' </summary>
        Public Function SelectGraphicElements(ByVal sName As String, ByVal sType As String) As Integer
            Try
                Dim pMap As IMap = CType(CType(AppContext.MxApplication, IApplication).Document, IMxDocument).FocusMap
                Dim pContainer As IGraphicsContainer = CType(pMap, IGraphicsContainer)
                Dim pSelect As IGraphicsContainerSelect = CType(pMap, IGraphicsContainerSelect)
                ' The previous selection is cleared first, so the count returned covers only the
                ' matches.
                pSelect.UnselectAllElements()
                pContainer.Reset()
                Dim pElement As IElement = pContainer.Next()
                Do While pElement IsNot Nothing
                    ' VB string equality treats Nothing and an empty string as equal, so an empty
                    ' sName also matches unnamed elements, in line with the empty entry the dialog
                    ' lists for them.
                    If CType(pElement, IElementProperties).Name = sName AndAlso pElement.Geometry IsNot Nothing Then
                        ' sType is compared with the enum name, such as esriGeometryPolyline,
                        ' which is the same spelling ET_PopulateGraphicsDialog puts in its type
                        ' box.
                        If pElement.Geometry.GeometryType.ToString() = sType Then pSelect.SelectElement(pElement)
                    End If
                    pElement = pContainer.Next()
                Loop
                ' A Nothing envelope redraws the selection phase over the whole view, so both old
                ' and new selection handles are updated.
                CType(pMap, IActiveView).PartialRefresh(esriViewDrawPhase.esriViewGraphicSelection, Nothing, Nothing)
                Return pSelect.ElementSelectionCount
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(4275), MsgBoxStyle.OkOnly)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Opens the graphic-elements dialog (ElementGroupingForm) filled from the focus map's
        ''' graphics: each element name once, each kind of element geometry once, and the number of
        ''' elements selected.
        ''' </summary>
        Public Sub ET_PopulateGraphicsDialog()
            Dim pMxDoc As IMxDocument = Nothing
            Try
                Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                Dim pContainer As IGraphicsContainer = CType(pMxDoc.FocusMap, IGraphicsContainer)
                Dim pSelect As IGraphicsContainerSelect = CType(pMxDoc.FocusMap, IGraphicsContainerSelect)

                Dim pForm As New ElementGroupingForm
                pContainer.Reset()
                Dim pElement As IElement = pContainer.Next()
                Do While pElement IsNot Nothing
                    Dim sName As String = CType(pElement, IElementProperties).Name
                    ' Unnamed elements become one empty entry in the name box, instead of a
                    ' Nothing item.
                    If sName Is Nothing Then sName = ""
                    ' The Contains check keeps each name once, in the order it first appears in
                    ' the container.
                    If Not pForm.NamesComboBox.Items.Contains(sName) Then pForm.NamesComboBox.Items.Add(sName)
                    If Not pElement.Geometry Is Nothing Then
                        ' Types are listed by enum name, which is exactly what
                        ' SelectGraphicElements compares against.
                        Dim sType As String = pElement.Geometry.GeometryType.ToString()
                        If Not pForm.TypesComboBox.Items.Contains(sType) Then pForm.TypesComboBox.Items.Add(sType)
                    End If
                    pElement = pContainer.Next()
                Loop
                ' The first entry of each box is preselected when the box has any.
                If pForm.NamesComboBox.Items.Count > 0 Then pForm.NamesComboBox.SelectedIndex = 0
                If pForm.TypesComboBox.Items.Count > 0 Then pForm.TypesComboBox.SelectedIndex = 0
                pForm.SelectedLabel.Text = CStr(pSelect.ElementSelectionCount)

                ' GWL_HWNDPARENT makes the application's main window the form's owner, so the form
                ' stays in front of it and minimizes with it. Show is modeless, so the method
                ' returns while the form is still open.
                AppContext.SetWindowLong(pForm.Handle.ToInt32, AppContext.GWL_HWNDPARENT, pApp.hWnd)
                pForm.Show()
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(4275), MsgBoxStyle.OkOnly)
            Finally
                ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
            End Try
        End Sub

        ''' <summary>
        ''' The marker's size on the display in map units: its points are turned to pixels at the
        ''' display's resolution (dots per inch, 72 points to the inch), then to map units.
        ''' </summary>
        Private Function MarkerSizeInMapUnits(ByVal pDisplay As IDisplay, ByVal pMarker As IMarkerSymbol) As Double
            ' For the 12-point flash marker on a 96 dpi display, this gives 12 × 96 / 72 = 16
            ' pixels, which ToMapDistance converts into map units at the current scale.
            Return pDisplay.DisplayTransformation.ToMapDistance(pMarker.Size * pDisplay.DisplayTransformation.Resolution / 72)
        End Function

        ''' <summary>
        ''' The symbol the graphics of the named kind are drawn with: a hollow fill with a red
        ''' outline for polygons (9092), a red line for lines (9107) and a red circle marker for
        ''' points (9124). The names are hidden strings: a name this build cannot read (empty) or does
        ''' not know names no symbol, and the element keeps its own.
        ''' </summary>
        Private Function SymbolOfKind(ByVal sKind As String) As ISymbol
            If String.IsNullOrEmpty(sKind) Then Return Nothing
            Dim pRed As IRgbColor = New RgbColorClass
            pRed.Red = 255
            pRed.Green = 0
            pRed.Blue = 0
            ' The cases are the same table entries the ET_Draw*Graphic methods pass, so only those
            ' three calls get a symbol. Each call builds new symbol objects, and nothing is
            ' cached.
            Select Case sKind
                Case StringTable.GetString(9092)
                    Return FillSymbolOf(pRed)
                Case StringTable.GetString(9107)
                    Dim pLine As ISimpleLineSymbol = New SimpleLineSymbolClass
                    pLine.Color = pRed
                    pLine.Width = 2
                    Return CType(pLine, ISymbol)
                Case StringTable.GetString(9124)
                    Dim pMarker As ISimpleMarkerSymbol = New SimpleMarkerSymbolClass
                    pMarker.Color = pRed
                    pMarker.Style = esriSimpleMarkerStyle.esriSMSCircle
                    pMarker.Size = 8
                    Return CType(pMarker, ISymbol)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>A hollow fill whose outline is 2 points wide in the colour.</summary>
        Private Function FillSymbolOf(ByVal pColor As IRgbColor) As ISymbol
            Dim pOutline As ISimpleLineSymbol = New SimpleLineSymbolClass
            pOutline.Color = pColor
            pOutline.Width = 2
            Dim pFill As ISimpleFillSymbol = New SimpleFillSymbolClass
            ' A hollow fill draws only the outline, so whatever lies under the polygon stays
            ' visible.
            pFill.Style = esriSimpleFillStyle.esriSFSHollow
            pFill.Outline = pOutline
            Return CType(pFill, ISymbol)
        End Function

        ''' <summary>A solid line of the colour (red, green, blue) and the width in points.</summary>
        Private Function LineSymbolOf(ByVal iRed As Integer, ByVal iGreen As Integer, ByVal iBlue As Integer, ByVal iWidth As Integer) As ISymbol
            ' Each channel takes 0 to 255; ETFlashGeometry passes 0, 128, 0 for its green.
            Dim pColor As IRgbColor = New RgbColorClass
            pColor.Red = iRed
            pColor.Green = iGreen
            pColor.Blue = iBlue
            Dim pLine As ISimpleLineSymbol = New SimpleLineSymbolClass
            pLine.Color = pColor
            pLine.Width = iWidth
            pLine.Style = esriSimpleLineStyle.esriSLSSolid
            Return CType(pLine, ISymbol)
        End Function

        ''' <summary>A circle marker of the colour (red, green, blue) and the size in points.</summary>
        Private Function MarkerSymbolOf(ByVal iRed As Integer, ByVal iGreen As Integer, ByVal iBlue As Integer, ByVal iSize As Integer) As ISymbol
            Dim pColor As IRgbColor = New RgbColorClass
            pColor.Red = iRed
            pColor.Green = iGreen
            pColor.Blue = iBlue
            Dim pMarker As ISimpleMarkerSymbol = New SimpleMarkerSymbolClass
            pMarker.Color = pColor
            ' The circle style is set here explicitly, whereas drawPnt keeps the default marker
            ' style.
            pMarker.Style = esriSimpleMarkerStyle.esriSMSCircle
            pMarker.Size = iSize
            Return CType(pMarker, ISymbol)
        End Function

    End Module
End Namespace
