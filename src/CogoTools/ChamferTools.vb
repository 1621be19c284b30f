' Edits ArcObjects feature geometries in place. It chamfers or fillets vertices of polygons and
' single-path polylines, gathers points from features in the current view, deletes point features
' that share rounded coordinates, searches for an area-splitting cut line, splits a polygon and
' adds the new cut vertices to its neighbours, and squares polygon corners. The chamfer entry
' points (ET_ChamferAllRun, ET_ChamferSingleRun) check the licence, copy the shape, and call
' ET_ChamferPg or ET_Chamfer. Those two locate the vertex and have ET_GetFromToSegs trim the
' segments on either side of it. The entry points then restore Z/M awareness, add old and new
' extents to the invalid area, and write the result through the supplied cursor. Squaring runs
' ET_SquarePolygonAnglesRun, then a segment reorder, then ET_SquarePolygonAnglesAll or
' ET_SquarePolygonAngles, and both of those measure corners with ET_GetInternalAnglePgSegments.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports CytaRen

Namespace CogoTools
Module ChamferTools

    ''' <summary>
    ''' Chamfers (or, with bFillet, rounds) every vertex of one feature, feeding the result of each
    ''' step into the next. A step that returns Nothing leaves the last good geometry in place, so
    ''' one bad vertex does not lose the earlier edits. pFeatureCursor must be the update cursor
    ''' that returned pF, because the new shape is written with UpdateFeature. False comes back for
    ''' the licence limit, a polyline with several paths, or an exception.
    ''' </summary>
    Public Function ET_ChamferAllRun(pFeatureCursor As IFeatureCursor, pFeatureClass As IFeatureClass, pF As IFeature, pRefresh As IInvalidArea, _
                                     dR As Double, bFillet As Boolean, pApp As IApplication) As Boolean

        Try
            Dim lCount As Integer
            Dim lhZa As Boolean
            Dim lhMa As Boolean
            Dim pZA As IZAware
            Dim pMA As IMAware

            Dim pPC As IPointCollection
            Dim pPGfin As IPolygon
            Dim pPgC As IPolygon
            Dim pP As IPoint
            Dim bFin As Boolean
            Dim pPGq As IPolygon
            Dim pPL As IPolyline
            Dim pGC As IGeometryCollection
            ' Counts every feature in the class with no filter; the count only feeds the licence
            ' limit below.
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)
            ' Without a licence that passes KeyData.CheckLicence, classes holding 100 or more
            ' features are refused before any geometry is touched. The same gate opens the other
            ' editing routines here.
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If lFCount >= 100 Then
                    Dim iRet As MsgBoxResult = MsgBox("Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence.")
                    Return False
                End If
            End If
            ' Polygons go to ET_ChamferPg; every other geometry type is cast to IPolyline, so a
            ' point feature fails the cast and ends in the Catch message.
            Select Case pF.Shape.GeometryType
                Case esriGeometryType.esriGeometryPolygon
                    ' ShapeCopy is edited so the stored feature shape changes only when pF.Shape
                    ' is assigned further down.
                    pPgC = CType(pF.ShapeCopy, IPolygon)
                    ' The extent before editing is invalidated so the old outline is redrawn away
                    ' after the edit.
                    pRefresh.Add(pPgC)
                    pZA = pPgC : pMA = pPgC
                    ' The original Z and M awareness is recorded here because the chamfer routines
                    ' assemble brand-new geometries. The recorded flags are pushed back onto every
                    ' intermediate and final result.
                    lhZa = pZA.ZAware : lhMa = pMA.MAware
                    pPC = pPgC
                    pPGfin = pPgC
                    pPGq = pPgC
                    ' Starts at point 1. On a polygon the last point repeats the first, so index
                    ' PointCount-1 still visits the start vertex through its closing copy.
                    For lCount = 1 To pPC.PointCount - 1
                        ' The vertex is read from the original copy, not from the evolving result.
                        ' ET_ChamferPg then snaps it to the nearest vertex of the current
                        ' geometry, and earlier chamfers have not moved the later vertices.
                        pP = pPC.Point(lCount)
                        ' bFin is not consulted here; success is judged only by whether a geometry
                        ' came back.
                        pPGfin = ET_ChamferPg(pPGfin, pP, dR, bFin, bFillet)
                        ' pPGq keeps the last geometry that succeeded, and a failed step (Nothing)
                        ' rolls pPGfin back to it before the next vertex.
                        If Not IsNothing(pPGfin) Then
                            pPGq = pPGfin
                        Else
                            pPGfin = pPGq
                        End If
                        ' Re-applies the recorded awareness after every step, so the next call
                        ' sees the same Z/M state the feature started with.
                        pZA = pPGfin : pMA = pPGfin
                        pZA.ZAware = lhZa : pMA.MAware = lhMa
                    Next
                    ' Sets Z and M awareness explicitly to the recorded values on the final
                    ' geometry before it is stored.
                    If Not IsNothing(pPGq) Then
                        pZA = pPGq : pMA = pPGq
                        If lhZa = True Then
                            pZA.ZAware = True
                        Else
                            pZA.ZAware = False
                        End If
                        If lhMa = True Then
                            pMA.MAware = True
                        Else
                            pMA.MAware = False
                        End If
                        ' Invalidates the new extent as well, so both the removed corners and the
                        ' new edges are redrawn.
                        pRefresh.Add(pPGq)
                        pF.Shape = pPGq
                        ' Persists the changed shape through the caller's cursor; nothing is
                        ' written when an exception fires before this point.
                        pFeatureCursor.UpdateFeature(pF)
                        ET_ChamferAllRun = True
                    Else
                        ET_ChamferAllRun = False
                    End If
                Case Else
                    Dim pPLq As IPolyline
                    Dim pPLfin As IPolyline
                    pPLq = CType(pF.ShapeCopy, IPolyline)
                    pRefresh.Add(pPLq)
                    pZA = pPLq : pMA = pPLq
                    lhZa = pZA.ZAware : lhMa = pMA.MAware

                    pGC = pPLq
                    ' Multi-path polylines are refused. ET_Chamfer rebuilds the shape by appending
                    ' every segment to one new polyline, so separate paths would not stay
                    ' separate.
                    If pGC.GeometryCount > 1 Then
                        Dim iRet As MsgBoxResult = MsgBox("This feature has multiple paths. Can't chamfer." & vbCrLf & _
                                                          "Try Explode first.")
                        Return False
                    End If

                    pPC = pPLq
                    pPLfin = pPLq
                    pPL = pPLfin
                    ' For an open polyline, indexes 0 and PointCount-1 are end points. ET_Chamfer
                    ' returns Nothing for those, and the fallback below keeps the geometry
                    ' unchanged.
                    For lCount = 1 To pPC.PointCount - 1
                        pP = pPC.Point(lCount)
                        ' Each call receives the polyline produced by the previous vertex, so
                        ' trims accumulate along the path.
                        pPLfin = ET_Chamfer(pPLfin, pP, dR, bFin, bFillet)
                        If Not IsNothing(pPLfin) Then
                            pPL = pPLfin
                        Else
                            pPLfin = pPL
                        End If
                        pZA = pPLfin : pMA = pPLfin
                        pZA.ZAware = lhZa : pMA.MAware = lhMa
                    Next
                    ' The same awareness restore, refresh and cursor update as the polygon branch,
                    ' applied to the polyline result.
                    If Not IsNothing(pPL) Then
                        pZA = pPL : pMA = pPL
                        If lhZa = True Then
                            pZA.ZAware = True
                        Else
                            pZA.ZAware = False
                        End If
                        If lhMa = True Then
                            pMA.MAware = True
                        Else
                            pMA.MAware = False
                        End If
                        pRefresh.Add(pPL)
                        pF.Shape = pPL
                        pFeatureCursor.UpdateFeature(pF)
                        ET_ChamferAllRun = True
                    Else
                        ET_ChamferAllRun = False
                    End If
            End Select
            ET_ChamferAllRun = True
        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf & "Failed to Chamfer feature.")
            ET_ChamferAllRun = False : Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Chamfers or fillets only the vertex nearest pP. Unlike ET_ChamferAllRun, the ByRef
    ''' completion flag decides whether anything is written: the feature is updated only when the
    ''' chamfer routine reports success, and otherwise the function returns False with the shape
    ''' untouched.
    ''' </summary>
    Public Function ET_ChamferSingleRun(pFeatureCursor As IFeatureCursor, pFeatureClass As IFeatureClass, pF As IFeature, pP As IPoint, _
                                        pRefresh As IInvalidArea, dR As Double, bFillet As Boolean, pApp As IApplication) As Boolean

        Try
            Dim lhZa As Boolean
            Dim lhMa As Boolean

            Dim pPGq As IPolygon
            Dim pPLfin As IPolyline
            Dim pPLq As IPolyline
            Dim pZA As IZAware
            Dim pMA As IMAware
            Dim pPgC As IPolygon
            Dim pPC As IGeometryCollection
            Dim bChamf As Boolean
            ' Counted only for the licence limit below.
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)

            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If lFCount >= 100 Then
                    Dim iRet As MsgBoxResult = MsgBox("Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence.")
                    Return False
                End If
            End If
            Select Case pF.Shape.GeometryType
                Case esriGeometryType.esriGeometryPolygon
                    ' Works on a copy; the original extent goes into the invalid area before the
                    ' edit.
                    pPgC = CType(pF.ShapeCopy, IPolygon)
                    pRefresh.Add(pPgC)
                    pZA = pPgC : pMA = pPgC
                    lhZa = pZA.ZAware : lhMa = pMA.MAware
                    ' bChamf is set by ET_ChamferPg to True only when the nearest ring's vertex
                    ' could be trimmed on both sides.
                    pPGq = ET_ChamferPg(pPgC, pP, dR, bChamf, bFillet)
                    ' When bChamf is False the feature is left unchanged, although the old extent
                    ' is still invalidated.
                    If bChamf = True Then
                        ' The rebuilt polygon gets the awareness flags recorded from the copy
                        ' before it is stored.
                        pZA = pPGq : pMA = pPGq
                        If lhZa = True Then
                            pZA.ZAware = True
                        Else
                            pZA.ZAware = False
                        End If
                        If lhMa = True Then
                            pMA.MAware = True
                        Else
                            pMA.MAware = False
                        End If
                        pRefresh.Add(pPGq)
                        pF.Shape = pPGq
                        pFeatureCursor.UpdateFeature(pF)
                        ET_ChamferSingleRun = True
                    Else
                        ET_ChamferSingleRun = False
                    End If
                Case Else
                    ' Every non-polygon type is cast to IPolyline; other types fail the cast and
                    ' end in the Catch.
                    pPLq = CType(pF.ShapeCopy, IPolyline)
                    pRefresh.Add(pPLq)
                    pZA = pPLq : pMA = pPLq
                    lhZa = pZA.ZAware : lhMa = pMA.MAware
                    pPC = pPLq
                    ' Same single-path rule as the all-vertices run, because the rebuild joins all
                    ' segments into one path.
                    If pPC.GeometryCount > 1 Then
                        MsgBox("This feature has multiple paths. Can't chamfer." & vbCrLf & _
                               "Try Explode first.")
                        Return False
                    End If
                    ' ET_Chamfer reports False for an end vertex of an open polyline, a segment
                    ' not longer than dR, or an arc segment at the vertex.
                    pPLfin = ET_Chamfer(pPLq, pP, dR, bChamf, bFillet)
                    If bChamf = True Then
                        pZA = pPLfin : pMA = pPLfin
                        If lhZa = True Then
                            pZA.ZAware = True
                        Else
                            pZA.ZAware = False
                        End If
                        If lhMa = True Then
                            pMA.MAware = True
                        Else
                            pMA.MAware = False
                        End If
                        ' Old and new extents are both invalidated before the shape is written
                        ' through the cursor.
                        pRefresh.Add(pPLfin)
                        pF.Shape = pPLfin
                        pFeatureCursor.UpdateFeature(pF)
                        ET_ChamferSingleRun = True
                    Else
                        ET_ChamferSingleRun = False
                    End If
            End Select
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "Failed to chamfer feature.")
            ET_ChamferSingleRun = False : Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Replaces the vertex of pPg nearest pP with a straight cut (or an arc when bFillet is True).
    ''' The vertex is searched only in the ring closest to pP, and dR is the distance trimmed back
    ''' along each of the two adjoining segments. Example: ring (0,0),(10,0),(10,10),(0,10) with dR
    ''' 2 at vertex (10,0). Segment (0,0)-(10,0) becomes (0,0)-(8,0), segment (10,0)-(10,10) becomes
    ''' (10,2)-(10,10), and a bridge (8,0)-(10,2) joins them. Other rings are added unchanged. On an
    ''' exception it returns Nothing with bFinish False.
    ''' </summary>
    Public Function ET_ChamferPg(pPg As IPolygon, pP As IPoint, dR As Double, ByRef bFinish As Boolean, _
                                 Optional bFillet As Boolean = False) As IPolygon
        Dim lCount As Integer
        Dim pR As IRing
        Dim pSeg0 As ISegment
        Dim pLn0 As ILine = New Line
        Dim pLn1 As ILine = New Line
        Dim loc0 As Integer
        Dim loc1 As Integer
        Dim pP0 As IPoint : pP0 = Nothing
        Dim pArc As ICircularArc
        Dim pMp As IPoint : pMp = Nothing
        Dim pPC As IPointCollection
        Dim pPLk As IPointCollection
        Dim pLn As ILine
        Dim lIR1 As Integer
        Dim lIR2 As Integer
        Dim pSC As ISegmentCollection
        Dim pMPk As IPoint
        Dim pSCfull As ISegmentCollection
        Dim dDelta As Double
        Dim bChamf As Boolean
        Dim pGCr As IGeometryCollection
        Dim pProx As IProximityOperator

        Try
            'Look for the ring in the polygon that is closest to the clicked point
            Dim pGCpl As IGeometryCollection : pGCpl = pPg
            pProx = pP
            ' A large starting distance guarantees the first ring tested becomes the current best;
            ' ties keep the earlier ring.
            Dim dMinDist As Double : dMinDist = 999999999999.0#
            For lCount = 0 To pGCpl.GeometryCount - 1
                pR = pGCpl.Geometry(lCount)
                ' The ring's segments are copied into a polyline so the distance is measured to
                ' the ring's outline. A click inside the polygon therefore still picks the nearest
                ' boundary.
                Dim pPLm As ISegmentCollection : pPLm = New Polyline
                Dim pSCXX As ISegmentCollection : pSCXX = pR
                pPLm.AddSegmentCollection(pSCXX)
                Dim dDist As Double = pProx.ReturnDistance(pPLm)
                If dDist < dMinDist Then
                    dMinDist = dDist
                    lIR1 = lCount
                End If
            Next lCount
            ' The result is assembled ring by ring into a fresh polygon, preserving the ring order
            ' of the input.
            pGCr = New Polygon
            For lCount = 0 To pGCpl.GeometryCount - 1
                pR = pGCpl.Geometry(lCount)
                If lCount = lIR1 Then
                    pPC = pR
                    ' Ring vertices are placed in a multipoint so ReturnNearestPoint snaps to an
                    ' existing vertex rather than to a point part-way along an edge.
                    Dim pMpk1 As IPointCollection : pMpk1 = New Multipoint
                    pMpk1.AddPointCollection(pPC)
                    pProx = pMpk1
                    pMPk = pProx.ReturnNearestPoint(pP, esriSegmentExtension.esriNoExtension)
                    pPLk = New Polyline
                    pPLk.AddPointCollection(pPC)
                    ' The fraction of the snapped vertex along the ring, read as a polyline, tells
                    ' whether it is the ring's start/close point (0 or 1) or an interior vertex.
                    dDelta = GeometryBuilder.ET_GetFraction(pPLk, pMPk, esriSegmentExtension.esriNoExtension, True, "ET_ChamferPg - a")
                    ' bChamf marks the start/close vertex. There the outgoing segment is the
                    ' ring's first segment and the incoming one is its last, so the rebuild order
                    ' below must differ.
                    If (dDelta = 0 Or dDelta = 1) Then
                        bChamf = True
                    Else
                        bChamf = False
                    End If
                    ' ET_GetFromToSegs returns pLn0 (the incoming segment cut short dR before the
                    ' vertex) at index loc0, and pLn1 (the outgoing segment starting dR after it)
                    ' at index loc1.
                    If ET_GetFromToSegs(pR, pMPk, dR, pLn0, pLn1, loc0, loc1) = True Then
                        ' A new ring is filled segment by segment, copying untouched segments and
                        ' substituting the trimmed ones.
                        pSC = New Ring
                        pSCfull = pR
                        For lIR2 = 0 To pSCfull.SegmentCount - 1
                            pSeg0 = pSCfull.Segment(lIR2)
                            If bChamf = True Then
                                ' Start-vertex case: segment 0 is the outgoing one, so pLn1 is
                                ' written first and its start point is kept in pMp. The bridge is
                                ' added later, after the last segment, which closes the ring back
                                ' to pMp.
                                If lIR2 = loc1 Then
                                    pMp = pLn1.FromPoint
                                    pSC.AddSegment(pLn1)
                                ElseIf lIR2 = loc0 Then
                                    pSC.AddSegment(pLn0)
                                    pP0 = pLn0.ToPoint
                                    If bFillet = True Then
                                        ' The fillet arc is built by CogoFunctions.ETArc2PTangent
                                        ' from the two trimmed ends, dR and the incoming line; the
                                        ' chamfer alternative is a straight line between the same
                                        ' two points.
                                        pArc = CogoFunctions.ETArc2PTangent(pP0, pMp, dR, pLn0)
                                        pSC.AddSegment(pArc)
                                    Else
                                        pLn = New Line
                                        pLn.PutCoords(pP0, pMp)
                                        pSC.AddSegment(pLn)
                                    End If
                                Else
                                    pSC.AddSegment(pSeg0)
                                End If
                            Else
                                ' Interior-vertex case: the incoming segment comes first in ring
                                ' order. Its trimmed end pP0 is recorded, and on reaching the
                                ' outgoing segment the bridge is inserted before pLn1.
                                If lIR2 = loc0 Then
                                    pP0 = pLn0.ToPoint
                                    pSC.AddSegment(pLn0)
                                ElseIf lIR2 = loc1 Then
                                    pMp = pLn1.FromPoint
                                    If bFillet = True Then
                                        pArc = CogoFunctions.ETArc2PTangent(pP0, pMp, dR, pLn0)
                                        pSC.AddSegment(pArc)
                                    Else
                                        pLn = New Line
                                        pLn.PutCoords(pP0, pMp)
                                        pSC.AddSegment(pLn)
                                    End If
                                    pSC.AddSegment(pLn1)
                                Else
                                    pSC.AddSegment(pSeg0)
                                End If
                            End If
                        Next lIR2
                        ' Only the ring containing the chamfered vertex is replaced; bFinish
                        ' reports whether that replacement happened.
                        pGCr.AddGeometries(1, pSC)
                        bFinish = True
                    Else
                        ' When the segments could not be trimmed (too short or an arc), the ring
                        ' is kept as it was and bFinish is False.
                        pGCr.AddGeometries(1, pR)
                        bFinish = False
                    End If
                Else
                    pGCr.AddGeometries(1, pR)
                End If
            Next lCount
            ET_ChamferPg = pGCr
        Catch ex As Exception
            bFinish = False
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "Trying to chamfer a polygon.")
            ET_ChamferPg = Nothing : Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Polyline counterpart of ET_ChamferPg. It snaps pP to the nearest vertex, trims the segments
    ''' on both sides by dR through ET_GetFromToSegs, and rebuilds the polyline with a line or arc
    ''' bridging the gap. An end vertex of an open polyline has only one adjoining segment, so it
    ''' returns Nothing with bFinish False. For a closed polyline the start/close vertex is handled
    ''' like a ring start.
    ''' </summary>
    Public Function ET_Chamfer(pPl As IPolyline, pP As IPoint, dR As Double, ByRef bFinish As Boolean, _
                            Optional bFillet As Boolean = False) As IPolyline
        Dim lCount As Integer
        Dim bql As Boolean
        Dim bPol As Boolean
        Dim pSeg0 As ISegment
        Dim pLn0 As ILine = New Line
        Dim pLn1 As ILine = New Line
        Dim loc0 As Integer
        Dim loc1 As Integer
        Dim pP0 As IPoint : pP0 = Nothing
        Dim pArc As ICircularArc
        Dim pMp As IPoint : pMp = Nothing
        Dim pLn As ILine
        Dim dDelta As Double
        Dim pSC As ISegmentCollection
        Dim pSCa As ISegmentCollection

        Try
            Dim pPts00 As IPointCollection = pPl
            ' Vertices are copied into a multipoint so the proximity search returns an existing
            ' vertex, not the nearest point on a segment.
            Dim pPts01 As IPointCollection = New Multipoint
            pPts01.AddPointCollection(pPts00)
            'Get the vertex of the polyline closest to the point that was clicked
            Dim m0 As IProximityOperator = pPts01
            Dim pMpk0 As IPoint = m0.ReturnNearestPoint(pP, esriSegmentExtension.esriNoExtension)
            dDelta = GeometryBuilder.ET_GetFraction(pPl, pMpk0, esriSegmentExtension.esriNoExtension, True, "ET_ChamferPg - a")
            ' A fraction of 0 or 1 means the snapped vertex is an end point; only a closed
            ' polyline can be chamfered there.
            If (dDelta = 0 Or dDelta = 1) Then
                If pPl.IsClosed = True Then
                    bPol = True
                Else
                    bFinish = False : ET_Chamfer = Nothing : Exit Function
                End If
            Else
                bPol = False
            End If
            ' Any False from the trimming helper (short segment, arc, or exception) aborts with
            ' Nothing.
            bql = ET_GetFromToSegs(pPl, pMpk0, dR, pLn0, pLn1, loc0, loc1)
            If bql = True Then
                pSC = New Polyline
                pSCa = pPl
                For lCount = 0 To pSCa.SegmentCount - 1
                    pSeg0 = pSCa.Segment(lCount)
                    ' Closed-start case: segment 0 is the outgoing piece and the last segment is
                    ' the incoming piece, so the bridge is appended after the last segment and
                    ' reaches back to pMp.
                    If bPol = True Then
                        If lCount = loc1 Then
                            pMp = pLn1.FromPoint
                            pSC.AddSegment(pLn1)
                        ElseIf lCount = loc0 Then
                            pSC.AddSegment(pLn0)
                            pP0 = pLn0.ToPoint
                            If bFillet = True Then
                                pArc = CogoFunctions.ETArc2PTangent(pP0, pMp, dR, pLn0)
                                pSC.AddSegment(pArc)
                            Else
                                pLn = New Line
                                pLn.PutCoords(pP0, pMp)
                                pSC.AddSegment(pLn)
                            End If
                        Else
                            pSC.AddSegment(pSeg0)
                        End If
                    Else
                        ' Interior case: the incoming trimmed segment, then the bridge, then the
                        ' outgoing trimmed segment, so the rebuilt path stays continuous.
                        If lCount = loc0 Then
                            pP0 = pLn0.ToPoint
                            pSC.AddSegment(pLn0)
                        ElseIf lCount = loc1 Then
                            pMp = pLn1.FromPoint
                            If bFillet = True Then
                                pArc = CogoFunctions.ETArc2PTangent(pP0, pMp, dR, pLn0)
                                pSC.AddSegment(pArc)
                            Else
                                pLn = New Line
                                pLn.PutCoords(pP0, pMp)
                                pSC.AddSegment(pLn)
                            End If
                            pSC.AddSegment(pLn1)
                        Else
                            pSC.AddSegment(pSeg0)
                        End If
                    End If
                Next
                bFinish = True
                ET_Chamfer = pSC
            Else
                bFinish = False : ET_Chamfer = Nothing : Exit Function
            End If
        Catch ex As Exception
            bFinish = False
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "Trying to chamfer a polyline.")
            ET_Chamfer = Nothing : Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Finds the two segments of pGeom that meet at vertex pP and returns shortened straight
    ''' copies. pSeg1/i1 is the segment ending at pP, cut to stop dR before it. pSeg2/i2 is the
    ''' segment starting at pP, cut to begin dR after it. Example: a 10-unit incoming segment with
    ''' dR 2 keeps its first 8 units. Vertices are matched by comparing X,Y formatted to five
    ''' decimals, so points within that rounding count as the same vertex. A matching segment that
    ''' is an arc, or not longer than dR, makes the whole call return False.
    ''' </summary>
    Public Function ET_GetFromToSegs(pGeom As IGeometry, pP As IPoint, dR As Double, ByRef pSeg1 As ILine, ByRef pSeg2 As ILine, _
                                     ByRef i1 As Integer, ByRef i2 As Integer) As Boolean

        Try
            Dim lCount0 As Integer
            Dim pSCa As ISegmentCollection
            Dim pPifr As IPoint
            Dim pPito As IPoint
            Dim pPat As IPoint
            Dim pSeg As ISegment
            Dim pPLq As IPolyline

            Dim pPifrs As String
            Dim pPiTos As String
            ' Z/M awareness of the source decides whether the new cut points receive the vertex's
            ' Z and M values.
            Dim pZA As IZAware = pGeom
            Dim bhZA As Boolean = pZA.ZAware
            Dim pMA As IMAware = pGeom
            Dim bhMA As Boolean = pMA.MAware
            ' The search vertex is turned into a five-decimal "X,Y" text key once; every segment
            ' end is keyed the same way and compared as text.
            Dim pPlirs As String : pPlirs = FormatNumber(pP.X, 5) & "," & FormatNumber(pP.Y, 5)
            pSCa = pGeom
            For lCount0 = 0 To pSCa.SegmentCount - 1
                pSeg = pSCa.Segment(lCount0)
                pPifr = pSeg.FromPoint : pPito = pSeg.ToPoint
                pPifrs = FormatNumber(pPifr.X, 5) & "," & FormatNumber(pPifr.Y, 5)
                pPiTos = FormatNumber(pPito.X, 5) & "," & FormatNumber(pPito.Y, 5)
                ' A segment starting at the vertex is the outgoing one; if several segments
                ' qualify, the last one visited wins.
                If pPifrs = pPlirs Then
                    ' dR must be strictly shorter than the segment, otherwise the cut point would
                    ' reach or pass the segment's far end.
                    If pSeg.Length > dR Then
                        If TypeOf pSeg Is ICircularArc Then
                            ET_GetFromToSegs = False : Exit Function
                        Else
                            pPLq = New Polyline
                            pPLq.FromPoint = pPifr
                            pPLq.ToPoint = pPito
                            ' The cut point is taken dR along a temporary two-point polyline from
                            ' the vertex toward the far end.
                            pPat = GeometryTools.ET_PointAtPosition(pPLq, dR, False)
                            pSeg2 = New Line
                            ' The new point inherits the vertex's Z and M, so the trimmed segment
                            ' keeps the height and measure of the corner.
                            If bhZA = True Then
                                pPat.Z = pPifr.Z
                            End If
                            If bhMA = True Then
                                pPat.M = pPifr.M
                            End If
                            pSeg2.PutCoords(pPat, pPito)
                            i2 = lCount0
                        End If
                    Else
                        ET_GetFromToSegs = False : Exit Function
                    End If
                End If
                ' A segment ending at the vertex is the incoming one. On a closed ring the start
                ' vertex matches both segment 0's start and the last segment's end, which supplies
                ' both halves.
                If pPiTos = pPlirs Then
                    If pSeg.Length > dR Then
                        If TypeOf pSeg Is ICircularArc Then
                            ET_GetFromToSegs = False : Exit Function
                        Else
                            pPLq = New Polyline
                            pPLq.FromPoint = pPifr
                            pPLq.ToPoint = pPito
                            ' Position Length - dR from the incoming segment's start is the point
                            ' dR short of the vertex.
                            pPat = GeometryTools.ET_PointAtPosition(pPLq, pPLq.Length - dR, False)
                            pSeg1 = New Line
                            If bhZA = True Then
                                pPat.Z = pPito.Z
                            End If
                            If bhMA = True Then
                                pPat.M = pPito.M
                            End If
                            pSeg1.PutCoords(pPifr, pPat)
                            i1 = lCount0
                        End If
                    Else
                        ET_GetFromToSegs = False : Exit Function
                    End If
                End If
            Next lCount0
            ET_GetFromToSegs = True : Exit Function
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "Get FromToSegments.")
            ET_GetFromToSegs = False : Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Searches the features of pFLayer that intersect the current view extent and gathers, into
    ''' one multipoint, the points ET_GetNaNs returns for each feature shape. Returns Nothing under
    ''' the licence limit, when no feature intersects the view, when more than 10000 do (bChecked is
    ''' then set False), or on an exception. el_p1 records the stage reached and is shown in the
    ''' error message.
    ''' </summary>
    Public Function ET_AnalyseNaNs(pActiveView As IActiveView, pFLayer As IFeatureLayer, inSref As ISpatialReference, ByRef bChecked As Boolean) As IPointCollection

        Dim lCount As Integer
        Dim pFeatureCursor1 As IFeatureCursor = Nothing
        Dim vFeatureClass As IFeatureClass
        Dim lFcount As Integer
        Dim pSFilter As ISpatialFilter
        Dim el_p1 As Integer

        Dim pF As IFeature
        Dim vMap1 As IMap
        Dim pEnv As IEnvelope
        Dim pPolyc As IPolycurve
        Dim pMPkC As IPointCollection
        Dim pMPc As IPointCollection

        Try
            el_p1 = 1
            vFeatureClass = pFLayer.FeatureClass
            lFcount = vFeatureClass.FeatureCount(Nothing)
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If lFcount >= 100 Then
                    Dim iRet As MsgBoxResult = MsgBox("Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence.")
                    ET_AnalyseNaNs = Nothing : Exit Function
                End If
            End If

            el_p1 = 2
            ' The filter intersects the view extent with the layer's shape field.
            pSFilter = New SpatialFilter
            With pSFilter
                .GeometryField = vFeatureClass.ShapeFieldName
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            End With
            vMap1 = pActiveView.FocusMap
            pEnv = pActiveView.Extent
            el_p1 = 3
            Dim pIpoly3 As IGeometry = pEnv
            ' The extent is tagged with the map's spatial reference first, so Project can convert
            ' it into inSref.
            pIpoly3.SpatialReference = vMap1.SpatialReference
            pIpoly3.Project(inSref)
            ' Returned shapes are also delivered in inSref, so the collected points share one
            ' coordinate system.
            pSFilter.OutputSpatialReference(pSFilter.GeometryField) = inSref
            pSFilter.Geometry = pIpoly3

            el_p1 = 4
            pFeatureCursor1 = pFLayer.Search(pSFilter, False)
            pF = pFeatureCursor1.NextFeature
            ' The count uses the same spatial filter, so the 10000 limit applies to the features
            ' in view, not the whole class.
            lFcount = vFeatureClass.FeatureCount(pSFilter)
            el_p1 = 5
            If lFcount = 0 Then
                ET_AnalyseNaNs = Nothing : Exit Function
            ElseIf lFcount > 10000 Then
                Dim iRet As MsgBoxResult = MsgBox("The number of features exceeds a safe limit. Try again with a smaller extent")
                bChecked = False
                ET_AnalyseNaNs = Nothing : Exit Function
            End If
            el_p1 = 6
            pMPkC = New Multipoint
            Do While Not pF Is Nothing
                ' Empty shapes are skipped through NextF, which still advances the cursor; jumping
                ' past the NextFeature call would loop forever on the same feature.
                If pF.Shape.IsEmpty = True Then GoTo NextF
                ' Shapes are cast to IPolycurve, so point layers end in the Catch message.
                pPolyc = CType(pF.ShapeCopy, IPolycurve)
                pMPc = ET_GetNaNs(pPolyc)
                ' ET_GetNaNs returns Nothing after its own error, and that feature is skipped.
                If pMPc Is Nothing Then GoTo NextF
                If pMPc.PointCount > 0 Then
                    pMPkC.AddPointCollection(pMPc)
                End If
NextF:
                pF = pFeatureCursor1.NextFeature
                lCount = lCount + 1
            Loop
            el_p1 = 7
            ET_AnalyseNaNs = pMPkC
        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf & _
                   "Try larger extent if possible" & vbCrLf & _
                   "Sequential number " & el_p1)
            ET_AnalyseNaNs = Nothing
        Finally
            ' The search cursor is released in Finally, so it is freed on every exit path after it
            ' is opened, including the early returns inside the Try.
            Call ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor1)
        End Try

    End Function

    ''' <summary>
    ''' Walks every point of every part of pPoly and keeps, in a new multipoint, those for which
    ''' GeometryTools.ETisNaNZ returns False. A part with no points adds nothing, and an empty
    ''' result is an empty multipoint, not Nothing. el_p1 marks the step reached and is appended to
    ''' the error message, which returns Nothing.
    ''' </summary>
    Public Function ET_GetNaNs(pPoly As IPolycurve) As IPointCollection

        Dim lCount As Integer
        Dim lCount2 As Integer
        Dim pGc As IGeometryCollection

        Dim pPc As IPointCollection
        Dim pMPnk As IPointCollection
        Dim pP As IPoint
        Dim bNaN As Boolean
        Dim el_p1 As Long

        Try
            pGc = pPoly
            pMPnk = New Multipoint
            For lCount = 0 To pGc.GeometryCount - 1
                pPc = pGc.Geometry(lCount)
                For lCount2 = 0 To pPc.PointCount - 1
                    el_p1 = 4
                    pP = pPc.Point(lCount2)
                    el_p1 = 41
                    bNaN = GeometryTools.ETisNaNZ(pP, False)
                    el_p1 = 5
                    If bNaN = False Then
                        pMPnk.AddPoint(pP)
                    End If
                    el_p1 = 6
                Next lCount2
            Next lCount
            el_p1 = 7
            ET_GetNaNs = pMPnk
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "ET_GetNaNs" & CType(el_p1, String))
            ET_GetNaNs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes point features whose coordinates match an earlier feature from the cursor once both
    ''' are rounded to the decimal digits derived from dFuzzy. The first feature seen with a given
    ''' key is kept, so cursor order decides which duplicate survives. Example with two digits:
    ''' (1.2349, 5.6801) and (1.234, 5.678) both give "1.23,5.68", and the later one is deleted.
    ''' Progress is shown on the application status bar, scaled to fCount.
    ''' </summary>
    Public Function ET_RemoveDupPoints(pFeatureClass As IFeatureClass, pFeatureCursor As IFeatureCursor, fCount As Integer, _
        pRefresh As IInvalidArea, dFuzzy As Double, pApp As IApplication) As Boolean

        Dim el_p1 As Long
        Dim sx As String
        Try
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If lFCount >= 100 Then
                    Dim iRet As MsgBoxResult = MsgBox("Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence.")
                    Return False
                End If
            End If
            Dim pf As IFeature
            Dim iRes As Integer, sh0 As String, sh1 As String
            Dim dh As Integer
            Dim p0 As IPoint
            Dim pStepProg As IStepProgressor
            Dim pStatusBar As IStatusBar
            Dim iCount As Integer

            ' The number of decimal places in dFuzzy sets the rounding precision of the duplicate
            ' key.
            iRes = ArcObjectHelpers.GetDecimalDigits(dFuzzy)
            pStatusBar = pApp.StatusBar
            pStepProg = pStatusBar.ProgressBar
            ' Step size is fCount/100 converted to Integer, so for example 250 features give 2
            ' after VB's round-half-to-even conversion of 2.5.
            dh = CType(fCount / 100, Integer)
            With pStepProg
                .MinRange = 1
                .MaxRange = fCount + 1
                .StepValue = dh
            End With
            ' Keys of kept points, stored as "X,Y" text built from the rounded values.
            Dim listKeys As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
            pf = pFeatureCursor.NextFeature()
            iCount = 0
            Do Until pf Is Nothing
                ' Null and empty shapes skip to nextone, which still advances the cursor and the
                ' progress counter.
                If pf.Shape Is Nothing Then GoTo nextone
                ' The shape is cast to IPoint before the emptiness test, so a non-point layer
                ' fails here into the Catch.
                p0 = CType(pf.Shape, IPoint)
                If pf.Shape.IsEmpty = True Then GoTo nextone
                pRefresh.Add(p0)
                el_p1 = 2
                sh0 = Math.Round(p0.X, iRes).ToString
                sh1 = Math.Round(p0.Y, iRes).ToString
                sx = sh0 & "," & sh1
                el_p1 = 3
                If Not listKeys.Contains(sx) Then
                    listKeys.Add(sx)
                Else
                    el_p1 = 31
                    ' The duplicate is deleted directly on the feature row; its key is already in
                    ' the list, so later copies are deleted too.
                    pf.Delete()
                    el_p1 = 32
                End If
                el_p1 = 4
nextone:
                ' Progress updates stop once iCount reaches fCount, which guards against a cursor
                ' returning more rows than the caller counted.
                If iCount < fCount Then
                    pStepProg.Position = iCount
                    pStepProg.Message = "Progress - " & Str(iCount)
                    pStepProg.Step()
                    pStepProg.Show()
                End If
                pf = pFeatureCursor.NextFeature
                iCount = iCount + 1
            Loop
            pStepProg.Hide()
            Return True
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "In loop " & el_p1)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Searches for a straight cut line that cleaves pPg into a piece whose area equals dRequired
    ''' (bArea True) or dRequired percent of the whole (bArea False), within dDeltaA. The line
    ''' starts on an edge of the polygon's envelope expanded by 10% and moves inward in steps of a
    ''' fifth of the envelope height or width. Each overshoot returns it to the last position that
    ''' did not overshoot and divides the step by five. After more than 30 iterations the current
    ''' line is returned, with a message if it is still outside the tolerance.
    ''' </summary>
    Public Function ET_FindSplitAreaLine(pPg As IPolygon, sStart As String, bArea As Boolean, dRequired As Double, dDeltaA As Double, _
                                         sUin As String, sUout As String, pApp As IApplication) As IPolyline

        Dim lCount As Integer
        Dim pBEnv As IEnvelope
        Dim dOffset As Double
        Dim pPLh As IPolyline5
        Dim pPLk As IPolyline5
        Dim iOff As Integer
        Dim pAr As IArea
        Dim sgn As Boolean
        Dim dRA As Double
        Dim pT As ITransform2D
        Dim v0 As Double
        Dim pPGp As IPolygon
        Dim pPGr As IPolygon
        Dim areaStart As Double

        Try
            pAr = pPg
            areaStart = pAr.Area
            If bArea = True Then
                ' In area mode, both the target and the tolerance are converted from sUin to sUout
                ' before being compared with areas; percentage mode uses them as given.
                dRequired = GeometryBuilder.ETConvertArea(dRequired, sUin, sUout)
                dDeltaA = GeometryBuilder.ETConvertArea(dDeltaA, sUin, sUout)
            End If
            pBEnv = pPg.Envelope
            ' Expanding the envelope by 10% about its centre puts the starting line outside the
            ' polygon.
            pBEnv.Expand(1.1, 1.1, True)
            Dim pPLa As IPolyline5 = New Polyline
            Select Case sStart
                ' The start option picks the starting edge and the direction of travel. "Start
                ' Nth" starts on the lower edge and moves up, "Start Sth" starts on the upper edge
                ' and moves down, "Start West" starts on the left edge and moves right, and "Start
                ' East" starts on the right edge and moves left.
                Case "Start Nth"
                    dOffset = pBEnv.Height / 5
                    pPLa.FromPoint = pBEnv.LowerLeft
                    pPLa.ToPoint = pBEnv.LowerRight
                    iOff = 1
                Case "Start Sth"
                    dOffset = pBEnv.Height / 5
                    pPLa.FromPoint = pBEnv.UpperRight
                    pPLa.ToPoint = pBEnv.UpperLeft
                    iOff = -1
                Case "Start West"
                    dOffset = pBEnv.Width / 5
                    pPLa.FromPoint = pBEnv.UpperLeft
                    pPLa.ToPoint = pBEnv.LowerLeft
                    iOff = 1
                Case "Start East"
                    dOffset = pBEnv.Width / 5
                    pPLa.FromPoint = pBEnv.LowerRight
                    pPLa.ToPoint = pBEnv.UpperRight
                    iOff = -1
            End Select
            ' pPLh is the line being tested and pPLk the last position that did not overshoot;
            ' both start on the envelope edge.
            pPLh = New Polyline
            pPLh.FromPoint = pPLa.FromPoint
            pPLh.ToPoint = pPLa.ToPoint
            pPLk = New Polyline
            pPLk.FromPoint = pPLh.FromPoint
            pPLk.ToPoint = pPLh.ToPoint
            lCount = 0

            'Check it's feasible
            If bArea Then
                ' The requested area must be smaller than the polygon's area, or no cut could
                ' produce it.
                If dRequired >= areaStart Then
                    MsgBox("Successive subdivisions failed. Check feasibility.")
                    Return Nothing
                End If
                dRA = 999999999.0
                ' dRA is the target minus the cut piece's area. The first pass cleaves at the
                ' starting edge, and each later pass first shifts the line by the current step
                ' along the travel axis.
                Do Until Math.Abs(dRA) < dDeltaA
                    If lCount > 0 Then
                        pT = pPLh
                        v0 = dOffset * iOff
                        If sStart = "Start Nth" Or sStart = "Start Sth" Then
                            pT.Move(0, v0)
                        Else
                            pT.Move(v0, 0)
                        End If
                    End If
                    ' PolygonBuilder.ETcleaveAPolygon splits pPg along pPLh; when it reports
                    ' failure, the area from the previous pass is kept and the line keeps moving.
                    sgn = PolygonBuilder.ETcleaveAPolygon(pPLh, pPg, pPGp, pPGr)
                    If sgn = True Then
                        pAr = pPGr
                        dRA = dRequired - pAr.Area
                        ' A negative dRA means the piece in pPGr is already larger than required.
                        ' Example: envelope height 100 expands to 110, giving a first step of 22;
                        ' after an overshoot the line returns to the last good place and steps
                        ' become 4.4, then 0.88.
                        If dRA < 0 Then
                            pPLh = New Polyline
                            pPLh.FromPoint = pPLk.FromPoint
                            pPLh.ToPoint = pPLk.ToPoint
                            dOffset = dOffset / 5
                        Else
                            ' Without an overshoot the current line becomes the new fallback
                            ' position.
                            pPLk = New Polyline
                            pPLk.FromPoint = pPLh.FromPoint
                            pPLk.ToPoint = pPLh.ToPoint
                        End If
                    End If
                    ' The iteration cap ends the search. The returned line may then miss the
                    ' target, and the achieved area is reported.
                    If lCount > 30 Then
                        If Math.Abs(dRequired - pAr.Area) > dDeltaA Then
                            Dim iRet As MsgBoxResult = MsgBox("Requested: " & dRequired & " was achieved with: " & pAr.Area)
                        End If
                        Return pPLh
                    End If
                    lCount += 1
                Loop
            Else
                ' In percentage mode the request must be under 100 percent.
                If dRequired >= 100 Then
                    MsgBox("Successive subdivisions failed. Check feasibility.")
                    Return Nothing
                End If
                dRA = areaStart
                Do Until Math.Abs(dRA) < dDeltaA
                    If lCount > 0 Then
                        pT = pPLh
                        v0 = dOffset * iOff
                        If sStart = "Start Nth" Or sStart = "Start Sth" Then
                            pT.Move(0, v0)
                        Else
                            pT.Move(v0, 0)
                        End If
                    End If
                    sgn = PolygonBuilder.ETcleaveAPolygon(pPLh, pPg, pPGp, pPGr)
                    If sgn = True Then
                        pAr = pPGr
                        ' The target becomes areaStart × dRequired / 100. Example: 2000 square
                        ' units at 25 percent targets 500.
                        dRA = areaStart * dRequired / 100 - pAr.Area
                        If dRA < 0 Then
                            pPLh = New Polyline
                            pPLh.FromPoint = pPLk.FromPoint
                            pPLh.ToPoint = pPLk.ToPoint
                            dOffset = dOffset / 5
                        Else
                            pPLk = New Polyline
                            pPLk.FromPoint = pPLh.FromPoint
                            pPLk.ToPoint = pPLh.ToPoint
                        End If
                    End If
                    If lCount > 30 Then
                        ' The final check compares percentages: the achieved piece is expressed as
                        ' a percentage of the starting area.
                        If Math.Abs(dRequired - pAr.Area / areaStart * 100) > dDeltaA Then
                            Dim iRet As MsgBoxResult = MsgBox("Requested: " & dRequired & " was achieved with: " & pAr.Area / areaStart * 100)
                        End If
                        Return pPLh
                    End If
                    lCount += 1
                Loop
            End If
            Return pPLh
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & _
                                              "Area line split function in polygon split tool.")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Splits the feature with OID lFID along pPolyline into two new features carrying its
    ''' attributes, and deletes the original only when the cleave and both inserts succeeded. Other
    ''' features found by the same search are remembered by one interior-derived point each.
    ''' Afterwards each of them receives a vertex wherever a point gathered from the split lies
    ''' within the XY tolerance of its outline. Cursors and the feature buffer are released in
    ''' Finally.
    ''' </summary>
    Public Function ET_SplitPolygon2(pFLayer As IFeatureLayer, lFID As Double, pPolyline As IPolyline, pRefresh As IInvalidArea, _
                                     pApp As IApplication) As Boolean
        Dim ihDelta As Boolean
        Dim ihDeltaP As Boolean
        Dim ihInsert As Boolean
        Dim bBroken As Boolean
        Dim m0 As Long
        Dim pCurs As IFeatureCursor = Nothing
        Dim pCurs0 As IFeatureCursor = Nothing
        Dim pFBuf As IFeatureBuffer = Nothing
        Dim pACf As IFeature
        Dim pPg As IPolygon
        Dim pAg As IPolygon = Nothing
        Dim pBg As IPolygon = Nothing
        Dim pVx As IPoint
        Dim ilFCount As Integer
        Dim idBuf As Dictionary(Of Integer, IPoint)
        Dim lCount As Integer
        Dim FIDk As Integer
        Dim dL As Double
        Dim pMP As IPointCollection
        Dim pSref As ISpatialReference

        Try
            Dim pFC As IFeatureClass = pFLayer.FeatureClass
            ilFCount = pFC.FeatureCount(Nothing)
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If ilFCount >= 100 Then
                    Dim iRet As MsgBoxResult = MsgBox("Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence.")
                    Return False
                End If
            End If
            idBuf = New Dictionary(Of Integer, IPoint)
            Dim pPt As IPoint
            Dim pPgA As IPolygon
            Dim psd As IProximityOperator
            m0 = 1
            ' The class's XY tolerance is the distance used to decide which collected points lie
            ' on a neighbour.
            dL = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFC)
            ' Attribute rules for the layer, passed to each insert so the new pieces receive the
            ' original's attributes under those rules.
            Dim attDic As Dictionary(Of String, AppContext.attRulesX) = AttributeUtilities.ET_GetAttDic(pFLayer.Name)

            Dim pGdsPk As IGeoDataset : pGdsPk = pFC
            pSref = pGdsPk.SpatialReference

            m0 = 11
            ' All features met by the cut line are visited, not only the one being split.
            pCurs = LayerUtilities.ET_SearchByGeometry(pPolyline, pFC, pSref, "Shape", StringTable.GetString(287))
            m0 = 12
            ' An insert cursor with buffering is opened for the two new pieces.
            pCurs0 = pFC.Insert(True)
            m0 = 121
            pFBuf = pFLayer.FeatureClass.CreateFeatureBuffer ' Use this to hold the attributes needed.
            m0 = 122
            pACf = pCurs.NextFeature
            pMP = New Multipoint
            m0 = 13
            Do Until pACf Is Nothing
                If pACf.OID = lFID Then
                    ihDelta = True
                    ' The shape is copied before cleaving so the original geometry stays intact
                    ' until the delete decision.
                    pPg = pACf.ShapeCopy
                    m0 = 2
                    pRefresh.Add(pPg)
                    If pPg.IsEmpty Then GoTo nextba
                    ' pAg and pBg receive the two halves; a failed cleave leaves ihDelta False and
                    ' the original feature is kept.
                    ihDeltaP = PolygonBuilder.ETcleaveAPolygon(pPolyline, pPg, pAg, pBg)
                    If ihDeltaP Then
                        ihInsert = PolygonEditor.ET_InsertFeature(pCurs0, pFBuf, pACf, pAg, attDic)
                        If ihInsert = False Then ihDelta = False
                        ' PolygonBuilder.ETbreakVertices fills pMP with points from the first half
                        ' along the cut line. These are the points later inserted into
                        ' neighbouring polygons.
                        bBroken = PolygonBuilder.ETbreakVertices(pAg, pPolyline, pMP, dL)
                        ihInsert = PolygonEditor.ET_InsertFeature(pCurs0, pFBuf, pACf, pBg, attDic)
                        If ihInsert = False Then ihDelta = False
                    Else
                        ihDelta = False
                    End If

                    ' If the cleave and both inserts worked then delete the original feature
                    If ihDelta Then
                        ' The delete method depends on the geometry type name compared with
                        ' StringTable entry 19950: matching classes delete the row directly, and
                        ' the rest delete through the search cursor.
                        If LayerUtilities.GetGeometryTypeName(pFLayer.FeatureClass) = StringTable.GetString(19950) Then
                            pACf.Delete()
                        Else
                            pCurs.DeleteFeature()
                        End If
                    End If
                Else
                    ' Each neighbour is stored once by OID with a point from
                    ' GeometryBuilder.ETGetMostDistantPointGeometryFromPoint_ALT1. That point is
                    ' used to find the neighbour again after the split has changed the class.
                    If idBuf.ContainsKey(pACf.OID) = False Then
                        pPg = pACf.ShapeCopy
                        If pPg.IsEmpty = False Then
                            pPt = GeometryBuilder.ETGetMostDistantPointGeometryFromPoint_ALT1(pPg, False)
                            idBuf.Add(pACf.OID, pPt)
                        End If
                    End If
                End If
nextba:
                m0 = 4
                pACf = pCurs.NextFeature
            Loop
            ' Each remembered neighbour is looked up again by its stored point, and the first
            ' feature found is used.
            For Each FIDk In idBuf.Keys
                pPt = idBuf.Item(FIDk)
                pCurs = LayerUtilities.ET_SearchByGeometry(pPt, pFLayer.FeatureClass, pSref, "Shape", StringTable.GetString(287))
                pACf = pCurs.NextFeature
                If pACf IsNot Nothing Then
                    pPgA = pACf.ShapeCopy
                    psd = pPgA
                    For lCount = 0 To pMP.PointCount - 1
                        pVx = pMP.Point(lCount)
                        ' A collected point within tolerance of the neighbour's outline is
                        ' inserted there as a vertex, so neighbour and new pieces share vertices
                        ' along the cut.
                        If psd.ReturnDistance(pVx) < dL Then
                            ihInsert = PolygonEditor.ET_InsertVertex(pCurs, pACf, pVx, dL, pRefresh, Nothing, True)
                        End If
                    Next
                End If
            Next
            m0 = 6
            ET_SplitPolygon2 = True
        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf & "SplitPolygon2 - in loop" & CStr(m0))
            ET_SplitPolygon2 = False
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pCurs)
            Call ArcObjectHelpers.ET_ReleaseObject(pFBuf)
            Call ArcObjectHelpers.ET_ReleaseObject(pCurs0)
        End Try

    End Function

    ''' <summary>
    ''' Squares the corners of the first feature from the cursor. Each ring is turned into its own
    ''' polygon and simplified. The ring is then reordered to start at the segment nearest pPoint
    ''' (bTool True) or relative to its longest segment, and squared. A tolerance outside (0, 45]
    ''' snaps every corner to 90 or 270 degrees; otherwise only corners within the tolerance are
    ''' snapped. The squared rings are gathered into one polygon and written through the cursor.
    ''' </summary>
    Public Function ET_SquarePolygonAnglesRun(pFeatureClass As IFeatureClass, pFeatureCursor As IFeatureCursor, pPoint As IPoint, pRefresh As IInvalidArea, _
                                           bTool As Boolean, dAngTol As Double, pApp As IApplication) As Boolean

        Dim pF As IFeature
        Dim pPgc As IPolygon
        Dim pGC As IGeometryCollection
        Dim lCount As Integer
        Dim pPGa As IPolygon
        Dim pPGq As IPolygon
        Dim pPgT2o As ITopologicalOperator2
        Dim pSC As ISegmentCollection
        Dim pRf As IRing
        Dim el_p1 As Long

        Try
            Dim lFCount As Integer = pFeatureClass.FeatureCount(Nothing)
            If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                If lFCount >= 100 Then
                    Dim iRet As MsgBoxResult = MsgBox("Regular licence is limited to 100 features." & vbCrLf & "To edit any number of features, upgrade to an Advanced licence.")
                    Return False
                End If
            End If
            ' Only the first feature the cursor returns is processed.
            pF = pFeatureCursor.NextFeature
            If pF Is Nothing Then Return False
            pPgc = pF.ShapeCopy
            pRefresh.Add(pPgc)
            el_p1 = 1
            If pPgc Is Nothing Then Return False
            If pPgc.IsEmpty = True Then Return False
            ' Rings are separated into single-ring polygons because both squaring routines refuse
            ' polygons with more than one part.
            pGC = GeometryTools.ET_PolygonsFromPolygonRings(pPgc)
            el_p1 = 2
            Dim pGCf As IGeometryCollection : pGCf = New Polygon
            For lCount = 0 To pGC.GeometryCount - 1
                el_p1 = 3
                pPGa = pGC.Geometry(lCount)
                ' Each ring polygon is simplified before reordering so ring orientation and
                ' segment order are consistent.
                pPgT2o = pPGa : pPgT2o.IsKnownSimple = False : pPgT2o.Simplify()
                el_p1 = 39
                If bTool = True Then
                    pPGq = ET_ReorderSegmentsClosest(pPGa, pPoint)
                Else
                    pPGq = ET_ReorderSegmentsLongest(pPGa)
                End If
                ' A failed reorder stops the whole run without writing anything.
                If pPGq Is Nothing Then Return False
                pSC = pPGq
                If dAngTol <= 0 Or dAngTol > 45 Then
                    pRf = ET_SquarePolygonAnglesAll(pPGq)
                Else
                    pRf = ET_SquarePolygonAngles(pPGq, dAngTol)
                End If
                ' A ring whose squaring returns Nothing is left out of the written polygon.
                If Not pRf Is Nothing Then pGCf.AddGeometry(pRf)
            Next lCount
            ' Nothing is stored unless at least one ring survived; the old and new extents are
            ' both invalidated through pRefresh.
            If pGCf.GeometryCount > 0 Then
                pRefresh.Add(pGCf)
                pF.Shape = pGCf
                pFeatureCursor.UpdateFeature(pF)
                Return True
            End If
            Return False
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "SquarePolygonAnglesRun - Sequential number " & CType(el_p1, String))
            ET_SquarePolygonAnglesRun = False : Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a one-ring polygon so its first segment is the segment nearest pPoint. The start
    ''' points of that segment and those after it are taken, then the start points of the segments
    ''' before it, and the ring is closed. Example: segments s0..s4 with s3 nearest give the vertex
    ''' order F3, F4, F0, F1, F2. Only vertices are kept, so arcs become straight edges.
    ''' SimplifyPreserveFromTo keeps the chosen start point.
    ''' </summary>
    Public Function ET_ReorderSegmentsClosest(pPg As IPolygon, pPoint As IPoint) As IPolygon

        Dim lCount As Integer
        Dim pTPg As ITopologicalOperator2
        Dim pSC As ISegmentCollection
        Dim dMind As Double
        Dim pSeg As ISegment
        Dim dhLen As Double
        Dim lIR1 As Integer
        Dim pProx As IProximityOperator
        Dim pSCnew As ISegmentCollection
        Dim pRing As IRing
        Dim pPC As IPointCollection
        Dim pGCr As IGeometryCollection
        Dim pPgq As IPolygon
        Dim bFromNearest As Boolean = False

        Try
            pTPg = pPg
            pTPg.IsKnownSimple = False
            pTPg.Simplify()
            pSC = pPg
            dMind = 9999999999999999
            pProx = pPoint
            ' Distance from pPoint to each segment; the first segment at the minimum distance wins
            ' ties.
            For lCount = 0 To pSC.SegmentCount - 1
                pSeg = pSC.Segment(lCount)
                dhLen = pProx.ReturnDistance(pSeg)
                If dhLen < dMind Then
                    dMind = dhLen
                    lIR1 = lCount
                End If
            Next lCount
            pPC = New RingClass
            pSCnew = New RingClass
            bFromNearest = False
            For lCount = 0 To pSC.SegmentCount - 1
                pSeg = pSC.Segment(lCount)
                If lCount = lIR1 Then
                    bFromNearest = True
                End If
                If bFromNearest = True Then
                    ' Segments from the nearest one onward contribute their start points first.
                    pPC.AddPoint(pSeg.FromPoint)
                Else
                    ' Earlier segments are held aside and appended after the rest, rotating the
                    ' ring.
                    pSCnew.AddSegment(pSeg)
                End If
            Next lCount
            If pSCnew.SegmentCount > 0 Then
                For lCount = 0 To pSCnew.SegmentCount - 1
                    pSeg = pSCnew.Segment(lCount)
                    pPC.AddPoint(pSeg.FromPoint)
                Next lCount
            End If
            pRing = pPC : pRing.Close()
            pGCr = New Polygon
            pGCr.AddGeometry(pRing)
            pPgq = pGCr
            pPgq.SimplifyPreserveFromTo()
            ET_ReorderSegmentsClosest = pPgq
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "ET_ReorderSegmentsClosest")
            ET_ReorderSegmentsClosest = Nothing : Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds every ring of pPg from its vertices, starting at the end point of its longest
    ''' segment. The segment after the longest therefore comes first and the longest becomes the
    ''' closing segment. Example: segments s0..s4 with s1 longest give vertex order T1, T2, T3, T4,
    ''' T0, and closing T0 to T1 re-forms s1. Only vertices are kept, so arcs become straight edges.
    ''' </summary>
    Public Function ET_ReorderSegmentsLongest(pPg As IPolygon) As IPolygon

        Dim lCount As Integer
        Dim pTPg As ITopologicalOperator2
        Dim iFlag As Integer
        Dim pSeg As ISegment
        Dim dhLen As Double
        Dim lIR1 As Integer
        Dim dThis As Double
        Dim pGC As IGeometryCollection
        Dim pSCnew As ISegmentCollection
        Dim pSCr As ISegmentCollection
        Dim pRing As IRing
        Dim pPC As IPointCollection
        Dim pGCr As IGeometryCollection = Nothing
        Dim pPgq As IPolygon
        Dim gSwitch As Boolean = False

        Try
            pTPg = pPg
            pTPg.IsKnownSimple = False
            pTPg.Simplify()
            pGC = pPg
            pGCr = New Polygon
            For lCount = 0 To pGC.GeometryCount - 1
                pSCr = pGC.Geometry(lCount)
                dhLen = 0#
                For iFlag = 0 To pSCr.SegmentCount - 1
                    pSeg = pSCr.Segment(iFlag)
                    dThis = pSeg.Length
                    ' Strict comparison keeps the first segment when several share the maximum
                    ' length.
                    If dThis > dhLen Then
                        dhLen = dThis
                        lIR1 = iFlag
                    End If
                Next iFlag
                pPC = New RingClass
                pSCnew = New RingClass
                gSwitch = False
                For iFlag = 0 To pSCr.SegmentCount - 1
                    pSeg = pSCr.Segment(iFlag)
                    If iFlag = lIR1 Then
                        gSwitch = True
                    End If
                    If gSwitch = True Then
                        ' Unlike the nearest-segment reorder, end points are collected here, which
                        ' shifts the start one vertex further round.
                        pPC.AddPoint(pSeg.ToPoint)
                    Else
                        pSCnew.AddSegment(pSeg)
                    End If
                Next iFlag
                If pSCnew.SegmentCount > 0 Then
                    For iFlag = 0 To pSCnew.SegmentCount - 1
                        pSeg = pSCnew.Segment(iFlag)
                        pPC.AddPoint(pSeg.ToPoint)
                    Next iFlag
                End If
                pRing = pPC : pRing.Close()
                pGCr.AddGeometry(pRing)
            Next lCount
            pPgq = pGCr
            ' SimplifyPreserveFromTo keeps the chosen starting vertex while normalising the
            ' rebuilt rings.
            pPgq.SimplifyPreserveFromTo()
            ET_ReorderSegmentsLongest = pPgq
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "ET_ReorderSegmentsLongest")
            ET_ReorderSegmentsLongest = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Squares every remaining corner of a one-ring polygon to 90 or 270 degrees. Vertices whose
    ''' internal angle is within 45 degrees of straight are dropped, except the start point. The
    ''' ring is rebuilt from the first leg, and each following leg is laid off at its snapped angle
    ''' with its original length. The resulting traverse goes to CogoFunctions.ET_CorrectCrandall,
    ''' and the ring is returned. Returns Nothing for a multi-part or zero-length input, when the
    ''' rebuilt ring simplifies into more than one part, or on an exception.
    ''' </summary>
    Public Function ET_SquarePolygonAnglesAll(pPolygon As IPolygon) As IRing

        Dim dq As Double
        Dim Qtype1 As Integer
        Dim el_p1 As Integer
        Dim ang As Double
        Dim patt As AppContext.etAngle()
        Dim dRem As Double
        Dim dRq As Double
        Dim dirs As Double
        Dim tht As Double
        Dim dX0 As Double
        Dim xd As Double
        Dim yd As Double
        Dim dAccumA As Double
        Dim lN As Integer
        Dim e As Integer
        Dim ipiC As Integer
        Dim i As Integer
        Dim iSegmCount As Integer
        Dim pPLT As IPolyline
        Dim pP As IPoint
        Dim pRingS As IRing
        Dim pRingo As ISegmentCollection
        Dim pLineSeg1 As ISegment = Nothing
        Dim pLineSeg2 As ISegment = Nothing
        Dim pSC As ISegmentCollection
        Dim segmLast As ISegment = Nothing

        Try
            el_p1 = 1
            Dim ipiA As ILine
            Dim pPg As IPolygon
            Dim pMPk As IPointCollection
            Dim pTPrs As ITopologicalOperator2
            Dim dAcum As Double
            Dim dRx As Double
            Dim dAccumC As Double
            Dim ipo As Integer
            Dim i2 As Integer
            Dim pGC As IGeometryCollection = pPolygon
            Dim pPLi As ISegmentCollection
            Dim pPGnew As IGeometryCollection
            If pGC.GeometryCount > 1 Then
                Dim iRet As MsgBoxResult = MsgBox("No polygon attached")
                ET_SquarePolygonAnglesAll = Nothing : Exit Function
            End If
            el_p1 = 2
            dAccumC = 0 : ipo = 0 : i2 = 0
            If pPolygon.Length > 0 Then
                pP = pPolygon.FromPoint
                xd = pP.X : yd = pP.Y
                pMPk = New Multipoint
                pSC = pPolygon
                ' First pass: keep the ring's start point, plus the end of every segment where the
                ' turn differs from a straight line by 45 degrees or more.
                For lN = 0 To pSC.SegmentCount - 2
                    pLineSeg1 = pSC.Segment(lN)
                    pLineSeg2 = pSC.Segment(lN + 1)
                    ang = ET_GetInternalAnglePgSegments(pLineSeg1, pLineSeg2, pPolygon)
                    If lN = 0 Then
                        pMPk.AddPoint(pLineSeg1.FromPoint)
                    End If
                    If Math.Abs(ang - 180) >= 45 Then
                        pMPk.AddPoint(pLineSeg1.ToPoint)
                    End If
                Next lN

                ' The kept vertices are rebuilt into a ring and wrapped in a polygon, which the
                ' angle tests below measure against.
                pRingS = GeometryBuilder.ET_SimplifyPgFromPgPts(pMPk)
                pGC = New Polygon : pGC.AddGeometry(pRingS)
                pPg = pGC
                pSC = pPg
                iSegmCount = pSC.SegmentCount
                dAccumA = 0 : ipiC = 0
                ' One pattern entry per consecutive pair of segments, so the array has
                ' SegmentCount - 1 entries.
                ReDim patt(iSegmCount - 2)
                el_p1 = 3
                For e = 0 To pSC.SegmentCount - 2
                    pLineSeg1 = pSC.Segment(e)
                    ' Arcs are replaced by their chords because the angle routine takes straight
                    ' lines.
                    If TypeOf (pLineSeg1) Is ICircularArc Then
                        ipiA = New Line
                        ipiA.PutCoords(pLineSeg1.FromPoint, pLineSeg1.ToPoint)
                        pLineSeg1 = ipiA
                    End If
                    el_p1 = 31

                    pLineSeg2 = pSC.Segment(e + 1)
                    If TypeOf (pLineSeg2) Is ICircularArc Then
                        ipiA = New Line
                        ipiA.PutCoords(pLineSeg2.FromPoint, pLineSeg2.ToPoint)
                        pLineSeg2 = ipiA
                    End If

                    ' The first leg becomes the fixed starting leg of the rebuilt ring: segmLast
                    ' keeps both its position and its bearing.
                    If e = 0 Then
                        el_p1 = 34
                        tht = ArcObjectHelpers.GetLineDirection(pLineSeg1)
                        el_p1 = 35
                        dX0 = pLineSeg1.Length
                        segmLast = pLineSeg1
                    End If
                    el_p1 = 4
                    ang = ET_GetInternalAnglePgSegments(pLineSeg1, pLineSeg2, pPg)
                    ' An angle of exactly 360 is treated as 0, which then snaps to 90.
                    If ang = 360 Then ang = 0
                    el_p1 = 41

                    ' Every corner is forced to 90 when the internal angle is 180 or less, and to
                    ' 270 when it is reflex.
                    If ang <= 180 Then
                        dq = 90
                        Qtype1 = 1
                        ipo = ipo + 1
                    ElseIf ang > 180 And ang < 360 Then
                        dq = 270
                        Qtype1 = 1
                        ipo = ipo + 1
                    End If
                    dirs = ArcObjectHelpers.GetLineDirection(pLineSeg2)
                    dAccumC = dAccumC + dq : dAccumA = dAccumA + ang
                    ' Each entry stores the snapped angle, the length and direction of the leg
                    ' that follows, a channel flag, and the running total of snapped minus
                    ' measured angles.
                    patt(ipiC).Angle = dq : patt(ipiC).dist = pLineSeg2.Length
                    patt(ipiC).Channel = Qtype1 : patt(ipiC).acum = dAccumC - dAccumA
                    patt(ipiC).dir = dirs
                    ipiC = ipiC + 1
                Next e

                ' The closing corner between the last leg and the first is measured for the angle
                ' totals, but it gets no pattern entry; the ring is closed later by the traverse
                ' correction.
                ang = ET_GetInternalAnglePgSegments(pLineSeg2, segmLast, pPg)
                dAccumA = dAccumA + ang

                If ang <= 135 Then
                    dq = 90
                    Qtype1 = 1
                    ipo = ipo + 1
                ElseIf ang > 215 And ang < 360 Then
                    dq = 270
                    Qtype1 = 1
                    ipo = ipo + 1
                End If
                dAccumC = dAccumC + dq
            Else
                Dim iRet As MsgBoxResult = MsgBox(StringTable.GetString(20165))
                ET_SquarePolygonAnglesAll = Nothing : Exit Function
            End If
            el_p1 = 5
            If i2 = 0 Then
                dRem = 0
            Else
                dRem = (dAccumC - dAccumA) / i2
            End If
            dRq = dRem
            el_p1 = 6
            dAccumC = 0
            pPLi = New Polyline
            ' The rebuilt traverse starts with the unchanged first leg.
            pPLi.AddSegment(segmLast)
            pLineSeg1 = segmLast
            dRx = 0
            el_p1 = 61
            For ipiC = 0 To UBound(patt)
                el_p1 = 62
                Qtype1 = patt(ipiC).Channel : dAcum = patt(ipiC).acum : dirs = patt(ipiC).dir
                el_p1 = 63
                If Qtype1 = 0 Then
                    ang = patt(ipiC).Angle
                    If ang > (dAcum - dRx) Then
                        ang = ang - (dAcum - dRx)
                        dRx = dRx + (dAcum - dRx)
                    End If
                    ' Line on adjusted side - drag mod
                    dRq = dRem - dRx
                Else
                    ang = patt(ipiC).Angle
                End If
                el_p1 = 68
                ' Each next leg is built from the previous one with
                ' CogoFunctions.CreateLineFromSegment, using 360 minus the snapped angle and the
                ' original leg length.
                pLineSeg2 = CogoFunctions.CreateLineFromSegment(pLineSeg1, 360 - ang, patt(ipiC).dist)
                ' If the leg built from the snapped angle points more than 80 degrees away from
                ' the original leg, either way round through north, it is rebuilt on the original
                ' bearing.
                If Math.Abs(Math.IEEERemainder(dirs - ArcObjectHelpers.GetLineDirection(pLineSeg2), 360)) > 80 Then
                    ' The fallback leg starts at the end of the previous leg and runs on the
                    ' original bearing with the original length.
                    pLineSeg2 = CogoFunctions.CreateLineByDirection(pLineSeg1.ToPoint.X, pLineSeg1.ToPoint.Y, dirs, patt(ipiC).dist)
                End If
                el_p1 = 69
                pPLi.AddSegment(pLineSeg2)
                pLineSeg1 = pLineSeg2 : dAccumC = dAccumC + ang
            Next
            el_p1 = 7
            If pPLi Is Nothing Then
                ET_SquarePolygonAnglesAll = Nothing : Exit Function
            End If
            ' The open traverse is adjusted by CogoFunctions.ET_CorrectCrandall before its
            ' segments are copied into the result ring.
            pPLT = CogoFunctions.ET_CorrectCrandall(pPLi)
            pSC = pPLT
            pRingo = New RingClass
            For i = 0 To pSC.SegmentCount - 1
                pLineSeg1 = pSC.Segment(i)
                pRingo.AddSegment(pLineSeg1)
            Next i
            pPGnew = New PolygonClass
            pPGnew.AddGeometry(pRingo)
            pTPrs = pPGnew
            pTPrs.IsKnownSimple = False
            pTPrs.Simplify()
            ' If simplifying the rebuilt ring splits it into several rings, the squared shape
            ' crosses itself and no ring is returned.
            If pPGnew.GeometryCount > 1 Then
                Dim iRet As MsgBoxResult = MsgBox("Square anglesAll new topoerror")
                ET_SquarePolygonAnglesAll = Nothing : Exit Function
            End If
            ET_SquarePolygonAnglesAll = pRingo
        Catch ex As Exception
            MsgBox(Err.Description & vbCrLf & "SQPA A - loop into last loop" & CType(el_p1, String))
            ET_SquarePolygonAnglesAll = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Squares only the corners whose internal angle lies within dAngTol of 0, 90, 180 or 270
    ''' degrees; other corners keep their measured angles. Whole-number angles already at those
    ''' values are kept unchanged. If no corner needed snapping, a clone of the original ring is
    ''' returned unchanged. Otherwise each free corner absorbs the snapping error accumulated up to
    ''' it before the traverse is rebuilt from the first leg and corrected by
    ''' CogoFunctions.ET_CorrectCrandall.
    ''' </summary>
    Public Function ET_SquarePolygonAngles(pPolygon As IPolygon, dAngTol As Double) As IRing

        Dim el_p1 As Integer
        Dim ang As Double
        Dim dAngR As Double
        Dim patt As AppContext.etAngle()
        Dim dq As Double
        Dim dRq As Double
        Dim dirs As Double
        Dim tht As Double
        Dim dX0 As Double
        Dim xd As Double
        Dim yd As Double
        Dim dAccumA As Double
        Dim dAccumC As Double
        Dim lN As Integer
        Dim ipiC As Integer
        Dim Qtype1 As Integer
        Dim i2 As Integer
        Dim iSegmCount As Integer
        Dim iLast As Integer
        Dim ipo As Integer
        Dim e As Integer
        Dim i As Integer
        Dim pPLT As IPolyline
        Dim pPLi As ISegmentCollection
        Dim pP As IPoint
        Dim pRingS As IRing
        Dim pRingo As ISegmentCollection
        Dim pLineSeg1 As ISegment = Nothing
        Dim pLineSeg2 As ISegment = Nothing
        Dim pSC As ISegmentCollection
        Dim segmLast As ISegment = Nothing

        Try
            el_p1 = 1
            Dim ipiA As ILine
            Dim pPg1 As IPolygon
            Dim pMPk As IPointCollection
            Dim pTPrs As ITopologicalOperator2
            Dim dAcum As Double
            Dim dRx As Double
            Dim pClone As IClone
            Dim pGC As IGeometryCollection = pPolygon
            pClone = pGC.Geometry(0)
            ' The untouched clone is what the routine returns when nothing needs snapping.
            Dim pRing0 As IRing = CType(pClone.Clone, IRing)
            If pGC.GeometryCount > 1 Then
                Dim iRet As MsgBoxResult = MsgBox("No polygon attached")
                ET_SquarePolygonAngles = Nothing : Exit Function
            End If

            el_p1 = 2
            If pPolygon.Length > 0 Then
                pP = pPolygon.FromPoint
                xd = pP.X : yd = pP.Y
                pMPk = New MultipointClass()
                pSC = pPolygon
                For lN = 0 To pSC.SegmentCount - 2

                    pLineSeg1 = pSC.Segment(lN)
                    pLineSeg2 = pSC.Segment(lN + 1)

                    ang = ET_GetInternalAnglePgSegments(pLineSeg1, pLineSeg2, pPolygon)
                    If lN = 0 Then
                        pMPk.AddPoint(pLineSeg1.FromPoint)
                    End If

                    ' First pass: vertices whose turn differs from straight by at least dAngTol
                    ' are kept along with the start point; gentler bends are dropped.
                    If Math.Abs(ang - 180) >= dAngTol Then
                        pMPk.AddPoint(pLineSeg1.ToPoint)
                    End If

                Next lN
                pRingS = GeometryBuilder.ET_SimplifyPgFromPgPts(pMPk)
                pGC = New Polygon : pGC.AddGeometry(pRingS)
                pPg1 = pGC
                pSC = pPg1
                iSegmCount = pSC.SegmentCount
                dAccumA = 0 : dAccumC = 0 : i2 = 0 : ipo = 0 : ipiC = 0
                ' One pattern entry per consecutive pair of segments in the simplified ring.
                ReDim patt(iSegmCount - 2)

                el_p1 = 3
                For e = 0 To pSC.SegmentCount - 2
                    pLineSeg1 = pSC.Segment(e)
                    If TypeOf (pLineSeg1) Is ICircularArc Then
                        ipiA = New Line
                        ipiA.PutCoords(pLineSeg1.FromPoint, pLineSeg1.ToPoint)
                        pLineSeg1 = ipiA
                    End If
                    el_p1 = 31

                    pLineSeg2 = pSC.Segment(e + 1)
                    If TypeOf (pLineSeg2) Is ICircularArc Then
                        ipiA = New Line
                        ipiA.PutCoords(pLineSeg2.FromPoint, pLineSeg2.ToPoint)
                        pLineSeg2 = ipiA
                    End If

                    If e = 0 Then
                        el_p1 = 34
                        tht = ArcObjectHelpers.GetLineDirection(pLineSeg1)
                        el_p1 = 35
                        dX0 = pLineSeg1.Length
                        segmLast = pLineSeg1
                    End If
                    el_p1 = 4

                    ang = ET_GetInternalAnglePgSegments(pLineSeg1, pLineSeg2, pPg1)
                    ' The angle is rounded to whole degrees only to detect corners that are
                    ' already exact right or straight angles.
                    dAngR = Math.Round(ang, 0)
                    If dAngR = 360 Then dAngR = 0
                    el_p1 = 41

                    ' Corners already at 0, 90, 180 or 270 degrees keep their value and are not
                    ' counted as snapped, so a fully rectangular ring comes back as the clone.
                    If dAngR = 0 Or dAngR = 90 Or dAngR = 180 Or dAngR = 270 Then
                        dq = dAngR                                    ' Orthogonal to next leg
                        Qtype1 = 1                                    ' Angles that must remain unaltered
                        ipo = ipo + 1
                        iLast = ipiC
                    ElseIf ang < dAngTol Then
                        dq = 0
                        Qtype1 = 1
                        i2 = i2 + 1
                    ElseIf ang + dAngTol > 360 Then
                        dq = ang
                        Qtype1 = 0                                     ' Slightly less than 360 degrees
                        ipo = ipo + 1
                        iLast = ipiC
                    ElseIf Math.Abs(ang - 90) < dAngTol Then
                        dq = 90
                        Qtype1 = 1
                        i2 = i2 + 1
                    ElseIf Math.Abs(ang - 180) < dAngTol Then
                        dq = 180
                        Qtype1 = 1
                        i2 = i2 + 1
                    ElseIf Math.Abs(ang - 270) < dAngTol Then
                        dq = 270
                        Qtype1 = 1
                        i2 = i2 + 1
                    Else
                        ' Anything else stays free at its measured value; channel 0 marks it as
                        ' able to absorb accumulated error.
                        dq = ang
                        Qtype1 = 0
                        ipo = ipo + 1
                        iLast = ipiC
                    End If
                    dirs = ArcObjectHelpers.GetLineDirection(pLineSeg2)
                    dAccumC = dAccumC + dq : dAccumA = dAccumA + ang
                    patt(ipiC).Angle = dq : patt(ipiC).dist = pLineSeg2.Length
                    ' acum is the running sum of snapped minus measured angles up to this corner.
                    ' Example: 88 snapped to 90 gives 2, and a later free corner of 135 leaves it
                    ' at 2.
                    patt(ipiC).Channel = Qtype1 : patt(ipiC).acum = dAccumC - dAccumA
                    patt(ipiC).dir = dirs
                    ipiC = ipiC + 1
                Next e

                ' The closing corner joins the totals only; the ring is closed by the traverse
                ' correction, not by a pattern entry.
                ang = ET_GetInternalAnglePgSegments(pLineSeg2, segmLast, pPg1)
                dAngR = Math.Round(ang, 0)
                dAccumA = dAccumA + ang

                If dAngR = 0 Or dAngR = 90 Or dAngR = 180 Or dAngR = 270 Then
                    dq = dAngR
                    Qtype1 = 1                          ' Angles that must remain unaltered
                    ipo = ipo + 1
                    iLast = ipiC
                ElseIf ang < dAngTol Then
                    dq = 0
                    Qtype1 = 1
                    i2 = i2 + 1
                ElseIf Math.Abs(ang - 90) < dAngTol Then
                    dq = 90
                    Qtype1 = 1
                    i2 = i2 + 1
                ElseIf Math.Abs(ang - 180) < dAngTol Then
                    dq = 180
                    Qtype1 = 1
                    i2 = i2 + 1
                ElseIf Math.Abs(ang - 270) < dAngTol Then
                    dq = 270
                    Qtype1 = 1
                    i2 = i2 + 1
                Else
                    ipo = ipo + 1
                    dq = ang
                    Qtype1 = 0
                End If
                dAccumC = dAccumC + dq
            Else
                Dim iRet As MsgBoxResult = MsgBox(StringTable.GetString(20165))
                ET_SquarePolygonAngles = Nothing : Exit Function
            End If

            ' No snapped corner at all means the input is returned unchanged.
            If i2 = 0 Then
                ET_SquarePolygonAngles = pRing0 : Exit Function
            End If

            el_p1 = 5
            dRq = dAccumC - dAccumA
            pPLi = New Polyline
            pPLi.AddSegment(segmLast)
            pLineSeg1 = segmLast
            dRx = 0
            For ipiC = 0 To UBound(patt)
                Qtype1 = patt(ipiC).Channel : dAcum = patt(ipiC).acum : dirs = patt(ipiC).dir
                ' A free corner larger than the outstanding error is reduced by it, and dRx
                ' records what has been absorbed. In the example the 135 corner becomes 133 and
                ' dRx becomes 2, cancelling the 2 degrees added by the earlier snap.
                If Qtype1 = 0 Then
                    ang = patt(ipiC).Angle
                    If ang > (dAcum - dRx) Then
                        ang = ang - (dAcum - dRx)
                        dRx = dRx + (dAcum - dRx)
                    End If
                Else
                    ang = patt(ipiC).Angle
                End If
                pLineSeg2 = CogoFunctions.CreateLineFromSegment(pLineSeg1, 360 - ang, patt(ipiC).dist)
                ' If the leg built from the snapped angle turns more than dAngTol away from the
                ' original leg's direction, either way round through north, the original bearing
                ' is used instead, so a bad snap cannot swing a leg around.
                If Math.Abs(Math.IEEERemainder(dirs - ArcObjectHelpers.GetLineDirection(pLineSeg2), 360)) > dAngTol Then
                    pLineSeg2 = CogoFunctions.CreateLineByDirection(pLineSeg1.ToPoint.X, pLineSeg1.ToPoint.Y, dirs, patt(ipiC).dist)
                End If
                pPLi.AddSegment(pLineSeg2)
                pLineSeg1 = pLineSeg2 : dAccumC = dAccumC + ang
            Next

            If pPLi Is Nothing Then
                ET_SquarePolygonAngles = Nothing : Exit Function
            End If

            ' The rebuilt open traverse is adjusted by CogoFunctions.ET_CorrectCrandall before
            ' becoming the result ring.
            pPLT = CogoFunctions.ET_CorrectCrandall(pPLi)

            pSC = pPLT
            pRingo = New RingClass
            For i = 0 To pSC.SegmentCount - 1
                pLineSeg1 = pSC.Segment(i)
                pRingo.AddSegment(pLineSeg1)
            Next i
            Dim pPGnew As IGeometryCollection = New Polygon
            pPGnew.AddGeometry(pRingo)
            pTPrs = pPGnew
            pTPrs.IsKnownSimple = False
            pTPrs.Simplify()
            ' A ring that simplifies into several parts is rejected and Nothing is returned.
            If pPGnew.GeometryCount > 1 Then
                Dim iRet As MsgBoxResult = MsgBox("Square anglesAll new topoerror")
                ET_SquarePolygonAngles = Nothing
            Else
                ET_SquarePolygonAngles = pRingo
            End If
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "SQPA - loop into last loop " & CType(el_p1, String))
            ET_SquarePolygonAngles = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Measures the internal angle at the vertex where pS0 ends and pS1 continues, in degrees from
    ''' 0 to 360. It takes points 95% along each line and measures the midpoint of the chord between
    ''' them against pPg's boundary. A midpoint lying on the boundary means the two lines are
    ''' collinear, giving 180. Otherwise the side of the boundary the midpoint falls on decides
    ''' between the three-point angle and 360 minus it. The parameters are lines, so arcs must be
    ''' turned into chords first. On an exception it shows a message and returns 0.
    ''' </summary>
    Public Function ET_GetInternalAnglePgSegments(pS0 As ILine, pS1 As ILine, pPg As IPolygon) As Double

        Dim pPLx As IPolyline5
        Dim x0 As Double
        Dim x1 As Double
        Dim bIsLHS As Boolean
        Dim etV As etVertex

        Dim etVh As etVertex
        Dim etVz As etVertex
        Dim pPLy As IPolyline5
        Dim etAng3P As Double
        Dim pPLr As IPolyline4
        Dim e0 As Long

        Try
            pPLx = New Polyline
            pPLx.FromPoint = pS0.FromPoint : pPLx.ToPoint = pS0.ToPoint
            pPLy = New Polyline
            pPLy.FromPoint = pS1.FromPoint : pPLy.ToPoint = pS1.ToPoint
            Dim pP0 As IPoint = New PointClass
            Dim pP1a As IPoint = New PointClass
            ' Points near the far ends of both lines give a chord whose midpoint falls off the
            ' boundary whenever the corner actually turns.
            pPLx.QueryPoint(esriSegmentExtension.esriNoExtension, 0.95, True, pP0)
            pPLy.QueryPoint(esriSegmentExtension.esriNoExtension, 0.95, True, pP1a)
            Dim pPlZ As IPolyline5 : pPlZ = New Polyline : pPlZ.FromPoint = pP0 : pPlZ.ToPoint = pP1a
            Dim pPMidp As IPoint : pPMidp = New PointClass
            pPlZ.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pPMidp)
            Dim pTPx As ITopologicalOperator2 : pTPx = pPg
            pPLr = pTPx.Boundary
            Dim pPoWt As IPoint : pPoWt = New PointClass
            ' bIsLHS reports which side of the boundary's direction the midpoint lies on, and x1
            ' its distance from the boundary.
            pPLr.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPMidp, True, pPoWt, x0, x1, bIsLHS)

            etV = New etVertex : etVh = New etVertex : etVz = New etVertex
            etV.X = pS0.ToPoint.X : etV.Y = pS0.ToPoint.Y
            etVh.X = pS0.FromPoint.X : etVh.Y = pS0.FromPoint.Y
            etVz.X = pS1.ToPoint.X : etVz.Y = pS1.ToPoint.Y
            e0 = 5
            ' The three points are the shared vertex, the start of the first line and the end of
            ' the second; only X and Y are used.
            etAng3P = GeometryTools.ET_Angle3Points(etV, etVh, etVz)
            If x1 = 0 Then etAng3P = 180
            ' A midpoint on the left keeps the angle from GeometryTools.ET_Angle3Points; otherwise
            ' its complement to 360 is returned.
            If bIsLHS = True Then
            Else
                etAng3P = 360 - etAng3P
            End If
            Return etAng3P
        Catch ex As Exception
            Dim iRet As MsgBoxResult = MsgBox(Err.Description & vbCrLf & "In Angles")
            Return Nothing
        End Try

    End Function

End Module
End Namespace
