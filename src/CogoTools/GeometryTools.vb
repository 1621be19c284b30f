Imports System.Math
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports CytaRen

Namespace CogoTools
Partial Module GeometryTools

    ''' <summary>
    ''' Generates random points in polygon
    ''' </summary>
    ''' <param name="pPolygon">Polygon</param>
    ''' <param name="lNumberPoints">Random points number</param>
    ''' <returns>IPointCollection or Nothing</returns>
    ''' <remarks></remarks>
    Public Function ET_PolygonRandomPoints(pPolygon As IPolygon, lNumberPoints As Long) As IPointCollection

        Try

            Dim dX As Double
            Dim dY As Double

            ' Randomize seeds Rnd from the system timer, so each call gives a different set.
            Randomize()

            Dim pRo As IRelationalOperator
            pRo = pPolygon
            Dim pEnv As IEnvelope
            pEnv = pPolygon.Envelope
            Dim dXMin As Double
            dXMin = pEnv.LowerLeft.X
            Dim dYMin As Double
            dYMin = pEnv.LowerLeft.Y
            Dim dW As Double
            dW = pEnv.Width
            Dim dH As Double
            dH = pEnv.Height

            Dim sCoords As String
            Dim lisCoords As New List(Of String)

            Dim i As Long = 0

            Dim pPts As IPointCollection = New Multipoint

            ' No point can fall inside a polygon without area, so it gets none.
            If CType(pPolygon, IArea).Area = 0 Then Return pPts

            ' The loop ends only once lNumberPoints points have fallen inside the polygon, and it
            ' has no attempt limit.
            Do While i < lNumberPoints

                ' Rnd returns values in [0, 1), so samples cover the envelope. Example: XMin 100,
                ' width 50 and Rnd 0.2 give X 110. Points outside the polygon are rejected below.
                dX = dXMin + dW * Rnd()
                dY = dYMin + dH * Rnd()
                ' Coordinates formatted to 7 decimals serve as a duplicate key, so points that
                ' format alike are kept once.
                sCoords = FormatNumber(dX, 7) & " " & FormatNumber(dY, 7)

                If Not lisCoords.Contains(sCoords) Then

                    Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                    pPoint.PutCoords(dX, dY)
                    If pRo.Contains(pPoint) Then

                        pPts.AddPoint(pPoint)
                        i += 1

                        lisCoords.Add(sCoords)

                    End If

                End If

            Loop

            Return pPts

        Catch
            MsgBox(Err.Description & vbCrLf & " Error: ET_PolygonRandomPoints")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Generates random points along polyline
    ''' </summary>
    ''' <param name="pPolyline">Polyline</param>
    ''' <param name="lNumberPoints">Random points number</param>
    ''' <returns>IPointCollection or Nothing</returns>
    ''' <remarks></remarks>
    Public Function ET_RandomPointsOnPolyline(pPolyline As IPolyline, lNumberPoints As Long) As IPointCollection

        Try

            Dim dPos As Double

            Dim sPos As String
            Dim lisPos As New List(Of String)

            Dim pPts As IPointCollection = New Multipoint

            ' A count of zero or less, or an empty line, returns an empty multipoint.
            If lNumberPoints > 0 Then

                If Not pPolyline.IsEmpty Then

                    Randomize()

                    Dim dLen As Double = pPolyline.Length

                    Dim i1 As Long = 0
                    Do While i1 < lNumberPoints

                        ' dPos is a fraction of the line length because QueryPoint is called with
                        ' asRatio True. Ratios that format alike at 7 decimals are kept once.
                        dPos = Rnd()
                        sPos = FormatNumber(dPos, 7)

                        If Not lisPos.Contains(sPos) Then

                            Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
                            pPolyline.QueryPoint(0, dPos, True, pPoint)
                            pPts.AddPoint(pPoint)
                            i1 += 1
                            lisPos.Add(sPos)

                        End If

                    Loop

                End If

            End If

            Return pPts

        Catch
            MsgBox(Err.Description & vbCrLf & " Error: ET_RandomPointsOnPolyline")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Interpolates M values in non-existing path To Point M values
    ''' </summary>
    ''' <param name="pPoly">Polyline</param>
    ''' <returns>IPolycurve</returns>
    ''' <remarks></remarks>
    Public Function ET_InterpolateMs(pPoly As IPolycurve) As IPolycurve

        Try

            Dim pGC As IGeometryCollection
            pGC = pPoly

            For i = 0 To pGC.GeometryCount - 1

                Dim pPath As IPath
                pPath = pGC.Geometry(i)

                Dim dMsumF As Double

                If WKSPointZ_IsEmpty(pPath.FromPoint) = False Then
                    dMsumF = pPath.FromPoint.M
                Else
                    ' A path with an empty start or end point stops the run and returns pPoly.
                    Return pPoly
                End If

                Dim dMsumT As Double

                If WKSPointZ_IsEmpty(pPath.ToPoint) = False Then
                    dMsumT = pPath.ToPoint.M
                Else
                    Return pPoly
                End If

                Dim pPC As IPointCollection = pPath

                For j = 0 To pPC.PointCount - 1

                    Dim pPoint As IPoint
                    pPoint = pPC.Point(j)

                    If WKSPointZ_IsEmpty(pPoint) = False Then

                        Dim dRatio As Double
                        ' The ratio is taken along this path alone, as its start and end M are.
                        dRatio = GeometryBuilder.ET_GetFraction(pPath, pPoint, 0, True)
                        Dim dM As Double
                        ' M is interpolated linearly between the path's start M and end M by the
                        ' point's ratio. Example: start M 10, end M 30 and ratio 0.25 give 15.
                        dM = dMsumF + (dMsumT - dMsumF) * dRatio
                        pPoint.M = dM
                        pPC.UpdatePoint(j, pPoint)

                    End If

                Next

            Next

            pGC.GeometriesChanged()

            Return pGC

        Catch
            ' Any error returns the input unchanged.
            Return pPoly
        End Try

    End Function

    ''' <summary>
    ''' Returns point located at given ratio(distance) along polyline
    ''' </summary>
    ''' <param name="pPolyline">Input line</param>
    ''' <param name="dDistance">Ratio or distance</param>
    ''' <param name="bAsRatio">Ratio if True, else distance</param>
    ''' <returns>IPoint or Nothing</returns>
    ''' <remarks></remarks>
    Public Function ET_PointAtPosition(pPolyline As IPolyline, dDistance As Double, bAsRatio As Boolean) As IPoint

        Try

            Dim pCurve As ICurve
            pCurve = pPolyline

            Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point

            ' Extension 0 is esriNoExtension. When bAsRatio is True, dDistance is a fraction of
            ' the length.
            pCurve.QueryPoint(0, dDistance, bAsRatio, pPoint)

            Return pPoint

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns angle between 2 points
    ''' </summary>
    ''' <param name="p0">From point</param>
    ''' <param name="P1">To point</param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Function ET_GetAngle2(p0 As IPoint, P1 As IPoint) As Double

        Try

            Dim dAngle As Double
            Dim dAzimuth As Double

            Dim dGrad As Double
            ' dGrad is pi, used to turn radians into degrees.
            dGrad = 4 * Atan(1)

            Dim x As Double
            x = P1.X - p0.X

            Dim y As Double
            y = P1.Y - p0.Y

            If x * y > 0 Then

                dAngle = Atan(Abs(y / x)) * (180 / dGrad)

                If y > 0 Then
                    dAzimuth = 90 - dAngle
                Else
                    dAzimuth = 90 - dAngle + 180
                End If

            ElseIf x * y < 0 Then

                dAngle = Atan(Abs(y / x)) * (180 / dGrad)

                If y > 0 Then
                    dAzimuth = dAngle + 270
                Else
                    dAzimuth = dAngle + 90
                End If

            ElseIf x = 0 Then

                dAngle = 0

                ' Identical points land here with y = 0, giving azimuth 180 and a result of -90.
                If y > 0 Then
                    dAzimuth = dAngle
                Else
                    dAzimuth = dAngle + 180
                End If

            ElseIf y = 0 Then

                dAngle = 0
                If x > 0 Then
                    dAzimuth = dAngle + 90
                Else
                    dAzimuth = dAngle + 270
                End If

            End If

            ' dAzimuth runs clockwise from north in [0, 360), so 90 minus it is the angle
            ' counterclockwise from east, in (-270, 90]. Example: x = -1, y = 1 gives dAngle 45,
            ' azimuth 315 and a result of -225, the same direction as 135.
            Return 90 - dAzimuth

        Catch
            Return Nothing
        End Try

    End Function

    Public Function ET_ReorderSegInsertVertex(pPg As IPolygon) As IPolygon

        Try

            Dim t As Integer 'Max segment AS Integer
            Dim dL As Double 'Length of segment
            Dim dLM As Double 'Max Length of segment

            Dim pTOp As ESRI.ArcGIS.Geometry.ITopologicalOperator2
            pTOp = pPg
            ' Simplify also changes the caller's polygon, since pTOp refers to the same object.
            pTOp.IsKnownSimple = False
            pTOp.Simplify()

            Dim pGCOld As IGeometryCollection
            pGCOld = pPg

            Dim pGC As IGeometryCollection = New Polygon
            Dim pPtColl As IPointCollection
            Dim pSegC As ISegmentCollection
            Dim pSegNew As ISegment
            Dim pPnt As IPoint
            Dim pRing As IRing

            For i = 0 To pGCOld.GeometryCount - 1

                pPtColl = New ESRI.ArcGIS.Geometry.Ring
                pSegC = pGCOld.Geometry(i)

                dLM = 0

                For j = 0 To pSegC.SegmentCount - 1

                    pSegNew = pSegC.Segment(j)
                    dL = pSegNew.Length

                    ' Strict > keeps the first of equally long segments.
                    If dL > dLM Then
                        dLM = dL
                        t = j
                    End If

                Next

                Dim pRingC As ISegmentCollection
                pRingC = New ESRI.ArcGIS.Geometry.Ring
                Dim bFound As Boolean
                bFound = False

                For j = 0 To pSegC.SegmentCount - 1

                    pSegNew = pSegC.Segment(j)

                    If j = t Then

                        bFound = True
                        pPnt = New ESRI.ArcGIS.Geometry.Point
                        ' The ring is rebuilt to start at the midpoint of its longest segment. The
                        ' order is the midpoint, that segment's end, the segments after it, then
                        ' the segments before it, back to its start. Close returns to the
                        ' midpoint. Example: (0,0)-(10,0)-(10,2)-(0,2) becomes
                        ' (5,0)-(10,0)-(10,2)-(0,2)-(0,0)-(5,0).
                        pSegNew.QueryPoint(0, 0.5, True, pPnt)
                        pPtColl.AddPoint(pPnt)
                        pPtColl.AddPoint(pSegNew.ToPoint)

                        Continue For

                    Else

                        If bFound Then
                            pPtColl.AddPoint(pSegNew.ToPoint)
                        Else
                            ' Segments before the longest one are held back so they can be
                            ' appended after the wrap.
                            pRingC.AddSegment(pSegNew)
                        End If

                    End If

                Next

                If pRingC.SegmentCount > 0 Then
                    For j = 0 To pRingC.SegmentCount - 1
                        pSegNew = pRingC.Segment(j)
                        pPtColl.AddPoint(pSegNew.ToPoint)
                    Next
                End If

                pRing = pPtColl
                pRing.Close()

                pGC.AddGeometry(pRing)

            Next

            Dim pNewPg As IPolygon
            pNewPg = pGC

            pTOp = pNewPg
            ' SimplifyPreserveFromTo keeps each ring's start at the inserted midpoint.
            pNewPg.SimplifyPreserveFromTo()

            Return pNewPg

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Bezier Interpolation
    ''' </summary>
    ''' <param name="Pi">Points</param>
    ''' <param name="Pc">Interpolated points</param>
    ''' <remarks></remarks>
    Public Sub ET_Bezier(ByVal Pi() As ETPoint, ByRef Pc() As ETPoint)

        ' Pc must be sized by the caller, and its upper bound sets the sample count. Errors are
        ' swallowed, which can leave Pc partly filled.
        Try

            Dim lastpi As Integer
            lastpi = UBound(Pi)

            Dim lastpc As Integer
            lastpc = UBound(Pc)

            Pc(0) = New ETPoint(Pi(0).X, Pi(0).Y)

            Dim mu, munext, muk, munk, blend, dFactor As Double
            Dim k As Integer

            ' Only inner samples are computed, so mu stays strictly between 0 and 1 and dividing
            ' munk by munext never divides by zero. The first and last outputs are pinned to the
            ' first and last inputs.
            For k = 1 To lastpc - 1

                mu = k / lastpc
                muk = 1
                munext = 1 - mu
                munk = munext ^ lastpi
                Pc(k) = New ETPoint(0, 0)
                blend = 1

                For i As Integer = 0 To lastpi

                    ' blend is the binomial coefficient C(lastpi, i), muk is mu^i and munk is (1 -
                    ' mu)^(lastpi - i), so each input point gets its Bernstein weight. Example:
                    ' three points at mu 0.5 get weights 0.25, 0.5 and 0.25.
                    dFactor = blend * muk * munk
                    Pc(k) = New ETPoint(Pc(k).X + Pi(i).X * dFactor, Pc(k).Y + Pi(i).Y * dFactor)
                    muk *= mu
                    munk /= munext
                    blend = blend * (lastpi - i) / (i + 1)

                    If i = lastpi Then
                        dFactor = blend * muk * munk
                        Pc(k) = New ETPoint(Pc(k).X + Pi(i).X * dFactor, Pc(k).Y + Pi(i).Y * dFactor)
                        muk *= mu
                        munk /= munext
                    End If

                Next

            Next

            Pc(lastpc) = New ETPoint(Pi(lastpi).X, Pi(lastpi).Y)

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Basis Spline
    ''' </summary>
    ''' <param name="in1">Input Points</param>
    ''' <param name="degF">Base Degree</param>
    ''' <param name="out1">Output Curve</param>
    ''' <remarks></remarks>
    Public Sub ET_B_Spline(ByVal in1() As ETPoint, ByVal degF As Integer, ByRef out1() As ETPoint)

        Try

            Dim lastpi As Integer
            lastpi = UBound(in1)

            Dim lastpc As Integer
            lastpc = UBound(out1)

            Dim epsilon, u, uc As Double
            Dim k, x2, x3, degF2 As Integer
            Dim f() As Double

            epsilon = 10 ^ (-7)
            degF2 = degF
            x2 = lastpi
            x3 = lastpi - degF + 2
            ' The end outputs are pinned to the first and last input points.
            out1(0) = in1(0)

            For k = 1 To lastpc - 1

                uc = k / lastpc
                ' u maps the sample ratio onto a parameter range of x3 = lastpi - degF + 2.
                ' Example: six points and degree 3 give x3 = 4, so uc 0.5 gives u 2.
                u = uc * x3

                If Abs(u - (x2 + degF2 - 2)) <= epsilon Then
                    out1(k) = in1(lastpi)
                    Continue For
                End If

                f = ET_FuncBs(x2, u, degF2)
                out1(k) = New ETPoint(0, 0)

                For j As Integer = 0 To x2
                    out1(k) = New ETPoint(out1(k).X + f(j) * in1(j).X, out1(k).Y + f(j) * in1(j).Y)
                Next

            Next

            out1(lastpc) = in1(x2)

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Tension Spline
    ''' </summary>
    ''' <param name="Pi">Input Points</param>
    ''' <param name="VZ">Tension Value</param>
    ''' <param name="Pc">Output Curve</param>
    ''' <remarks></remarks>
    Public Sub ET_T_Spline(ByVal Pi() As ETPoint, ByVal VZ As Integer, ByRef Pc() As ETPoint)

        Try

            Dim lastpi As Integer
            lastpi = UBound(Pi)

            Dim lastpc As Integer
            lastpc = UBound(Pc)

            Dim mu, muk, d, d1, d2, sinhy As Double
            Dim k, t As Integer

            Dim fz As Double = VZ
            Dim difp() As ETPoint
            difp = ET_DiffPt(Pi, lastpi + 1, fz)
            Pc(0) = Pi(0)
            Dim Lp_1 As Double
            ' Input points are taken as evenly spaced on [0, 1], 1/lastpi apart.
            Lp_1 = 1 / lastpi
            sinhy = Sinh(fz * Lp_1)
            ' VZ must be nonzero, because 0 makes fz2 infinite and sinhy 0.
            Dim fz2 As Double = 1 / fz / fz

            For k = 1 To lastpc - 1

                mu = k / lastpc
                ' t is the 1-based interval of the evenly spaced input parameter that holds mu,
                ' capped at lastpi. d and muk are the distances from mu to that interval's ends.
                t = Int(mu * lastpi) + 1
                If t > lastpi Then
                    t = lastpi
                End If

                d1 = (t - 1) / lastpi
                d2 = t / lastpi
                d = d2 - mu
                muk = mu - d1

                Dim pt As New ETPoint
                pt.X = difp(t - 1).X * fz2 * Sinh(fz * d) / sinhy + (Pi(t - 1).X - difp(t - 1).X * fz2) * d / Lp_1
                pt.X = pt.X + difp(t).X * fz2 * Sinh(fz * muk) / sinhy + (Pi(t).X - difp(t).X * fz2) * muk / Lp_1
                pt.Y = difp(t - 1).Y * fz2 * Sinh(fz * d) / sinhy + (Pi(t - 1).Y - difp(t - 1).Y * fz2) * d / Lp_1
                pt.Y = pt.Y + difp(t).Y * fz2 * Sinh(fz * muk) / sinhy + (Pi(t).Y - difp(t).Y * fz2) * muk / Lp_1

                Pc(k) = pt

            Next

            Pc(lastpc) = Pi(lastpi)

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Tri-diagonal physical spline
    ''' </summary>
    ''' <param name="a">Base System</param>
    ''' <param name="b">Base System</param>
    ''' <param name="c">Base System</param>
    ''' <param name="ff">Base System</param>
    ''' <param name="s">Output Spline</param>
    ''' <param name="NPI_2">Spline Points Number</param>
    ''' <remarks></remarks>
    Public Sub ET_TriDiag(a() As Double, b() As Double, c() As Double, ff() As ETPoint, ByRef s() As ETPoint, NPI_2 As Integer)

        Dim hx As Double
        Dim m As Integer = NPI_2
        Dim x(m) As Double

        Try

            ' This solves the tridiagonal system on 1-based arrays from 1 to NPI_2, with X and Y
            ' solved together. a lies below the diagonal, b on it, c above it, and ff is the right
            ' side. Index 0 is not used.
            If (b(1) = 0) Then
                Exit Sub
            End If

            hx = b(1)
            s(1) = New ETPoint(ff(1).X / hx, ff(1).Y / hx)

            For i As Integer = 2 To m
                x(i) = c(i - 1) / hx
                hx = b(i) - a(i) * x(i)
                ' A zero pivot stops the solve and leaves s partly filled.
                If (hx = 0) Then
                    Exit Sub
                End If
                s(i) = New ETPoint((ff(i).X - a(i) * s(i - 1).X) / hx, (ff(i).Y - a(i) * s(i - 1).Y) / hx)
            Next

            ' Back substitution uses the factors x stored in the forward sweep.
            For i As Integer = m - 1 To 1 Step -1
                s(i).X = s(i).X - x(i + 1) * s(i + 1).X
                s(i).Y = s(i).Y - x(i + 1) * s(i + 1).Y
            Next

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Checks if Point in Polygon Hole
    ''' </summary>
    ''' <param name="pPoint">Point</param>
    ''' <param name="pPolygon">Polygon</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ET_PointInHole(pPoint As IPoint, pPolygon As IPolygon2) As Boolean

        Try

            Dim pGC As IGeometryCollection
            pGC = pPolygon

            ' A polygon with one ring has no hole.
            If pGC.GeometryCount = 1 Then Return False

            For i = 0 To pGC.GeometryCount - 1

                ' Only the inner rings are holes.
                If CType(pGC.Geometry(i), IRing).IsExterior Then Continue For
                Dim pGCN As IGeometryCollection = New Polygon
                pGCN.AddGeometry(pGC.Geometry(i))
                Dim pRO As IRelationalOperator
                pRO = pGCN

                If pRO.Contains(pPoint) Then
                    Return True
                End If

            Next

            Return False

        Catch
            Return False
        End Try

    End Function

    Public Function ET_LineDirDist(pPoint As IPoint, dAngle As Double, dDist As Double) As ILine

        Try

            Dim dGrad As Double = 4 * Atan(1)
            Dim pCP As IConstructPoint = New ESRI.ArcGIS.Geometry.Point
            ' This converts degrees to radians. ConstructAngleDistance measures the angle
            ' counterclockwise from the positive X axis. Example: 90 and distance 10 from (0,0)
            ' end at (0,10).
            Dim dAngleR As Double = dAngle * 2 * dGrad / 360
            pCP.ConstructAngleDistance(pPoint, dAngleR, dDist)
            Dim pL As ILine = New ESRI.ArcGIS.Geometry.Line
            pL.PutCoords(pPoint, pCP)
            Return pL

        Catch Ex As Exception

            Dim iResult = MsgBox(Err.Description)
            Return Nothing

        End Try

    End Function

    Public Function ETArc2PR(pStart As IPoint, pEnd As IPoint, dR As Double, bMinor As Boolean) As ICircularArc

        Try

            Dim pCCA As IConstructCircularArc
            pCCA = New CircularArc
            Dim pCA As ICircularArc
            pCA = pCCA
            ' True builds the arc counterclockwise from pStart to pEnd, and bMinor picks the
            ' shorter of the two arcs with radius dR.
            pCCA.ConstructEndPointsRadius(pStart, pEnd, True, dR, bMinor)
            Return pCA

        Catch Ex As Exception

            Dim iResult = MsgBox(Err.Description)
            Return Nothing

        End Try

    End Function

    Public Function ET_RemoveSegments(pSegColl As ISegmentCollection, pEnv As IEnvelope, sType As String) As ISegmentCollection

        Dim iCpt As Integer 'iCpt Geometry/Segments
        Dim pPtOld As IPoint 'Old Point
        Dim pPtNew As IPoint = Nothing 'Starting point
        Dim pLine As ILine 'GeoLine
        Dim pSegCollNew As ISegmentCollection 'Segments Collection New
        Dim pSeg As ISegment 'Segment
        Dim pSegColl1 As ISegmentCollection 'Segments Collection
        Dim pPt As IPoint
        Dim pPtTi As IPoint 'Point to
        Dim pIsM As IMAware
        Dim pIsZ As IZAware
        Dim bIsM, bIsZ As Boolean

        Dim bRemoved As Boolean = False 'Removed Geometry

        Try

            pIsZ = pSegColl
            pIsM = pSegColl

            bIsZ = pIsZ.ZAware
            bIsM = pIsM.MAware

            If sType = "Ring" Then
                pSegCollNew = New Ring
            Else
                pSegCollNew = New ESRI.ArcGIS.Geometry.Path
            End If

            ' The output keeps the Z and M awareness of the input.
            pIsZ = pSegCollNew
            pIsM = pSegCollNew
            pIsZ.ZAware = bIsZ
            pIsM.MAware = bIsM

            Dim pRO As IRelationalOperator
            pRO = pEnv

            For iCpt = 0 To pSegColl.SegmentCount - 1

                pSeg = pSegColl.Segment(iCpt)
                pSegColl1 = New Polyline
                pSegColl1.AddSegment(pSeg)

                ' A segment lying wholly inside the envelope is dropped.
                If pRO.Contains(pSegColl1) Then
                    Continue For
                End If

                ' Segments that cross the envelope with both ends outside fall through and are
                ' kept unchanged.
                If Not pRO.Disjoint(pSegColl1) Then

                    pPtOld = pSeg.FromPoint
                    pPt = pSeg.ToPoint

                    ' A segment with both ends inside that is not wholly contained, such as a
                    ' curve bulging out, is dropped as well.
                    If pRO.Contains(pPtOld) And pRO.Contains(pPt) Then

                        Continue For

                    ElseIf pRO.Contains(pPt) Then

                        ' Entering or leaving the envelope toggles bRemoved. The first crossing
                        ' stores its outside end in pPtNew, and the matching crossing joins that
                        ' point to its own outside end with one straight Line, which replaces
                        ' everything inside the envelope.
                        If bRemoved = True Then

                            pPtTi = pPtOld
                            pLine = New ESRI.ArcGIS.Geometry.Line
                            pLine.PutCoords(pPtNew, pPtTi)

                            ' When a ring re-enters on its last segment, the bridge is reversed.
                            ' It then runs from that segment's start to the exit point found
                            ' first, closing around the ring's start.
                            If sType = "Ring" Then

                                If iCpt = pSegColl.SegmentCount - 1 Then
                                    pLine.PutCoords(pPtTi, pPtNew)
                                End If

                            End If

                            ' A zero-length bridge, where both crossings share an outside point,
                            ' is skipped.
                            If pLine.Length > 0 Then
                                pSegCollNew.AddSegment(pLine)
                            End If

                            bRemoved = False

                        Else
                            pPtNew = pPtOld
                            bRemoved = True
                        End If

                        Continue For

                    ElseIf pRO.Contains(pPtOld) Then

                        If bRemoved = True Then
                            pPtTi = pPt
                            pLine = New ESRI.ArcGIS.Geometry.Line
                            pLine.PutCoords(pPtNew, pPtTi)
                            If pLine.Length > 0 Then
                                pSegCollNew.AddSegment(pLine)
                            End If
                            bRemoved = False
                        Else
                            pPtNew = pPt
                            bRemoved = True
                        End If

                        Continue For

                    End If

                End If

                pSegCollNew.AddSegment(pSeg)

            Next

            Return pSegCollNew

        Catch Ex As Exception

            Dim iResult = MsgBox(Err.Description)
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns angle between 3 points
    ''' </summary>
    ''' <param name="P1">Pi-1 point</param>
    ''' <param name="P2">Pi point</param>
    ''' <param name="P3">Pi+ point</param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Function ET_Angle3Points(P1 As CytaRen.etVertex, P2 As CytaRen.etVertex, P3 As CytaRen.etVertex) As Double

        Try

            Dim dAngle As Double
            Dim dAng As Double
            Dim dGrad As Double = 4 * Atan(1)
            Dim dRText As Double = 200 / dGrad
            Dim dd1 As Double
            Dim a As Double
            Dim c As Double
            Dim d2 As Double
            Dim ai As Double
            Dim bi As Double
            Dim ci As Double
            Dim di As Double

            dd1 = ET_Dist1(P1.X, P1.Y, P2.X, P2.Y)
            d2 = ET_Dist1(P1.X, P1.Y, P3.X, P3.Y)
            a = ET_Dist1(P2.X, P2.Y, P3.X, P3.Y)
            ' When any two points coincide the three-point angle is undefined, so the direction
            ' from P1 to P2 is used instead, from the coordinates copied here.
            If a = 0 Or dd1 = 0 Or d2 = 0 Then
                bi = P1.X
                ci = P1.Y
                ai = P2.X
                di = P2.Y
                GoTo Ber
            End If
            c = (a + dd1 + d2) * 0.5
            ' c equals a only when dd1 + d2 = a, that is when P1 lies on the segment from P2 to
            ' P3, a straight angle.
            If c = a Then
                ET_Angle3Points = 180
                Exit Function
            End If
            ' A side longer than the half perimeter breaks the triangle inequality, which only
            ' rounding can cause, and 0 is returned.
            If c < d2 Or c < a Or c < dd1 Then
                ET_Angle3Points = 0
                Exit Function
            End If

            ' The half-angle form of Heron's rule gives the angle at P1, which is opposite side a,
            ' in radians. dRText turns it into grads and Gra2Deg turns that into degrees. Example:
            ' P1 (0,0), P2 (1,0), P3 (0,1) give c of about 1.707 and atan(1) = pi/4, so 100 grads
            ' and 90 degrees.
            dAng = 2 * (Atan(((c - dd1) * (c - d2) / c / (c - a)) ^ 0.5)) * dRText
            dAngle = Gra2Deg(dAng)

' bi, ci, ai and di are set only in the coincident-point branch above. Otherwise all four are 0,
' so no case below changes dAngle.
Ber:
            If bi = ai Then
                If ci > di Then
                    dAngle = 270
                ElseIf ci < di Then
                    dAngle = 90
                End If
            Else
                If ci = di Then
                    If bi > ai Then
                        dAngle = 180
                    ElseIf bi < ai Then
                        dAngle = 0
                    End If
                Else
                    If bi > ai And ci < di Then
                        dAngle = 90 - dAngle + 90
                    ElseIf bi > ai And ci > di Then
                        dAngle = dAngle + 180
                    ElseIf bi < ai And ci > di Then
                        dAngle = 90 - dAngle + (270)
                    End If
                End If
            End If
            ET_Angle3Points = dAngle

        Catch
            MsgBox(Err.Description & vbCrLf & " Error: ET_Angle3Points")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Converts grad to degree
    ''' </summary>
    ''' <param name="dAng">Grad</param>
    ''' <returns>Double or Zero</returns>
    ''' <remarks></remarks>
    Public Function Gra2Deg(ByVal dAng As Double) As Double

        If dAng <> 0 Then
            ' 200 grads equal 180 degrees, so 100 grads give 90.
            Return dAng / (200 / 180)
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Calculates 2-Point distance
    ''' </summary>
    ''' <param name="x1">From point X</param>
    ''' <param name="y1">From point Y</param>
    ''' <param name="x2">To point X</param>
    ''' <param name="y2">To point Y</param>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Public Function ET_Dist1(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double

        Return Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)

    End Function


    Public Function ET_PolygonsFromPolygonRings(pPolygon As IPolygon) As IGeometryCollection

        ET_PolygonsFromPolygonRings = Nothing

        Dim i As Integer

        Try

            Dim pZ As IZAware
            pZ = pPolygon
            Dim bZ As Boolean = pZ.ZAware

            Dim pGC As IGeometryCollection
            pGC = pPolygon

            Dim pGCBag As IGeometryCollection
            pGCBag = pGC

            If Not pGCBag Is Nothing Then

                If pGC.GeometryCount > 0 Then

                    ' The bag is created only for a polygon with rings, so an empty polygon
                    ' returns Nothing.
                    ET_PolygonsFromPolygonRings = New GeometryBag

                    For i = 0 To pGC.GeometryCount - 1

                        If pGC.Geometry(i).GeometryType = esriGeometryType.esriGeometryRing Then

                            Dim pGCnew As IGeometryCollection
                            pGCnew = New Polygon
                            ' Each ring becomes its own polygon, so inner rings come out as
                            ' separate polygons, not as holes of their outer ring.
                            pGCnew.AddGeometry(pGC.Geometry(i))
                            ET_PolygonsFromPolygonRings.AddGeometry(pGCnew)

                        End If

                    Next

                End If

            End If

        Catch
            Return Nothing
        End Try

    End Function

    Public Function ET_PgCompString(pPolygon As IPolygon) As String

        Dim sVal As String

        Try

            Dim pArea As IArea = pPolygon
            Dim pPt As IPoint = pArea.Centroid
            Dim sPgArea As String = FormatNumber(pArea.Area, 10)
            Dim sPgPerim As String = FormatNumber(pPolygon.Length, 10)
            ' This joins the centroid, area and perimeter at 10 decimals, separated by spaces.
            ' FormatNumber follows the current regional settings, so strings match only when built
            ' under the same settings.
            sVal = FormatNumber(pPt.X, 10) & " " & FormatNumber(pPt.Y, 10) & " " & sPgArea & " " & sPgPerim
            Return sVal

        Catch
            ' Errors return an empty string.
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' A regular polygon of iSides sides around pPoint, its first vertex dAngle degrees
    ''' counter-clockwise from east of the centre. dSize is the distance from the centre to a vertex
    ''' (the size type named by 17764, and any type this build does not know, the stored default
    ''' among them), the distance from the centre to the middle of a side (17773) or the length of a
    ''' side (17792). Example: 4 sides of size 10 at angle 45 give a square with corners (+-7.07,
    ''' +-7.07) around the centre, 14.14 wide. Nothing for fewer than 3 sides, a size not above 0 or
    ''' an empty point.
    ''' </summary>
    Public Function ETCreateRegularPolygon(pPoint As IPoint, iSides As Integer, dSize As Double, sSizeType As String, dAngle As Double) As IPolygon

        Try

            If pPoint Is Nothing Then Return Nothing
            If pPoint.IsEmpty Or iSides < 3 Or dSize <= 0 Then Return Nothing

            Dim dRadius As Double
            ' The default size type is tested first, so an empty (hidden) name takes it.
            Select Case LCase(sSizeType)
                Case StringTable.GetString(17764)
                    dRadius = dSize
                Case StringTable.GetString(17773)
                    dRadius = dSize / Cos(PI / iSides)
                Case StringTable.GetString(17792)
                    dRadius = dSize / (2 * Sin(PI / iSides))
                Case Else
                    dRadius = dSize
            End Select

            Dim pPC As IPointCollection = New ESRI.ArcGIS.Geometry.Ring
            Dim dA0 As Double = dAngle * PI / 180
            ' The vertices run clockwise, as an outer ring does.
            For i As Integer = 0 To iSides - 1
                Dim dA As Double = dA0 - i * 2 * PI / iSides
                Dim pVertex As IPoint = New ESRI.ArcGIS.Geometry.Point
                pVertex.PutCoords(pPoint.X + dRadius * Cos(dA), pPoint.Y + dRadius * Sin(dA))
                pPC.AddPoint(pVertex)
            Next

            Dim pRing As IRing = pPC
            pRing.Close()

            Dim pGC As IGeometryCollection = New Polygon
            pGC.AddGeometry(pRing)
            Dim pPolygon As IPolygon = pGC
            pPolygon.SpatialReference = pPoint.SpatialReference
            Return pPolygon

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' A dWidth by dHeight rectangle placed at pPoint by the insertion point sInsertion and turned by
    ''' dAngle degrees counter-clockwise about pPoint. pPoint is the centre (83945, and any insertion
    ''' this build does not know, the stored default among them), the lower left corner (17914), the
    ''' upper left corner (17919), the lower right corner (17924) or the upper right corner (17909)
    ''' of the unturned rectangle. Example: 10 by 4 centred on (0, 0) at angle 0 gives (-5,-2) to
    ''' (5, 2). Nothing for a width not above 0, a negative height or an empty point.
    ''' </summary>
    Public Function ETCreateRectangle(pPoint As IPoint, dWidth As Double, dHeight As Double, sInsertion As String, dAngle As Double) As IPolygon

        Try

            If pPoint Is Nothing Then Return Nothing
            If pPoint.IsEmpty Or dWidth <= 0 Or dHeight < 0 Then Return Nothing

            ' The lower left corner relative to pPoint before the turn. The default insertion is
            ' tested first, so an empty (hidden) name takes it.
            Dim dX0 As Double
            Dim dY0 As Double
            Select Case UCase(sInsertion)
                Case StringTable.GetString(83945)
                    dX0 = -dWidth / 2 : dY0 = -dHeight / 2
                Case StringTable.GetString(17914)
                    dX0 = 0 : dY0 = 0
                Case StringTable.GetString(17919)
                    dX0 = 0 : dY0 = -dHeight
                Case StringTable.GetString(17924)
                    dX0 = -dWidth : dY0 = 0
                Case StringTable.GetString(17909)
                    dX0 = -dWidth : dY0 = -dHeight
                Case Else
                    dX0 = -dWidth / 2 : dY0 = -dHeight / 2
            End Select

            Dim dA As Double = dAngle * PI / 180
            Dim dCos As Double = Cos(dA)
            Dim dSin As Double = Sin(dA)
            ' Corners clockwise from the lower left: lower left, upper left, upper right, lower
            ' right.
            Dim dXs() As Double = {dX0, dX0, dX0 + dWidth, dX0 + dWidth}
            Dim dYs() As Double = {dY0, dY0 + dHeight, dY0 + dHeight, dY0}

            Dim pPC As IPointCollection = New ESRI.ArcGIS.Geometry.Ring
            For i As Integer = 0 To 3
                Dim pCorner As IPoint = New ESRI.ArcGIS.Geometry.Point
                pCorner.PutCoords(pPoint.X + dXs(i) * dCos - dYs(i) * dSin, pPoint.Y + dXs(i) * dSin + dYs(i) * dCos)
                pPC.AddPoint(pCorner)
            Next

            Dim pRing As IRing = pPC
            pRing.Close()

            Dim pGC As IGeometryCollection = New Polygon
            pGC.AddGeometry(pRing)
            Dim pPolygon As IPolygon = pGC
            pPolygon.SpatialReference = pPoint.SpatialReference
            Return pPolygon

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The centre of the envelope, in its spatial reference: the point a preview shape is built
    ''' around before it is moved to the cursor. Nothing for a missing or empty envelope.
    ''' </summary>
    Public Function getCenterPoint(pEnvelope As IEnvelope) As IPoint

        Try

            If pEnvelope Is Nothing Then Return Nothing
            If pEnvelope.IsEmpty Then Return Nothing

            Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords((pEnvelope.XMin + pEnvelope.XMax) / 2, (pEnvelope.YMin + pEnvelope.YMax) / 2)
            pPoint.SpatialReference = pEnvelope.SpatialReference
            Return pPoint

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The upper left corner of the envelope (XMin, YMax), in its spatial reference. Nothing for a
    ''' missing or empty envelope.
    ''' </summary>
    Public Function ETGetLeftUpperCornerFromEnvelop(pEnvelope As IEnvelope) As IPoint

        Try

            If pEnvelope Is Nothing Then Return Nothing
            If pEnvelope.IsEmpty Then Return Nothing

            Dim pPoint As IPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.PutCoords(pEnvelope.XMin, pEnvelope.YMax)
            pPoint.SpatialReference = pEnvelope.SpatialReference
            Return pPoint

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' True when any segment of the polyline is a circular arc.
    ''' </summary>
    Public Function ET_HasCircularArcs(pPolyline As IPolyline4) As Boolean

        Try

            Dim pSC As ISegmentCollection = pPolyline
            For i As Integer = 0 To pSC.SegmentCount - 1
                If TypeOf pSC.Segment(i) Is ICircularArc Then Return True
            Next
            Return False

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The curve with each closed part restarted at the middle of its longest segment, so that a
    ''' smoothing run does not start and end on a corner (ET_ReorderSegInsertVertex does the same for
    ''' the rings of a polygon). Open parts are kept as they are. Example: the closed part
    ''' (0,0)-(10,0)-(10,2)-(0,2)-(0,0) becomes (5,0)-(10,0)-(10,2)-(0,2)-(0,0)-(5,0). The spatial
    ''' reference and the Z and M awareness are kept. Any error returns the input unchanged.
    ''' </summary>
    Public Function ET_CloseOutCrv3(pCurve As IPolycurve2) As IPolycurve2

        Try

            Dim pGCOld As IGeometryCollection = pCurve
            Dim pOut As IGeometryCollection = New Polyline
            CType(pOut, IZAware).ZAware = CType(pCurve, IZAware).ZAware
            CType(pOut, IMAware).MAware = CType(pCurve, IMAware).MAware

            For i As Integer = 0 To pGCOld.GeometryCount - 1

                Dim pPath As IPath = pGCOld.Geometry(i)
                Dim pSC As ISegmentCollection = pPath
                Dim pPart As ISegmentCollection = New ESRI.ArcGIS.Geometry.Path

                If pPath.IsClosed And pSC.SegmentCount > 1 Then

                    Dim t As Integer = 0
                    Dim dLM As Double = 0
                    For j As Integer = 0 To pSC.SegmentCount - 1
                        ' Strict > keeps the first of equally long segments.
                        If pSC.Segment(j).Length > dLM Then
                            dLM = pSC.Segment(j).Length
                            t = j
                        End If
                    Next

                    ' The longest segment is split at its middle: its second half starts the part,
                    ' the segments after it and those before it follow, and its first half ends it.
                    Dim pFirstHalf As ICurve = Nothing
                    Dim pSecondHalf As ICurve = Nothing
                    pSC.Segment(t).GetSubcurve(0, 0.5, True, pFirstHalf)
                    pSC.Segment(t).GetSubcurve(0.5, 1, True, pSecondHalf)

                    pPart.AddSegment(CType(pSecondHalf, ISegment))
                    For j As Integer = t + 1 To pSC.SegmentCount - 1
                        pPart.AddSegment(pSC.Segment(j))
                    Next
                    For j As Integer = 0 To t - 1
                        pPart.AddSegment(pSC.Segment(j))
                    Next
                    pPart.AddSegment(CType(pFirstHalf, ISegment))

                Else
                    pPart.AddSegmentCollection(pSC)
                End If

                pOut.AddGeometry(CType(pPart, IGeometry))

            Next

            Dim pResult As IPolycurve2 = pOut
            pResult.SpatialReference = pCurve.SpatialReference
            Return pResult

        Catch
            Return pCurve
        End Try

    End Function

    ''' <summary>
    ''' A polygon with one ring per part of the polyline, each closed back to its start, simplified
    ''' (rings oriented, self-crossings repaired), in the polyline's spatial reference. Nothing when
    ''' nothing with an area is left.
    ''' </summary>
    Public Function ET_MakeValidPolygon(pPolyline As IPolyline) As IGeometry

        Try

            If pPolyline Is Nothing Then Return Nothing
            If pPolyline.IsEmpty Then Return Nothing

            Dim pGCIn As IGeometryCollection = pPolyline
            Dim pGC As IGeometryCollection = New Polygon
            CType(pGC, IZAware).ZAware = CType(pPolyline, IZAware).ZAware
            CType(pGC, IMAware).MAware = CType(pPolyline, IMAware).MAware

            For i As Integer = 0 To pGCIn.GeometryCount - 1
                Dim pRing As ISegmentCollection = New ESRI.ArcGIS.Geometry.Ring
                pRing.AddSegmentCollection(CType(pGCIn.Geometry(i), ISegmentCollection))
                CType(pRing, IRing).Close()
                pGC.AddGeometry(CType(pRing, IGeometry))
            Next

            Dim pPolygon As IPolygon = pGC
            pPolygon.SpatialReference = pPolyline.SpatialReference
            Dim pTopo As ITopologicalOperator = pPolygon
            pTopo.IsKnownSimple = False
            pTopo.Simplify()

            If pPolygon.IsEmpty Then Return Nothing
            Return pPolygon

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' True when an end of one polyline lies on an end of the other, within the XY tolerance of the
    ''' first one's spatial reference (exactly when it has none).
    ''' </summary>
    Public Function ET_MergeCandidate(pPolyline1 As IPolyline, pPolyline2 As IPolyline) As Boolean

        Try

            If pPolyline1 Is Nothing Or pPolyline2 Is Nothing Then Return False
            If pPolyline1.IsEmpty Or pPolyline2.IsEmpty Then Return False

            Dim dTol As Double = ET_XYTolerance(pPolyline1)
            Return ET_SamePoint(pPolyline1.ToPoint, pPolyline2.FromPoint, dTol) Or _
                   ET_SamePoint(pPolyline1.ToPoint, pPolyline2.ToPoint, dTol) Or _
                   ET_SamePoint(pPolyline1.FromPoint, pPolyline2.FromPoint, dTol) Or _
                   ET_SamePoint(pPolyline1.FromPoint, pPolyline2.ToPoint, dTol)

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The two polylines joined into one at the end they share, in the direction of the first one:
    ''' the second one follows the first one's end or precedes its start, turned round where needed.
    ''' Polylines that share no end come back as one polyline holding the parts of both. The first
    ''' one's spatial reference and Z and M awareness are kept. Example: (0,0)-(5,0) and
    ''' (8,0)-(5,0) give (0,0)-(5,0)-(8,0). Nothing on error.
    ''' </summary>
    Public Function ET_MergeLinesExtra(pPolyline1 As IPolyline, pPolyline2 As IPolyline) As IPolyline

        Try

            Dim pFirst As IPolyline = CType(CType(pPolyline1, ESRI.ArcGIS.esriSystem.IClone).Clone, IPolyline)
            Dim pSecond As IPolyline = CType(CType(pPolyline2, ESRI.ArcGIS.esriSystem.IClone).Clone, IPolyline)
            Dim dTol As Double = ET_XYTolerance(pPolyline1)
            Dim pResult As ISegmentCollection

            If ET_SamePoint(pFirst.ToPoint, pSecond.FromPoint, dTol) Then
                pResult = pFirst
                pResult.AddSegmentCollection(CType(pSecond, ISegmentCollection))
            ElseIf ET_SamePoint(pFirst.ToPoint, pSecond.ToPoint, dTol) Then
                pSecond.ReverseOrientation()
                pResult = pFirst
                pResult.AddSegmentCollection(CType(pSecond, ISegmentCollection))
            ElseIf ET_SamePoint(pFirst.FromPoint, pSecond.ToPoint, dTol) Then
                pResult = ET_EmptyLike(pFirst)
                pResult.AddSegmentCollection(CType(pSecond, ISegmentCollection))
                pResult.AddSegmentCollection(CType(pFirst, ISegmentCollection))
            ElseIf ET_SamePoint(pFirst.FromPoint, pSecond.FromPoint, dTol) Then
                pSecond.ReverseOrientation()
                pResult = ET_EmptyLike(pFirst)
                pResult.AddSegmentCollection(CType(pSecond, ISegmentCollection))
                pResult.AddSegmentCollection(CType(pFirst, ISegmentCollection))
            Else
                Dim pGC As IGeometryCollection = pFirst
                pGC.AddGeometryCollection(CType(pSecond, IGeometryCollection))
                Return pFirst
            End If

            Return CType(pResult, IPolyline)

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' True when the point has X and Y, and with bZ a Z, otherwise an M, that are numbers (not NaN).
    ''' False for Nothing.
    ''' </summary>
    Public Function ET_PointXYZOK(pPoint As IPoint, bZ As Boolean) As Boolean

        If pPoint Is Nothing Then Return False
        If Double.IsNaN(pPoint.X) Or Double.IsNaN(pPoint.Y) Then Return False
        If bZ Then
            Return Not Double.IsNaN(pPoint.Z)
        Else
            Return Not Double.IsNaN(pPoint.M)
        End If

    End Function

    ''' <summary>
    ''' True when whether the point's Z is NaN equals bNaN: with bNaN False, True for a point that has
    ''' a Z value and False for one whose Z is NaN (so ET_GetNaNs keeps the NaN ones).
    ''' </summary>
    Public Function ETisNaNZ(pPoint As IPoint, bNaN As Boolean) As Boolean

        Return Double.IsNaN(pPoint.Z) = bNaN

    End Function

    ''' <summary>
    ''' The closed polyline restarted at pPoint (taken to the nearest place on it): it runs from there
    ''' to its end, on from its start and back to pPoint. Example: the ring (0,0)-(10,0)-(10,10)-
    ''' (0,10)-(0,0) restarted at (10,5) begins (10,5)-(10,10). Nothing when the polyline is not
    ''' closed or on error.
    ''' </summary>
    Public Function ET_Shrink(pPolyline As IPolyline, pPoint As IPoint) As IPolyline

        Try

            If pPolyline Is Nothing Or pPoint Is Nothing Then Return Nothing
            If Not pPolyline.IsClosed Then Return Nothing

            Dim pOut As IPoint = New ESRI.ArcGIS.Geometry.Point
            Dim dAlong As Double
            Dim dFrom As Double
            Dim bRight As Boolean
            pPolyline.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pOut, dAlong, dFrom, bRight)

            Dim dLength As Double = pPolyline.Length
            ' A point at the start (or end) already starts the ring there.
            If dAlong <= 0 Or dAlong >= dLength Then
                Return CType(CType(pPolyline, ESRI.ArcGIS.esriSystem.IClone).Clone, IPolyline)
            End If

            Dim pTail As ICurve = Nothing
            Dim pHead As ICurve = Nothing
            pPolyline.GetSubcurve(dAlong, dLength, False, pTail)
            pPolyline.GetSubcurve(0, dAlong, False, pHead)

            Dim pResult As ISegmentCollection = pTail
            pResult.AddSegmentCollection(CType(pHead, ISegmentCollection))
            Return CType(pResult, IPolyline)

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Where a closed polyline (the new shape of feature lOID of the class) should start: the first
    ''' of its vertices, after its start, that another feature of the class touches. Nothing when its
    ''' start is already touched by another feature or no vertex is, so the ring is kept as it is.
    ''' </summary>
    Public Function ET_ShrinkClosedPolyline(pPolyline As IPolyline, pFeatureClass As IFeatureClass, lOID As Integer) As IPoint

        Try

            If pPolyline Is Nothing Or pFeatureClass Is Nothing Then Return Nothing

            Dim pGeoDataset As IGeoDataset = pFeatureClass
            Dim pSRef As ISpatialReference = pGeoDataset.SpatialReference
            Dim pPC As IPointCollection = pPolyline

            ' The last vertex is the start again, so it is not visited.
            For i As Integer = 0 To pPC.PointCount - 2
                Dim pVertex As IPoint = pPC.Point(i)
                Dim bTouched As Boolean = False
                Dim pCursor As IFeatureCursor = LayerUtilities.ET_SearchByGeometry(pVertex, pFeatureClass, pSRef, pFeatureClass.ShapeFieldName, "")
                If Not pCursor Is Nothing Then
                    Dim pFeature As IFeature = pCursor.NextFeature
                    Do Until pFeature Is Nothing
                        If pFeature.OID <> lOID Then
                            bTouched = True
                            Exit Do
                        End If
                        pFeature = pCursor.NextFeature
                    Loop
                    ArcObjectHelpers.ET_ReleaseObject(pCursor)
                End If
                If bTouched Then
                    If i = 0 Then Return Nothing
                    Return pVertex
                End If
            Next

            Return Nothing

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' True for a point that is Nothing, empty, or whose X or Y is not a number.
    ''' </summary>
    Public Function WKSPointZ_IsEmpty(pPoint As IPoint) As Boolean

        If pPoint Is Nothing Then Return True
        If pPoint.IsEmpty Then Return True
        Return Double.IsNaN(pPoint.X) Or Double.IsNaN(pPoint.Y)

    End Function

    ''' <summary>
    ''' The second derivatives, in X and Y, of the natural spline under tension fz through the first
    ''' iCount points of Pi, taken at evenly spaced parameters 1/(iCount - 1) apart, as ET_T_Spline
    ''' uses them (0 at both ends). With h the spacing and s = sinh(fz h), each inner point i gives
    ''' (1/h - fz/s) z(i-1) + 2 (fz cosh(fz h)/s - 1/h) z(i) + (1/h - fz/s) z(i+1) =
    ''' fz^2 (P(i+1) - 2 P(i) + P(i-1))/h, solved by ET_TriDiag. Example: (0,0), (1,1), (2,0) give 0
    ''' in X and a negative Y at the middle point.
    ''' </summary>
    Public Function ET_DiffPt(ByVal Pi() As ETPoint, ByVal iCount As Integer, ByVal fz As Double) As ETPoint()

        Dim n As Integer = iCount - 1
        Dim difp(n) As ETPoint
        For i As Integer = 0 To n
            difp(i) = New ETPoint(0, 0)
        Next

        If n < 2 Then Return difp

        Dim h As Double = 1 / n
        Dim dSinh As Double = Sinh(fz * h)
        Dim dOff As Double = 1 / h - fz / dSinh
        Dim dDiag As Double = 2 * (fz * Cosh(fz * h) / dSinh - 1 / h)
        Dim m As Integer = n - 1

        ' ET_TriDiag works on 1-based arrays; unknown i is the value at point i.
        Dim a(m) As Double
        Dim b(m) As Double
        Dim c(m) As Double
        Dim ff(m) As ETPoint
        Dim s(m) As ETPoint
        For i As Integer = 1 To m
            a(i) = dOff
            b(i) = dDiag
            c(i) = dOff
            ff(i) = New ETPoint(fz * fz * (Pi(i + 1).X - 2 * Pi(i).X + Pi(i - 1).X) / h, _
                                fz * fz * (Pi(i + 1).Y - 2 * Pi(i).Y + Pi(i - 1).Y) / h)
            s(i) = New ETPoint(0, 0)
        Next

        ET_TriDiag(a, b, c, ff, s, m)

        For i As Integer = 1 To m
            difp(i) = New ETPoint(s(i).X, s(i).Y)
        Next

        Return difp

    End Function

    ''' <summary>
    ''' The B-spline basis functions of order k (degree k - 1) for the control points 0 to n at
    ''' parameter u, on the open uniform knots 0 (k times), 1, 2, ..., n - k + 1, n - k + 2 (k times),
    ''' so u runs from 0 to n - k + 2 (the range ET_B_Spline samples). Element j is the weight of
    ''' point j; inside the range the weights sum to 1. Example: n 2, k 2 at u 0.5 gives 0.5, 0.5, 0.
    ''' </summary>
    Public Function ET_FuncBs(ByVal n As Integer, ByVal u As Double, ByVal k As Integer) As Double()

        Dim iKnots As Integer = n + k
        Dim t(iKnots) As Double
        For j As Integer = 0 To iKnots
            If j < k Then
                t(j) = 0
            ElseIf j <= n Then
                t(j) = j - k + 1
            Else
                t(j) = n - k + 2
            End If
        Next

        ' Order 1: the step functions of the knot spans.
        Dim N1(iKnots - 1) As Double
        For j As Integer = 0 To iKnots - 1
            If t(j) <= u And u < t(j + 1) Then
                N1(j) = 1
            Else
                N1(j) = 0
            End If
        Next

        ' Cox-de Boor: each order from the one below, with 0/0 taken as 0.
        For m As Integer = 2 To k
            Dim Nm(iKnots - m) As Double
            For j As Integer = 0 To iKnots - m
                Dim dLeft As Double = 0
                Dim dRight As Double = 0
                If t(j + m - 1) - t(j) <> 0 Then dLeft = (u - t(j)) / (t(j + m - 1) - t(j)) * N1(j)
                If t(j + m) - t(j + 1) <> 0 Then dRight = (t(j + m) - u) / (t(j + m) - t(j + 1)) * N1(j + 1)
                Nm(j) = dLeft + dRight
            Next
            N1 = Nm
        Next

        Dim f(n) As Double
        For j As Integer = 0 To n
            f(j) = N1(j)
        Next
        Return f

    End Function

    ''' <summary>The XY tolerance of the geometry's spatial reference; 0 when it has none.</summary>
    Private Function ET_XYTolerance(pGeometry As IGeometry) As Double
        Dim pTol As ISpatialReferenceTolerance = TryCast(pGeometry.SpatialReference, ISpatialReferenceTolerance)
        If pTol Is Nothing Then Return 0
        Return pTol.XYTolerance
    End Function

    ''' <summary>True when the two points lie no more than dTol apart.</summary>
    Private Function ET_SamePoint(p1 As IPoint, p2 As IPoint, dTol As Double) As Boolean
        Return ET_Dist1(p1.X, p1.Y, p2.X, p2.Y) <= dTol
    End Function

    ''' <summary>An empty polyline with the spatial reference and Z and M awareness of pTemplate.</summary>
    Private Function ET_EmptyLike(pTemplate As IPolyline) As ISegmentCollection
        Dim pNew As IPolyline = New Polyline
        CType(pNew, IZAware).ZAware = CType(pTemplate, IZAware).ZAware
        CType(pNew, IMAware).MAware = CType(pTemplate, IMAware).MAware
        pNew.SpatialReference = pTemplate.SpatialReference
        Return CType(pNew, ISegmentCollection)
    End Function

End Module
End Namespace
