' Converts between ArcObjects geometries and CytaRen in-memory point lists, and chains both
' directions into a lines-to-polygons build. ETE_CreateMemPlines flattens each part of a geometry
' collection into a clsET_Pline. In each point list, type 0 marks a vertex, and type 1 or 2 marks
' a circular-arc center placed between the arc's start and end vertices. ET_ConvertGeometries
' passes those lists through clsTopology and hands the resulting clsET_Polygon list to
' ETE_CreateArcPolygons, which reads the same encoding back into rings with true arcs. Both
' converters drive a cancellable step progressor, signal a cancel through iCancel = -1, and return
' Nothing after a message box on cancel or error.
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
    Module ArcGeometryConverter

        ''' <summary>
        ''' Every clsET_Point built here gets this same Z value; no Z from the source geometry is
        ''' carried across.
        ''' </summary>
        Private Const DefaultZ As Single = 2147483648.0F

        ''' <summary>Create new multi-part line geometry collection from memory polylines. </summary>
        ''' <param name="pGeomCollection">A reference to the IGeometryCollection that contains the line segments 
        ''' that will be converted into memory polylines. This can by parts of a multipart polyline, parts of a 
        ''' polygon feature, or just individual polylines.</param>
        ''' <param name="iCancel">Flag that will be set to outside this function the statndard -1 if the user chooses 
        ''' to cancel the operation using the progress bar form.</param>
        ''' <returns> List of clsET_Pline structures representing the new multi-part polyline geometry collection.</returns>
        Public Function ETE_CreateMemPlines(ByRef pGeomCollection As ESRI.ArcGIS.Geometry.IGeometryCollection, _
            ByVal sMessage As String, _
            ByRef iCancel As Integer) As List(Of CytaRen.clsET_Pline)

            ' These are declared before the Try so the Finally block can hand them to
            ' ET_KillProgDlg on every exit path.
            Dim pTrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel = Nothing
            Dim pStepProg As ESRI.ArcGIS.esriSystem.IStepProgressor = Nothing
            Dim pProgDlg As ESRI.ArcGIS.Framework.IProgressDialog2 = Nothing
            Dim bEndOK As Boolean
            ' Part number for each output line. It only advances for non-empty parts, so numbers
            ' stay consecutive even when parts are skipped.
            Dim slPart As Integer = 0
            Dim ET_Pline_List As New List(Of CytaRen.clsET_Pline)

            Try
                Dim lNumGeoms As Integer, lScale As Integer
                Dim sTitleMsg As String, sProgMsg As String
                Dim ET_Pline As CytaRen.clsET_Pline
                Dim pETPnts As List(Of CytaRen.clsET_Point), pETPnt As CytaRen.clsET_Point

                Dim pIPnt As ESRI.ArcGIS.Geometry.IPoint, pItIPnt As ESRI.ArcGIS.Geometry.IPointCollection
                Dim pIPolyLine As ESRI.ArcGIS.Geometry.IPolyline4, pSegColl As ESRI.ArcGIS.Geometry.ISegmentCollection
                Dim pICirArc As ESRI.ArcGIS.Geometry.ICircularArc, pIPointArc As ESRI.ArcGIS.Geometry.IPoint
                Dim lCtr As Integer, numPts As Integer
                Dim lCtr_1 As Integer, i As Integer
                Dim bIsArc As Boolean

                lNumGeoms = pGeomCollection.GeometryCount
                ' Progress is refreshed once every lScale parts rather than for every part.
                lScale = ArcObjectHelpers.ProgressInterval(lNumGeoms)
                sTitleMsg = StringTable.GetString(13146)
                sProgMsg = StringTable.GetString(13207)

                'Instantiate a new step progressor
                bEndOK = ArcObjectHelpers.ET_InitProgDlg(pProgDlg, _
                        pStepProg, _
                        pTrackCancel, _
                        lNumGeoms, _
                        lScale, _
                        sTitleMsg, _
                        sProgMsg, True)

                For lCtr = 0 To (pGeomCollection.GeometryCount - 1)
                    ' On every lScale-th part, including part 0, the message and position are
                    ' updated and cancel is polled. On cancel, iCancel becomes -1 and the loop
                    ' stops with bEndOK False for the check after the loop.
                    If lCtr Mod lScale = 0 Then
                        pStepProg.Message = CStr(lCtr) & _
                            StringTable.GetString(11971) & CStr(lNumGeoms) & _
                            StringTable.GetString(12189)
                        bEndOK = pTrackCancel.Continue()
                        pStepProg.Position = lCtr
                        If bEndOK = False Then
                            iCancel = -1
                            Exit For
                        End If
                    End If

                    ' A part that is not a polyline (a path or a ring) has its segments copied into
                    ' a new polyline, so arcs are kept.
                    Dim pPart As ESRI.ArcGIS.Geometry.IGeometry = pGeomCollection.Geometry(lCtr)
                    If TypeOf pPart Is ESRI.ArcGIS.Geometry.IPolyline4 Then
                        pIPolyLine = pPart 'here to preserve arc/circular curve
                    Else
                        pIPolyLine = New ESRI.ArcGIS.Geometry.Polyline
                        CType(pIPolyLine, ESRI.ArcGIS.Geometry.ISegmentCollection).AddSegmentCollection(CType(pPart, ESRI.ArcGIS.Geometry.ISegmentCollection))
                    End If
                    ' An empty part produces no clsET_Pline and jumps to skipPart before slPart is
                    ' advanced.
                    If pIPolyLine.IsEmpty Then GoTo skipPart
                    pETPnts = New List(Of CytaRen.clsET_Point)
                    bIsArc = GeometryTools.ET_HasCircularArcs(pIPolyLine)
                    ' Arc path: points are rebuilt segment by segment so that each circular arc
                    ' can insert its center. Example: a line A→B followed by a counterclockwise
                    ' arc B→C about O gives A(0), B(0), O(1), C(0).
                    If bIsArc Then
                        pSegColl = pIPolyLine
                        numPts = pSegColl.SegmentCount * 2
                        pIPnt = pIPolyLine.FromPoint
                        pETPnt = New CytaRen.clsET_Point(pIPnt.X, pIPnt.Y, DefaultZ, 0)
                        pETPnts.Add(pETPnt)
                        ' Each segment contributes its end point, so together with the FromPoint
                        ' added above, each vertex is written once.
                        For lCtr_1 = 0 To pSegColl.SegmentCount - 1
                            Dim pICurve As ISegment, iType As Short
                            pICurve = pSegColl.Segment(lCtr_1)
                            If TypeOf pICurve Is ESRI.ArcGIS.Geometry.ICircularArc Then
                                pICirArc = pICurve
                                pIPointArc = pICirArc.CenterPoint
                                ' Orientation is stored in the center point's type: 1 for
                                ' counterclockwise, 2 for clockwise. ETE_CreateArcPolygons reads 1
                                ' as counterclockwise and any other non-zero type as clockwise.
                                If pICirArc.IsCounterClockwise Then
                                    iType = 1
                                Else
                                    iType = 2
                                End If
                                pIPnt = pICirArc.ToPoint
                                ' If the arc has no center point, only its end vertex is written,
                                ' exactly as for a straight segment.
                                If Not pIPointArc Is Nothing Then 'need cp even if cp.count = 0
                                    pETPnt = New CytaRen.clsET_Point(pIPointArc.X, pIPointArc.Y, DefaultZ, iType)
                                    pETPnts.Add(pETPnt)
                                End If
                                pETPnt = New CytaRen.clsET_Point(pIPnt.X, pIPnt.Y, DefaultZ, 0)
                                pETPnts.Add(pETPnt)
                            Else
                                pIPnt = pICurve.ToPoint
                                pETPnt = New CytaRen.clsET_Point(pIPnt.X, pIPnt.Y, DefaultZ, 0)
                                pETPnts.Add(pETPnt)
                            End If
                        Next
                        numPts = pETPnts.Count

                    Else 'not arc just a line
                        ' Straight-only path: the vertices of the point collection are copied in
                        ' order, each with type 0.
                        pItIPnt = pIPolyLine
                        numPts = pItIPnt.PointCount
                        For i = 0 To numPts - 1
                            pIPnt = pItIPnt.Point(i)
                            pETPnt = New CytaRen.clsET_Point(pIPnt.X, pIPnt.Y, DefaultZ, 0)
                            pETPnts.Add(pETPnt)
                        Next i
                    End If
                    ' The point list is handed to the new clsET_Pline together with the running
                    ' part number.
                    ET_Pline = New CytaRen.clsET_Pline(slPart, pETPnts)
                    ET_Pline_List.Add(ET_Pline)
                    slPart += 1
skipPart:
                Next lCtr
                ' bEndOK holds the last Continue result, or the ET_InitProgDlg result when there
                ' were no parts. A cancel therefore discards every line already built.
                If bEndOK = False Then
                    MsgBox(StringTable.GetString(13248), MsgBoxStyle.OkOnly)
                    Return Nothing
                End If

                Return ET_Pline_List
            Catch ex As Exception
                ' Any exception shows its description in a message and yields Nothing. Callers can
                ' tell this apart from a cancel only through iCancel.
                MsgBox(Err.Description & StringTable.GetString(13319), MsgBoxStyle.OkOnly)
                Return Nothing
            Finally
                ' Runs on success, cancel and error alike, so the progress dialog is removed
                ' whichever way the function ends.
                bEndOK = ArcObjectHelpers.ET_KillProgDlg(pProgDlg, _
                            pStepProg, pTrackCancel)
            End Try
        End Function


        ''' <summary>Create new polygon(s) from a list of clsET_Polygon.</summary>
        ''' <param name="polygonList">List of clsET_Polygon.</param>
        ''' <param name="iCancel">Flag that will be set to outside this function the statndard -1 if the user chooses 
        ''' to cancel the operation using the progress bar form.</param>
        ''' <returns>Polygon geometry collection including outer ring and inner ring(s) if any.</returns>
        Public Function ETE_CreateArcPolygons(ByRef polygonList As List(Of CytaRen.clsET_Polygon), ByRef iCancel As Integer) As ESRI.ArcGIS.Geometry.IGeometryCollection
            Dim bEndOK As Boolean, bHasArc As Boolean, pPts() As ESRI.ArcGIS.esriSystem.WKSPoint
            Dim pGeomBridge As IGeometryBridge2
            Dim pGeomCollection2, pGeomBagOutter As ESRI.ArcGIS.Geometry.IGeometryCollection
            Dim pETPoint As CytaRen.clsET_Point
            Dim pTrackCancel As ESRI.ArcGIS.esriSystem.ITrackCancel = Nothing
            Dim pStepProg As ESRI.ArcGIS.esriSystem.IStepProgressor = Nothing
            Dim pProgDlg As ESRI.ArcGIS.Framework.IProgressDialog2 = Nothing
            Dim lEndLineCounter As Integer, pRing As ESRI.ArcGIS.Geometry.IRing, pPolygon As ESRI.ArcGIS.Geometry.IPolygon4
            Dim pSegColl As ESRI.ArcGIS.Geometry.ISegmentCollection
            ' The geometry environment is used as an IGeometryBridge2 to load each ring's vertex
            ' array in a single call.
            pGeomBridge = New ESRI.ArcGIS.Geometry.GeometryEnvironment

            Try
                Dim lPolygonCounter As Integer, lNumPolygons As Integer, lScale As Integer
                Dim sProgMsg As String, sTitleMsg As String, pETPolygon As CytaRen.clsET_Polygon
                Dim pETOutterRing, pETInnerRing As List(Of CytaRen.clsET_Point)
                Dim lNumPointsInRing As Integer, k As Integer
                Dim pArcOrient As ESRI.ArcGIS.Geometry.esriArcOrientation
                Dim pBeginPt, pCenterPt, pEndPt As ESRI.ArcGIS.Geometry.IPoint, pSegs2 As ESRI.ArcGIS.Geometry.ISegmentCollection
                Dim pCirArc2 As ESRI.ArcGIS.Geometry.ICircularArc, pSeg2 As ESRI.ArcGIS.Geometry.ISegment
                Dim l2, begIndex, j2, k2 As Integer
                'Instantiate a new step progressor
                lNumPolygons = polygonList.Count : lScale = ArcObjectHelpers.ProgressInterval(lNumPolygons)
                sTitleMsg = StringTable.GetString(13146)
                sProgMsg = StringTable.GetString(13360)
                bEndOK = ArcObjectHelpers.ET_InitProgDlg(pProgDlg, pStepProg, pTrackCancel, lNumPolygons, _
                        lScale, sTitleMsg, sProgMsg, True)

                Dim sPtNum As Short, iType As Short, bIsComparable As Boolean
                bIsComparable = True

                ' lEndLineCounter counts the polygons processed so far and drives the progress
                ' position and the polling interval.
                lPolygonCounter = 0 : lEndLineCounter = 0 : l2 = 0

                ' Receives one Polygon per clsET_Polygon, in input order.
                pGeomBagOutter = New ESRI.ArcGIS.Geometry.GeometryBag

                For Each pETPolygon In polygonList
                    ' On every lScale-th polygon, progress is refreshed and cancel is polled. A
                    ' cancel sets iCancel to -1 and ends the loop.
                    If lEndLineCounter Mod lScale = 0 Then
                        'Code to keep the message window alive on slower computers
                        pStepProg.Message = CStr(lEndLineCounter) & _
                            StringTable.GetString(11971) & CStr(lNumPolygons) & _
                            StringTable.GetString(12189)
                        bEndOK = pTrackCancel.Continue()
                        pStepProg.Position = lEndLineCounter
                        If bEndOK = False Then
                            iCancel = -1
                            Exit For
                        End If
                    End If
                    pETOutterRing = pETPolygon.outerRing

                    ' Each clsET_Polygon becomes one Polygon: first its outer ring, then its inner
                    ' rings.
                    pGeomCollection2 = New ESRI.ArcGIS.Geometry.Polygon
                    lNumPointsInRing = pETOutterRing.Count
                    ' First pass: centers (non-zero t) are subtracted from the count, leaving the
                    ' number of real vertices that sizes pPts. Example: A(0), B(0), O(1), C(0),
                    ' A(0) gives 5 - 1 = 4.
                    For lPolygonCounter = 0 To (pETOutterRing.Count - 1)
                        pETPoint = pETOutterRing(lPolygonCounter)
                        sPtNum = pETPoint.t
                        Select Case sPtNum
                            Case 0
                            Case Else
                                lNumPointsInRing = lNumPointsInRing - 1
                                bHasArc = True
                        End Select
                    Next lPolygonCounter

                    pRing = New ESRI.ArcGIS.Geometry.Ring
                    ReDim pPts(lNumPointsInRing - 1)
                    begIndex = 0
                    ' Second pass copies only vertices. begIndex counts the centers already
                    ' passed, so k - begIndex is the vertex's slot in pPts. In the example, C at k
                    ' = 3 lands in slot 2.
                    For k = 0 To (pETOutterRing.Count - 1)
                        iType = pETOutterRing(k).t
                        Select Case iType
                            Case 0
                                pPts(k - begIndex).X = pETOutterRing(k).x
                                pPts(k - begIndex).Y = pETOutterRing(k).y
                            Case Else
                                begIndex = begIndex + 1

                        End Select
                    Next k
                    ' The ring is first built from straight segments between consecutive vertices;
                    ' the arcs below replace some of those segments.
                    pGeomBridge.SetWKSPoints(pRing, pPts)
                    If bHasArc Then
                        pSegs2 = pRing
                        j2 = 0
                        ' Third pass: for a center at list index k2, the entries at k2 - 1 and k2
                        ' + 1 are taken as the arc's start and end. A center therefore cannot be
                        ' the first or last entry of the list.
                        For k2 = 0 To (pETOutterRing.Count - 1)
                            iType = pETOutterRing(k2).t

                            Select Case iType
                                Case 0

                                Case Else
                                    pBeginPt = New ESRI.ArcGIS.Geometry.Point
                                    pBeginPt.PutCoords(pETOutterRing(k2 - 1).x, pETOutterRing(k2 - 1).y)
                                    pCenterPt = New ESRI.ArcGIS.Geometry.Point
                                    pCenterPt.PutCoords(pETOutterRing(k2).x, pETOutterRing(k2).y)
                                    pEndPt = New ESRI.ArcGIS.Geometry.Point
                                    pEndPt.PutCoords(pETOutterRing(k2 + 1).x, pETOutterRing(k2 + 1).y)
                                    If pETOutterRing(k2).t = 1 Then
                                        pArcOrient = ESRI.ArcGIS.Geometry.esriArcOrientation.esriArcCounterClockwise
                                    Else
                                        pArcOrient = ESRI.ArcGIS.Geometry.esriArcOrientation.esriArcClockwise
                                    End If
                                    pCirArc2 = New CircularArc
                                    pCirArc2.PutCoords(pCenterPt, pBeginPt, pEndPt, pArcOrient)

                                    pSeg2 = pCirArc2
                                    pSegColl = New ESRI.ArcGIS.Geometry.Polyline
                                    pSegColl.AddSegment(pSeg2)
                                    ' After the increment, j2 counts the centers up to and
                                    ' including this one. That makes k2 - j2 the vertex index of
                                    ' the start point, which is also the index of the straight
                                    ' segment leaving it. In the example, O at k2 = 2 with j2 = 1
                                    ' replaces segment 1, B→C.
                                    j2 = j2 + 1
                                    pSegs2.RemoveSegments(k2 - j2, 1, False)
                                    ' The arc is wrapped in a polyline so it can be inserted as a
                                    ' segment collection at the index just freed, keeping the
                                    ' segment count unchanged.
                                    pSegs2.InsertSegmentCollection(k2 - j2, pSegColl)
                            End Select
                        Next k2
                        pRing = pSegs2
                    End If
                    pGeomCollection2.AddGeometry(pRing)
                    'Process any inner rings
                    If pETPolygon.innerRings.Count > 0 Then
                        ' Inner rings go through the same three passes as the outer ring and are
                        ' added after it in list order.
                        For Each pETInnerRing In pETPolygon.innerRings
                            lNumPointsInRing = pETInnerRing.Count
                            For lPolygonCounter = 0 To (pETInnerRing.Count - 1)
                                pETPoint = pETInnerRing(lPolygonCounter)
                                sPtNum = pETPoint.t
                                Select Case sPtNum
                                    Case 0
                                    Case Else
                                        lNumPointsInRing = lNumPointsInRing - 1
                                        bHasArc = True
                                End Select
                            Next lPolygonCounter

                            pRing = New ESRI.ArcGIS.Geometry.Ring
                            ReDim pPts(lNumPointsInRing - 1)
                            begIndex = 0
                            For k = 0 To (pETInnerRing.Count - 1)
                                iType = pETInnerRing(k).t

                                Select Case iType
                                    Case 0
                                        pPts(k - begIndex).X = pETInnerRing(k).x
                                        pPts(k - begIndex).Y = pETInnerRing(k).y
                                    Case Else
                                        begIndex = begIndex + 1

                                End Select
                            Next k
                            pGeomBridge.SetWKSPoints(pRing, pPts)

                            If bHasArc Then
                                pSegs2 = pRing
                                j2 = 0
                                For k2 = 0 To (pETInnerRing.Count - 1)
                                    iType = pETInnerRing(k2).t

                                    Select Case iType
                                        Case 0

                                        Case Else
                                            pBeginPt = New ESRI.ArcGIS.Geometry.Point
                                            pBeginPt.PutCoords(pETInnerRing(k2 - 1).x, pETInnerRing(k2 - 1).y)
                                            pCenterPt = New ESRI.ArcGIS.Geometry.Point
                                            pCenterPt.PutCoords(pETInnerRing(k2).x, pETInnerRing(k2).y)
                                            pEndPt = New ESRI.ArcGIS.Geometry.Point
                                            pEndPt.PutCoords(pETInnerRing(k2 + 1).x, pETInnerRing(k2 + 1).y)

                                            ' Same orientation rule as the outer ring: type 1 is
                                            ' counterclockwise, and any other center type is
                                            ' clockwise.
                                            Select Case pETInnerRing(k2).t
                                                Case 1
                                                    pArcOrient = ESRI.ArcGIS.Geometry.esriArcOrientation.esriArcCounterClockwise
                                                Case Else
                                                    pArcOrient = ESRI.ArcGIS.Geometry.esriArcOrientation.esriArcClockwise
                                            End Select
                                            pCirArc2 = New CircularArc
                                            pCirArc2.PutCoords(pCenterPt, pBeginPt, pEndPt, pArcOrient)
                                            pSeg2 = pCirArc2
                                            pSegColl = New ESRI.ArcGIS.Geometry.Polyline
                                            pSegColl.AddSegment(pSeg2)
                                            j2 = j2 + 1

                                            pSegs2.RemoveSegments(k2 - j2, 1, False)
                                            pSegs2.InsertSegmentCollection(k2 - j2, pSegColl)
                                    End Select
                                Next k2
                                pRing = pSegs2
                            End If
                            pGeomCollection2.AddGeometry(pRing)
                        Next
                    End If
                    pPolygon = pGeomCollection2
                    pGeomBagOutter.AddGeometry(pPolygon)
                    lEndLineCounter = lEndLineCounter + 1
                Next
                ' A cancel discards all polygons built so far and returns Nothing after a message.
                If bEndOK = False Then
                    MsgBox(StringTable.GetString(13395), MsgBoxStyle.OkOnly)
                    Return Nothing
                End If
                Return pGeomBagOutter

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(13424), MsgBoxStyle.OkOnly)
                Return Nothing
            Finally
                ' Removes the progress dialog on success, cancel and error alike.
                bEndOK = ArcObjectHelpers.ET_KillProgDlg(pProgDlg, pStepProg, pTrackCancel)
            End Try
        End Function

        ''' <summary>
        ''' Builds the polygons that a bag of lines encloses. The lines (single-part polylines,
        ''' noded: they meet only at their ends) go into clsTopology, which drops the loose ends,
        ''' traces every closed face and sets holes into the faces round them; each outer face comes
        ''' back as a polygon (true arcs kept) in the lines' spatial reference. Lines must not have
        ''' a vertex with an X or Y of 0 (clsTopology drops such points). bShowProgress shows the
        ''' topology's progress window while it works. An empty bag gives an empty bag; Nothing on
        ''' cancel or failure (after a message).
        ''' </summary>
        Public Function ET_ConvertGeometries(ByVal pGeomCollection As ESRI.ArcGIS.Geometry.IGeometryCollection, _
                                             ByVal pApp As ESRI.ArcGIS.Framework.IApplication, _
                                             ByVal bShowProgress As Boolean) As ESRI.ArcGIS.Geometry.IGeometryCollection

            Dim frmProg As CytaRen.frmRun = Nothing
            Dim iCancel As Integer = 0

            Try
                ' An empty input returns an empty bag before any progress dialog is opened.
                If pGeomCollection.GeometryCount = 0 Then Return New ESRI.ArcGIS.Geometry.GeometryBag

                ' The spatial reference is read from the first geometry only and is later stamped
                ' on every output polygon, since the in-memory lists carry bare coordinates.
                Dim pSRef As ISpatialReference = pGeomCollection.Geometry(0).SpatialReference

                ' This conversion runs its own progress dialog. When it returns Nothing, a message
                ' has already been shown.
                Dim plineList As List(Of CytaRen.clsET_Pline) = ETE_CreateMemPlines(pGeomCollection, "", iCancel)
                If plineList Is Nothing Or iCancel = -1 Then Return Nothing
                If plineList.Count = 0 Then Return New ESRI.ArcGIS.Geometry.GeometryBag

                ' When progress is not wanted, frmProg stays Nothing and is passed as Nothing to
                ' each topology step.
                If bShowProgress Then frmProg = New CytaRen.frmRun

                ' Each step returns a positive code when it is cancelled or fails.
                Dim pTopology As New CytaRen.clsTopology
                ' The steps run in sequence on one clsTopology instance; the first positive code
                ' ends the chain with Nothing.
                If pTopology.createTopologyM(plineList, frmProg) > 0 Then Return Nothing
                If pTopology.removeDangles(frmProg) > 0 Then Return Nothing
                If pTopology.constructPolygons(frmProg) > 0 Then Return Nothing
                ' Polygon extraction signals failure by returning Nothing rather than by a code.
                Dim polygonList As List(Of CytaRen.clsET_Polygon) = pTopology.createPolygonsM(frmProg)
                If polygonList Is Nothing Then Return Nothing
                If polygonList.Count = 0 Then Return New ESRI.ArcGIS.Geometry.GeometryBag

                ' This second conversion opens its own progress dialog, separate from frmProg.
                Dim pPolygons As ESRI.ArcGIS.Geometry.IGeometryCollection = ETE_CreateArcPolygons(polygonList, iCancel)
                If pPolygons Is Nothing Or iCancel = -1 Then Return Nothing

                For i As Integer = 0 To pPolygons.GeometryCount - 1
                    pPolygons.Geometry(i).SpatialReference = pSRef
                Next
                Return pPolygons

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(13424), MsgBoxStyle.OkOnly)
                Return Nothing
            Finally
                ' The topology form is closed and disposed on every exit, including early returns
                ' and errors.
                If Not frmProg Is Nothing Then
                    frmProg.Close()
                    frmProg.Dispose()
                End If
            End Try

        End Function

    End Module
End Namespace
