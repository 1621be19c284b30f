Imports System.Math
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports CytaRen

Namespace CogoTools
    Module CogoFunctions

        ''' <summary>
        ''' Replaces each feature from the cursor with one new feature per segment of nonzero
        ''' length, inserted through rowc, and then deletes the original. Returns False if any
        ''' insert returns False or an error occurs. The cursor passed in is released at the end, so
        ''' the caller must not reuse it.
        ''' </summary>
        Public Function ET_CogoInverse(ByVal pFLayer As IFeatureLayer, _
                                        ByVal pFeatureCursor As IFeatureCursor, _
                                        ByVal fCount As Long, ByVal pRefresh As IInvalidArea, _
                                        ByVal pInSref As ISpatialReference, _
                                        ByVal lLinPrec As Integer, ByVal lAngPrec As Integer, _
                                        ByVal sDirType As String, ByVal sDirUnits As String) As Boolean


            Dim pFet As IFeature

            Dim bITs As Boolean
            Dim bOK As Boolean
            Dim bMAware As Boolean, bZAware As Boolean

            Dim rows As IFeatureBuffer = Nothing
            Dim rowc As IFeatureCursor = Nothing
            Dim it As Integer
            Dim iSeg As Integer
            Dim iCounter As Integer
            Dim imAware As IMAware
            Dim ipMSegC As ISegmentCollection
            Dim pPLI As IPolycurve
            Dim pCurSeg As ISegment
            Dim pNewPline As IPolyline
            Dim pNewSegC As ISegmentCollection
            Dim pZAware As IZAware
            Dim pFClass As IFeatureClass

            Try

                pFClass = pFLayer.FeatureClass
                'read the table 
                Dim lTableCountX As Integer = pFClass.FeatureCount(Nothing)

                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then
                    If lTableCountX >= 100 Then
                        Dim Result As MsgBoxResult = MsgBox(StringTable.GetString(13737))
                        ' Return Nothing in a Boolean function yields False.
                        Return Nothing
                    End If
                    If lTableCountX = -1 Then

                    End If
                End If

                bITs = True

                If LayerUtilities.ET_HasZ(pFClass) = True Then
                    bZAware = True
                Else
                    bZAware = False
                End If

                If LayerUtilities.ET_HasM(pFClass) = True Then
                    bMAware = True
                Else
                    bMAware = False
                End If

                'open an insert cursor
                rowc = pFClass.Insert(True)
                rows = pFClass.CreateFeatureBuffer

                pFet = pFeatureCursor.NextFeature
                it = 0
                iCounter = 2

                While Not pFet Is Nothing

                    If Not pFet.Shape Is Nothing Then

                        ' ShapeCopy leaves the stored shape untouched while its segments are read,
                        ' because the feature itself is deleted later.
                        pPLI = CType(pFet.ShapeCopy, IPolycurve)
                        ' Features with no shape or zero length are skipped and kept, not deleted.
                        If pPLI.Length > 0 Then

                            ' The whole original shape is added so the map redraws the area the
                            ' deleted feature covered.
                            pRefresh.Add(pPLI)


                            ipMSegC = CType(pPLI, ISegmentCollection)
                            Dim bFetOK As Boolean = True
                            For iSeg = 0 To ipMSegC.SegmentCount() - 1

                                pCurSeg = ipMSegC.Segment(iSeg)
                                If pCurSeg.Length > 0 Then


                                    pNewPline = New Polyline
                                    iCounter = 3


                                    pNewSegC = pNewPline
                                    pNewSegC.AddSegment(pCurSeg)

                                    iCounter = 4

                                    If bZAware = True Then
                                        'Z aware
                                        pZAware = pNewPline
                                        pZAware.ZAware = True
                                    End If
                                    If bMAware = True Then
                                        'M aware
                                        imAware = pNewPline
                                        imAware.MAware = True

                                    End If

                                    'break the row down
                                    bOK = ET_InsertCogoFeature(rowc, rows, pFet, pNewPline, pCurSeg, sDirType, sDirUnits, lLinPrec, lAngPrec)

                                    If bOK = False Then
                                        bITs = False
                                        bFetOK = False
                                    End If


                                End If

                            Next iSeg
                            ' Deletion follows all of this feature's segments, and only when
                            ' every insert returned True.
                            If bFetOK Then pFet.Delete()
                        End If
                    End If

                    'next feature
                    it = it + 1
                    pFet = pFeatureCursor.NextFeature
                End While

                ET_CogoInverse = bITs

            Catch ex As Exception
                Dim Result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(16696))
                ET_CogoInverse = False
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
                ArcObjectHelpers.ET_ReleaseObject(rowc)
                ArcObjectHelpers.ET_ReleaseObject(rows)
            End Try

        End Function

        ''' <summary>
        ''' Accepts circular arcs only; any other segment returns False with the ByRef values
        ''' untouched. Distance is the chord between the end points and dArcLength is the length
        ''' along the arc. dDelta comes back in degrees.
        ''' </summary>
        Public Function ET_GetArcParameters(ByVal pSegment As ISegment, _
                                            ByRef dDirection As Double, _
                                            ByRef dDistance As Double, _
                                            ByRef dDelta As Double, _
                                            ByRef dRadius As Double, _
                                            ByRef dTangent As Double, _
                                            ByRef dArcLength As Double, _
                                            ByRef sSide As String) As Boolean

            Try
                Dim pCA As ICircularArc
                Dim pi As Double
                Dim pLine As ILine

                pCA = TryCast(pSegment, ICircularArc)
                If pCA Is Nothing Then Return False

                pi = 4 * Atan(1)
                pLine = New Line
                pLine.PutCoords(pSegment.FromPoint, pSegment.ToPoint)

                dDirection = ArcObjectHelpers.GetLineDirection(pLine)

                dDistance = pLine.Length

                pCA = CType(pSegment, ICircularArc)

                dDelta = pCA.CentralAngle
                dRadius = pCA.Radius

                ' Without a usable delta you cannot calculate the tangent- so set it to 0 if delta = 180


                If Abs(dDelta * 180 / pi) = 180 Then
                    dTangent = 0
                Else
                    ' This uses the delta while it is still in radians, so it must run before the
                    ' conversion below. Example: radius 100 and delta 90° give 100·tan(45°) = 100.
                    dTangent = dRadius * Tan(dDelta / 2)
                End If

                dDelta = (dDelta * 180) / pi

                dArcLength = pCA.Length

                If pCA.IsCounterClockwise Then
                    sSide = StringTable.GetString(16946)
                Else
                    sSide = StringTable.GetString(16955)
                End If

                Return True

            Catch
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Turns the line's angle, counterclockwise from the x axis in radians, into degrees
        ''' clockwise from north. Examples: 30 gives 60, 120 gives 330, −30 gives 120, and 90 gives
        ''' 360 rather than 0.
        ''' </summary>
        Public Function ET_LineGetAngle2(ByVal pLine As ILine) As Double

            ' RAD
            Dim getAngle, pi As Double
            getAngle = pLine.Angle
            pi = 4 * Atan(1)

            getAngle = getAngle * 180 / pi
            If getAngle < 90 Then
                getAngle = 90 - getAngle
            Else
                getAngle = 450 - getAngle
            End If

            Return getAngle

        End Function

        ''' <summary>
        ''' Adds nine fields. Names already present are skipped, so running it again adds nothing
        ''' new.
        ''' </summary>
        Public Function ET_AddCogoFields(ByVal pFLayer As IFeatureLayer, _
                                        Optional ByRef lLinPrec As Integer = 2, _
                                        Optional ByRef lAngPrec As Integer = 2) As Boolean
            Dim lTableCountX As Integer

            Try

                Dim pFClass As IFeatureClass = pFLayer.FeatureClass

                'read the table 
                lTableCountX = pFClass.FeatureCount(Nothing)

                If Not KeyData.CheckLicence(KeyData.GetLicenceLevel()) Then


                    If lTableCountX >= 100 Then
                        Dim Result As MsgBoxResult = MsgBox(StringTable.GetString(13737))
                        Return False
                    End If

                    If lTableCountX = -1 Then

                    End If

                End If


                'add the nine fields
                ET_AddField(pFClass, StringTable.GetString(15508), StringTable.GetString(16966), 16, 0, "", 0)
                ET_AddField(pFClass, StringTable.GetString(15527), StringTable.GetString(16973), 12, lLinPrec, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16774), StringTable.GetString(16973), 8, lAngPrec, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16785), StringTable.GetString(16973), 12, lLinPrec, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16798), StringTable.GetString(16973), 12, lLinPrec, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16813), StringTable.GetString(16973), 12, lLinPrec, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16832), StringTable.GetString(16966), 2, 0, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16841), StringTable.GetString(16973), 12, lLinPrec, "", 0)
                ET_AddField(pFClass, StringTable.GetString(16854), StringTable.GetString(16973), 12, lLinPrec, "", 0)

                Return True

            Catch ex As Exception
                Dim Result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(16980))
                Return False
            End Try
        End Function
        Public Sub ET_AddField(ByVal pFeatureClass As IFeatureClass, _
                               ByVal fName As String, ByVal fType As String, _
                               ByVal fWidth As Integer, ByVal fDec As Integer, _
                               ByVal dstr As String, ByVal dnum As Integer)

            Try
                Dim pFields As IFields
                Dim pFieldsEdit As IFieldsEdit
                Dim pField As IField
                Dim pFieldEdit As IFieldEdit

                pFields = New Fields
                pFieldsEdit = pFields

                ' Create a field
                pField = New Field
                pFieldEdit = pField

                'dont add if it is there
                If pFeatureClass.FindField(fName) <> -1 Then Exit Sub

                With pFieldEdit
                    .Editable = True
                    .Precision = fWidth
                    .IsNullable = True
                    .Name = fName

                    If fType = StringTable.GetString(16966) Then

                        .Type = esriFieldType.esriFieldTypeString
                        .Length = fWidth
                        .DefaultValue = dstr

                    ElseIf fType = StringTable.GetString(16973) Then

                        .Type = esriFieldType.esriFieldTypeDouble
                        .Scale = fDec
                        .DefaultValue = dnum

                    ElseIf fType = StringTable.GetString(17015) Then

                        .Type = esriFieldType.esriFieldTypeInteger
                        .DefaultValue = dnum

                    ElseIf fType = StringTable.GetString(17022) Then

                        .Type = esriFieldType.esriFieldTypeSmallInteger
                        .DefaultValue = dnum
                    End If
                End With

                ' Any error, including one from AddField, is passed on to the caller, so a
                ' field that was not added is reported.
                pFeatureClass.AddField(pField)
            Catch
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Builds an arc from pStart to pEnd with radius dR using the flag True, then samples a
        ''' point 0.01 along it.
        ''' </summary>
        Public Function ETArc2PTangent(ByVal pStart As IPoint, ByVal pEnd As IPoint, _
                                       ByVal dR As Double, ByVal pSS As ISegment) As ICircularArc
            Dim dA As Double

            Dim vOrigin As New etVertex
            Dim vCurrent As New etVertex
            Dim vNext As New etVertex

            Try
                Dim pGC As IConstructCircularArc
                Dim oArc As ICircularArc
                Dim oPline As IPolyline
                Dim pSC As ISegmentCollection
                Dim pNextPoint As IPoint

                pGC = New CircularArc
                oArc = pGC

                pGC.ConstructEndPointsTangent(pStart, pEnd, True, dR)

                pSC = New Polyline
                pSC.AddSegment(pGC, Reflection.Missing.Value)

                oPline = pSC

                pNextPoint = GeometryTools.ET_PointAtPosition(oPline, 0.01, True)

                'to correct for code based mid and end constructions
                ' Angle at Start TS between original feature extended past the start TS and the arc control line extended past the TS and the next point
                ' if this angle is not zero then recalculate the other way
                vOrigin.X = pStart.X
                vOrigin.Y = pStart.Y
                vCurrent.X = pSS.FromPoint.X
                vCurrent.Y = pSS.FromPoint.Y
                vNext.X = pNextPoint.X
                vNext.Y = pNextPoint.Y

                dA = GeometryTools.ET_Angle3Points(vOrigin, vCurrent, vNext)

                ' If the angle is more than 1 away from 180, the arc is rebuilt with the flag
                ' False, and that arc is returned without a second test. Errors show a message and
                ' return Nothing.
                If Abs(180 - dA) > 1 Then

                    pGC = New CircularArc
                    oArc = pGC
                    pGC.ConstructEndPointsTangent(pStart, pEnd, False, dR)

                End If

                ETArc2PTangent = oArc


            Catch
                Dim Result As MsgBoxResult = MsgBox(Err.Description)
                ETArc2PTangent = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Solves two shift values from the segments' northing and easting differences, then
        ''' rebuilds the polyline with adjusted lengths. Returns Nothing on any error.
        ''' </summary>
        Public Function ET_CorrectCrandall(ByVal pPl As IPolyline) As IPolyline

            Dim pBetX0, pBetY0, pBetX, pBetY, Bet, pE, pN As Double
            Dim pOldE, pOldN As Double
            Dim pNewDir, pNewDist, pSegDist As Double
            Dim pTempSum, pVariation, pShiftE, pShiftN As Double
            Dim i As Integer
            Dim pSegColl As ISegmentCollection
            Dim pCurrSeg As ISegment
            Dim pNewPoint As IPoint

            Try


                Dim pOldPt As IPoint = pPl.FromPoint
                pOldE = pPl.FromPoint.X
                pOldN = pPl.FromPoint.Y


                pSegColl = pPl

                pBetX0 = 0
                pBetY0 = 0
                pSegDist = 0
                pBetX = 0
                pBetY = 0
                Bet = 0


                For i = 0 To pSegColl.SegmentCount - 1

                    pCurrSeg = pSegColl.Segment(i)

                    pNewDir = ArcObjectHelpers.GetLineDirection(pCurrSeg)
                    pSegDist = pSegDist + pCurrSeg.Length

                    pN = (pCurrSeg.ToPoint.Y - pCurrSeg.FromPoint.Y)
                    pE = (pCurrSeg.ToPoint.X - pCurrSeg.FromPoint.X)

                    pBetX = pBetX + pN * pE
                    pBetY = pBetY + pN * pN
                    Bet = Bet + pE * pE

                    pBetX0 = pBetX0 + pN
                    pBetY0 = pBetY0 + pE

                Next

                ' pTempSum is EE·NN − (NE)². It is zero only when every segment has the same or
                ' the opposite bearing, a single-segment line for example. Then both shifts are 0
                ' and the lengths come back unchanged.
                pTempSum = Bet * pBetY - pBetX * pBetX

                If pTempSum <> 0 Then
                    pShiftE = (pBetY0 * pBetX - pBetX0 * Bet) / pTempSum
                    pShiftN = (pBetX0 * pBetX - pBetY0 * pBetY) / pTempSum
                Else
                    pShiftE = 0
                    pShiftN = 0
                End If

                ' create a new pline
                Dim pNewSeg As ILine

                Dim pSegColl2 As ISegmentCollection
                pSegColl2 = New Polyline

                For i = 0 To pSegColl.SegmentCount - 1

                    pCurrSeg = pSegColl.Segment(i)

                    ' get current segment stuff
                    pNewDir = ArcObjectHelpers.GetLineDirection(pCurrSeg)
                    pSegDist = pCurrSeg.Length

                    pN = (pCurrSeg.ToPoint.Y - pCurrSeg.FromPoint.Y)
                    pE = (pCurrSeg.ToPoint.X - pCurrSeg.FromPoint.X)
                    ' Worked example: dN 30, dE 40, length 50, shiftE 0.001 and shiftN −0.0005
                    ' give 30·50·0.001 + 40·50·(−0.0005) = 0.5, so the new length is 50.5.
                    pVariation = pN * pSegDist * pShiftE + pE * pSegDist * pShiftN
                    pNewDist = pSegDist + pVariation

                    ' Each new line starts where the previous one ended, and the first starts at
                    ' the original start point. Only the start stays fixed, and every segment, arc
                    ' or not, comes back as a straight line.
                    pNewSeg = CreateLineByDirection(pOldE, pOldN, pNewDir, pNewDist)
                    pNewPoint = pNewSeg.ToPoint

                    pSegColl2.AddSegment(CType(pNewSeg, ISegment))

                    pOldE = pNewPoint.X
                    pOldN = pNewPoint.Y

                Next

                'Return the line
                Return CType(pSegColl2, IPolyline)

            Catch
                Return Nothing
            End Try

        End Function


        ' ---- directions ---------------------------------------------------------------------------
        ' Directions are passed between these functions as degrees clockwise from north (0 up to
        ' 360), as ArcObjectHelpers.GetLineDirection gives them. The COGO form writes them in one of
        ' four direction types and five angle units, named by its combo boxes (hidden strings):
        ' polar (15553, counter-clockwise from east), north azimuth (15580), south azimuth (15607)
        ' and quadrant bearing (15618, e.g. N45E); decimal degrees (15651), degrees-minutes-seconds
        ' (15666, d-m-s), radians (15697), gradians (15744) and gons (15761). The first type and
        ' the first unit are also taken for a name this build does not know.

        ''' <summary>The value DirectionToDegrees returns for a direction it cannot read.</summary>
        Private Const NotADirection As Double = 99999999.0

        ''' <summary>
        ''' The direction text sDir, written in the direction type sDirType and the angle unit
        ''' sDirUnit, as degrees clockwise from north (0 up to 360). 99999999 when the text is not a
        ''' direction. Examples: polar 30 in decimal degrees gives 60; the bearing S45-30-00E in
        ''' degrees-minutes-seconds gives 134.5.
        ''' </summary>
        Public Function DirectionToDegrees(ByVal sDir As String, ByVal sDirType As String, ByVal sDirUnit As String) As Double

            Try
                Dim sText As String = Trim(sDir)
                If Len(sText) = 0 Then Return NotADirection

                Dim iType As Integer = DirectionTypeIndex(sDirType)
                Dim sNS As String = ""
                Dim sEW As String = ""
                If iType = 3 Then
                    sText = UCase(sText)
                    sNS = Left(sText, 1)
                    sEW = Right(sText, 1)
                    If (sNS <> "N" And sNS <> "S") Or (sEW <> "E" And sEW <> "W") Or Len(sText) < 3 Then Return NotADirection
                    sText = Trim(Mid(sText, 2, Len(sText) - 2))
                End If

                Dim dAngle As Double
                If Not AngleToDegrees(sText, sDirUnit, dAngle) Then Return NotADirection

                Dim dAz As Double
                Select Case iType
                    Case 1
                        dAz = dAngle
                    Case 2
                        dAz = dAngle + 180
                    Case 3
                        If dAngle < 0 Or dAngle > 90 Then Return NotADirection
                        If sNS = "N" And sEW = "E" Then
                            dAz = dAngle
                        ElseIf sNS = "S" And sEW = "E" Then
                            dAz = 180 - dAngle
                        ElseIf sNS = "S" And sEW = "W" Then
                            dAz = 180 + dAngle
                        Else
                            dAz = 360 - dAngle
                        End If
                    Case Else
                        dAz = 90 - dAngle
                End Select
                Return Normal360(dAz)

            Catch
                Return NotADirection
            End Try

        End Function

        ''' <summary>
        ''' The direction dDegrees (clockwise from north) as text in the direction type sDirType and
        ''' the angle unit sDirUnit, with iPrecision decimals (of the seconds for
        ''' degrees-minutes-seconds). Examples: 60 as polar decimal degrees with 2 decimals gives
        ''' "30.00"; 134.5 as a quadrant bearing in degrees-minutes-seconds with 0 decimals gives
        ''' "S45-30-00E".
        ''' </summary>
        Public Function DegreesToDirection(ByVal dDegrees As Double, ByVal sDirType As String, ByVal sDirUnit As String, ByVal iPrecision As Integer) As String

            Try
                Dim dAz As Double = Normal360(dDegrees)
                If iPrecision < 0 Then iPrecision = 0

                Select Case DirectionTypeIndex(sDirType)
                    Case 1
                        Return DegreesToAngleText(dAz, sDirUnit, iPrecision)
                    Case 2
                        Return DegreesToAngleText(Normal360(dAz - 180), sDirUnit, iPrecision)
                    Case 3
                        Dim sNS As String, sEW As String, dAngle As Double
                        If dAz <= 90 Then
                            sNS = "N" : sEW = "E" : dAngle = dAz
                        ElseIf dAz <= 180 Then
                            sNS = "S" : sEW = "E" : dAngle = 180 - dAz
                        ElseIf dAz <= 270 Then
                            sNS = "S" : sEW = "W" : dAngle = dAz - 180
                        Else
                            sNS = "N" : sEW = "W" : dAngle = 360 - dAz
                        End If
                        Return sNS & DegreesToAngleText(dAngle, sDirUnit, iPrecision) & sEW
                    Case Else
                        Return DegreesToAngleText(Normal360(90 - dAz), sDirUnit, iPrecision)
                End Select

            Catch
                Return ""
            End Try

        End Function

        ' ---- lines ------------------------------------------------------------------------------

        ''' <summary>
        ''' The line from (dX, dY) in the direction dDegrees (clockwise from north) over dDistance.
        ''' Example: from (100, 100) at 90 over 50 it ends at (150, 100).
        ''' </summary>
        Public Function CreateLineByDirection(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal dDistance As Double) As ILine

            Dim dA As Double = dDegrees * PI / 180
            Return LineXY(dX, dY, dX + dDistance * Sin(dA), dY + dDistance * Cos(dA))

        End Function

        ''' <summary>
        ''' The line that goes on from the end of pSegment over dDistance, turned dAngle degrees
        ''' clockwise from the backsight (the way back along pSegment at its end, so 180 goes straight
        ''' on and 90 turns left). Example: after a line heading north, 270 heads east.
        ''' </summary>
        Public Function CreateLineFromSegment(ByVal pSegment As ISegment, ByVal dAngle As Double, ByVal dDistance As Double) As ILine

            Dim pEnd As IPoint = pSegment.ToPoint
            Return CreateLineByDirection(pEnd.X, pEnd.Y, Normal360(EndDirection(pSegment) + 180 + dAngle), dDistance)

        End Function

        ''' <summary>The line from (dX, dY) to (dX + dDX, dY + dDY).</summary>
        Public Function CreateLineByOffsets(ByVal dX As Double, ByVal dY As Double, ByVal dDX As Double, ByVal dDY As Double) As ILine

            Return LineXY(dX, dY, dX + dDX, dY + dDY)

        End Function

        ''' <summary>The line from (dX, dY) to the point (dX2, dY2).</summary>
        Public Function CreateLineToPoint(ByVal dX As Double, ByVal dY As Double, ByVal dX2 As Double, ByVal dY2 As Double) As ILine

            Return LineXY(dX, dY, dX2, dY2)

        End Function

        ' ---- curves ------------------------------------------------------------------------------
        ' A curve course gives two of the chord length (70169), the arc length (70166), the radius
        ' (112110) and the central angle (112128, degrees), in the six pairs of the COGO form; the
        ' second value comes first. A non-tangent curve starts at (dX, dY) with its chord in the
        ' direction dDegrees; a tangent curve starts at the end of pSegment along its end
        ' direction. bLeft turns the curve to the left (counter-clockwise). Each returns a true
        ' circular arc, or Nothing when the values make no curve.

        ''' <summary>Curve from the chord (dValue1) and the central angle (dValue2).</summary>
        Public Function CreateCurve1(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal bLeft As Boolean, _
                                     ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByChord(dX, dY, dDegrees, bLeft, CurveChordDelta(dValue1, dValue2))
        End Function

        ''' <summary>Curve from the chord (dValue1) and the arc length (dValue2).</summary>
        Public Function CreateCurve2(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal bLeft As Boolean, _
                                     ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByChord(dX, dY, dDegrees, bLeft, CurveChordArc(dValue1, dValue2))
        End Function

        ''' <summary>Curve from the chord (dValue1) and the radius (dValue2), the shorter arc.</summary>
        Public Function CreateCurve3(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal bLeft As Boolean, _
                                     ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByChord(dX, dY, dDegrees, bLeft, CurveChordRadius(dValue1, dValue2))
        End Function

        ''' <summary>Curve from the arc length (dValue1) and the central angle (dValue2).</summary>
        Public Function CreateCurve4(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal bLeft As Boolean, _
                                     ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByChord(dX, dY, dDegrees, bLeft, CurveArcDelta(dValue1, dValue2))
        End Function

        ''' <summary>Curve from the arc length (dValue1) and the radius (dValue2).</summary>
        Public Function CreateCurve5(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal bLeft As Boolean, _
                                     ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByChord(dX, dY, dDegrees, bLeft, CurveArcRadius(dValue1, dValue2))
        End Function

        ''' <summary>Curve from the radius (dValue1) and the central angle (dValue2).</summary>
        Public Function CreateCurve6(ByVal dX As Double, ByVal dY As Double, ByVal dDegrees As Double, ByVal bLeft As Boolean, _
                                     ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByChord(dX, dY, dDegrees, bLeft, CurveRadiusDelta(dValue1, dValue2))
        End Function

        ''' <summary>Tangent curve from the chord (dValue1) and the central angle (dValue2).</summary>
        Public Function CreateTangentCurve1(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByTangent(pSegment, bLeft, CurveChordDelta(dValue1, dValue2))
        End Function

        ''' <summary>Tangent curve from the chord (dValue1) and the arc length (dValue2).</summary>
        Public Function CreateTangentCurve2(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByTangent(pSegment, bLeft, CurveChordArc(dValue1, dValue2))
        End Function

        ''' <summary>Tangent curve from the chord (dValue1) and the radius (dValue2), the shorter arc.</summary>
        Public Function CreateTangentCurve3(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByTangent(pSegment, bLeft, CurveChordRadius(dValue1, dValue2))
        End Function

        ''' <summary>Tangent curve from the arc length (dValue1) and the central angle (dValue2).</summary>
        Public Function CreateTangentCurve4(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByTangent(pSegment, bLeft, CurveArcDelta(dValue1, dValue2))
        End Function

        ''' <summary>Tangent curve from the arc length (dValue1) and the radius (dValue2).</summary>
        Public Function CreateTangentCurve5(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByTangent(pSegment, bLeft, CurveArcRadius(dValue1, dValue2))
        End Function

        ''' <summary>Tangent curve from the radius (dValue1) and the central angle (dValue2).</summary>
        Public Function CreateTangentCurve6(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dValue2 As Double, ByVal dValue1 As Double) As ISegment
            Return CurveByTangent(pSegment, bLeft, CurveRadiusDelta(dValue1, dValue2))
        End Function

        ' ---- the COGO form -----------------------------------------------------------------------

        ''' <summary>
        ''' Writes the direction of the segment of pGeometry nearest to pPoint (from its start to its
        ''' end; an arc along its chord) into the COGO form's direction box, in the form's direction
        ''' type and unit with iAngPrec decimals: the curve direction box when the form is on a curve,
        ''' else the straight-line box. False when there is no form or no segment.
        ''' </summary>
        Public Function Cogo_GetSegmentDir(ByVal pGeometry As IGeometry, ByVal pPoint As IPoint, ByVal iAngPrec As Integer) As Boolean

            Try
                Dim pForm As CogoForm = AppContext.ExtensionHost
                If pForm Is Nothing Then Return False

                Dim pSegments As ISegmentCollection = TryCast(pGeometry, ISegmentCollection)
                If pSegments Is Nothing Then Return False

                Dim pNearest As ISegment = Nothing
                Dim dNearest As Double = Double.MaxValue
                For i As Integer = 0 To pSegments.SegmentCount - 1
                    Dim pSeg As ISegment = pSegments.Segment(i)
                    Dim pOut As IPoint = New ESRI.ArcGIS.Geometry.Point
                    Dim dAlong As Double, dFrom As Double, bRight As Boolean
                    pSeg.QueryPointAndDistance(esriSegmentExtension.esriNoExtension, pPoint, False, pOut, dAlong, dFrom, bRight)
                    If dFrom < dNearest Then
                        dNearest = dFrom
                        pNearest = pSeg
                    End If
                Next
                If pNearest Is Nothing Then Return False

                Dim sDir As String = DegreesToDirection(ArcObjectHelpers.GetLineDirection(pNearest), pForm.CmbDirType.Text, pForm.CmbAngType.Text, iAngPrec)
                If pForm.CmbMethod.SelectedIndex = 1 Then
                    pForm.TxtC3.Text = sDir
                Else
                    pForm.TxtS1.Text = sDir
                End If
                Return True

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(4711), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Loads a line (or the outline of a polygon) into the COGO form. Its vertices go into the
        ''' vertex grid (number, X and Y at the form's length precision, Z with iZDecimals and M with
        ''' iMDecimals decimals; empty where the value is missing). Its first part becomes the
        ''' traverse: the start point boxes take its start, the current point its end, and the
        ''' course grid one course per segment, straight lines by direction and distance and arcs as
        ''' curves by radius and central angle along their chord, in the form's direction type and
        ''' unit. False when there is no form or the shape has no segment.
        ''' </summary>
        Public Function GetTraverseFromFeature(ByVal pGeometry As IGeometry, ByVal iZDecimals As Integer, ByVal iMDecimals As Integer) As Boolean

            Try
                Dim pForm As CogoForm = AppContext.ExtensionHost
                If pForm Is Nothing Then Return False
                If pGeometry Is Nothing Then Return False
                If pGeometry.IsEmpty Then Return False

                Dim iLinPrec As Integer = 2
                If IsNumeric(pForm.TxtLPrec.Text) Then iLinPrec = CInt(pForm.TxtLPrec.Text)
                Dim iAngPrec As Integer = 2
                If IsNumeric(pForm.TxtAPrec.Text) Then iAngPrec = CInt(pForm.TxtAPrec.Text)

                ' The vertex grid.
                Dim pPC As IPointCollection = pGeometry
                For i As Integer = 0 To pPC.PointCount - 1
                    Dim pVertex As IPoint = pPC.Point(i)
                    Dim iRow As Integer = pForm.gridvertices.Rows.Add()
                    Dim sValues() As String = {CStr(i), ValueText(pVertex.X, iLinPrec), ValueText(pVertex.Y, iLinPrec), _
                                               ValueText(pVertex.Z, iZDecimals), ValueText(pVertex.M, iMDecimals)}
                    For iCol As Integer = 0 To Math.Min(sValues.Length, pForm.gridvertices.ColumnCount) - 1
                        pForm.gridvertices.Rows(iRow).Cells(iCol).Value = sValues(iCol)
                    Next
                Next

                ' The traverse of the first part.
                Dim pParts As IGeometryCollection = pGeometry
                If pParts.GeometryCount = 0 Then Return False
                Dim pSegments As ISegmentCollection = pParts.Geometry(0)
                If pSegments.SegmentCount = 0 Then Return False

                Dim sSep As String = StringTable.GetString(15268)
                Dim sDirType As String = pForm.CmbDirType.Text
                Dim sDirUnit As String = pForm.CmbAngType.Text
                Dim sDU As String = sDirType & sSep & sDirUnit
                Dim sLineLabels() As String = pForm.methodLabels(0, 0)
                Dim sCurveLabels() As String = pForm.methodLabels(1, 5)

                pForm.clearFlexi()
                pForm.LabXStart.Text = ValueText(pSegments.Segment(0).FromPoint.X, iLinPrec)
                pForm.LabYStart.Text = ValueText(pSegments.Segment(0).FromPoint.Y, iLinPrec)

                For i As Integer = 0 To pSegments.SegmentCount - 1
                    Dim pSeg As ISegment = pSegments.Segment(i)
                    Dim sDir As String = DegreesToDirection(ArcObjectHelpers.GetLineDirection(pSeg), sDirType, sDirUnit, iAngPrec)
                    Dim sCourse As String
                    Dim pArc As ICircularArc = TryCast(pSeg, ICircularArc)
                    If pArc Is Nothing Then
                        sCourse = StringTable.GetString(5623) & sSep & sLineLabels(0) & sSep & sDir & sSep & sLineLabels(1) & sSep & ValueText(pSeg.Length, iLinPrec)
                    Else
                        Dim sSide As String
                        If pArc.IsCounterClockwise Then
                            sSide = StringTable.GetString(16946)
                        Else
                            sSide = StringTable.GetString(16955)
                        End If
                        sCourse = StringTable.GetString(15439) & sSep & sCurveLabels(0) & sSep & ValueText(pArc.Radius, iLinPrec) & sSep & sCurveLabels(1) & sSep _
                                  & ValueText(Abs(pArc.CentralAngle) * 180 / PI, iAngPrec) & sSep & sCurveLabels(2) & sSep & sDir & sSep & sSide
                    End If
                    pForm.flexiAddCourse(sCourse, sDU)
                Next

                Dim pEnd As IPoint = pSegments.Segment(pSegments.SegmentCount - 1).ToPoint
                pForm.LabXCur.Text = ValueText(pEnd.X, iLinPrec)
                pForm.LabYCur.Text = ValueText(pEnd.Y, iLinPrec)
                Return True

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(4711), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Inserts, through the insert cursor rowc and the buffer rows, one feature for the segment
        ''' pSegment of pSource: the attributes of pSource, the shape pPolyline, and the COGO fields
        ''' that ET_AddCogoFields adds, where the class has them: the direction (in sDirType and
        ''' sDirUnits at lAngPrec decimals) and the distance, and for an arc also the central angle,
        ''' radius, tangent, arc length and side (ET_GetArcParameters). Lengths are rounded to
        ''' lLinPrec decimals. False when the insert fails.
        ''' </summary>
        Private Function ET_InsertCogoFeature(ByVal rowc As IFeatureCursor, ByVal rows As IFeatureBuffer, ByVal pSource As IFeature, _
                                              ByVal pPolyline As IPolyline, ByVal pSegment As ISegment, ByVal sDirType As String, _
                                              ByVal sDirUnits As String, ByVal lLinPrec As Integer, ByVal lAngPrec As Integer) As Boolean

            Try
                Dim pFields As IFields = rows.Fields
                For i As Integer = 0 To pFields.FieldCount - 1
                    Dim pField As IField = pFields.Field(i)
                    If pField.Type = esriFieldType.esriFieldTypeGeometry Or pField.Type = esriFieldType.esriFieldTypeOID Then Continue For
                    If Not pField.Editable Then Continue For
                    Dim iSource As Integer = pSource.Fields.FindField(pField.Name)
                    If iSource >= 0 Then rows.Value(i) = pSource.Value(iSource)
                Next
                rows.Shape = pPolyline

                Dim dDirection As Double = ArcObjectHelpers.GetLineDirection(pSegment)
                Dim dDistance As Double = pSegment.Length
                Dim dDelta As Double, dRadius As Double, dTangent As Double, dArcLength As Double
                Dim sSide As String = ""
                Dim bArc As Boolean = ET_GetArcParameters(pSegment, dDirection, dDistance, dDelta, dRadius, dTangent, dArcLength, sSide)

                SetCogoValue(rows, StringTable.GetString(15508), DegreesToDirection(dDirection, sDirType, sDirUnits, lAngPrec))
                SetCogoValue(rows, StringTable.GetString(15527), Math.Round(dDistance, lLinPrec))
                If bArc Then
                    SetCogoValue(rows, StringTable.GetString(16774), Math.Round(Abs(dDelta), lAngPrec))
                    SetCogoValue(rows, StringTable.GetString(16785), Math.Round(dRadius, lLinPrec))
                    SetCogoValue(rows, StringTable.GetString(16798), Math.Round(Abs(dTangent), lLinPrec))
                    SetCogoValue(rows, StringTable.GetString(16813), Math.Round(dArcLength, lLinPrec))
                    SetCogoValue(rows, StringTable.GetString(16832), sSide)
                End If

                rowc.InsertFeature(rows)
                Return True

            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(16696), MsgBoxStyle.OkOnly)
                Return False
            End Try

        End Function

        ' ---- helpers ------------------------------------------------------------------------------

        ''' <summary>Writes the value into the named field of the buffer, when the class has it.</summary>
        Private Sub SetCogoValue(ByVal rows As IFeatureBuffer, ByVal sField As String, ByVal vValue As Object)
            If Len(sField) = 0 Then Exit Sub
            Dim iField As Integer = rows.Fields.FindField(sField)
            If iField >= 0 Then rows.Value(iField) = vValue
        End Sub

        ''' <summary>The number with iDecimals decimals; empty for NaN.</summary>
        Private Function ValueText(ByVal dValue As Double, ByVal iDecimals As Integer) As String
            If Double.IsNaN(dValue) Then Return ""
            If iDecimals < 0 Then iDecimals = 0
            Return Math.Round(dValue, Math.Min(iDecimals, 15)).ToString("F" & iDecimals)
        End Function

        ''' <summary>The angle brought into 0 up to 360.</summary>
        Private Function Normal360(ByVal dDegrees As Double) As Double
            Dim d As Double = dDegrees - 360 * Floor(dDegrees / 360)
            If d >= 360 Then d -= 360
            Return d
        End Function

        ''' <summary>0 polar, 1 north azimuth, 2 south azimuth, 3 quadrant bearing.</summary>
        Private Function DirectionTypeIndex(ByVal sDirType As String) As Integer
            Select Case sDirType
                Case StringTable.GetString(15553)
                    Return 0
                Case StringTable.GetString(15580)
                    Return 1
                Case StringTable.GetString(15607)
                    Return 2
                Case StringTable.GetString(15618)
                    Return 3
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>0 decimal degrees, 1 degrees-minutes-seconds, 2 radians, 3 gradians or gons.</summary>
        Private Function AngleUnitIndex(ByVal sUnit As String) As Integer
            Select Case sUnit
                Case StringTable.GetString(15651)
                    Return 0
                Case StringTable.GetString(15666)
                    Return 1
                Case StringTable.GetString(15697)
                    Return 2
                Case StringTable.GetString(15744), StringTable.GetString(15761)
                    Return 3
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Reads an angle written in the unit into degrees. Degrees-minutes-seconds is written
        ''' d-m-s (a space, a degree sign or quote marks may separate the parts too; minutes and
        ''' seconds may be left out). False when it is not a number.
        ''' </summary>
        Private Function AngleToDegrees(ByVal sText As String, ByVal sUnit As String, ByRef dDegrees As Double) As Boolean
            Dim dValue As Double
            Select Case AngleUnitIndex(sUnit)
                Case 1
                    Dim sParts() As String = sText.Split(New Char() {"-"c, " "c, ChrW(176), "'"c, """"c}, StringSplitOptions.RemoveEmptyEntries)
                    If sParts.Length = 0 Or sParts.Length > 3 Then Return False
                    Dim dParts(2) As Double
                    For i As Integer = 0 To sParts.Length - 1
                        If Not Double.TryParse(sParts(i), dParts(i)) Then Return False
                    Next
                    dDegrees = dParts(0) + dParts(1) / 60 + dParts(2) / 3600
                    Return True
                Case Else
                    If Not Double.TryParse(sText, dValue) Then Return False
                    Select Case AngleUnitIndex(sUnit)
                        Case 2
                            dDegrees = dValue * 180 / PI
                        Case 3
                            dDegrees = dValue * 0.9
                        Case Else
                            dDegrees = dValue
                    End Select
                    Return True
            End Select
        End Function

        ''' <summary>Degrees as text in the unit, iPrecision decimals (of the seconds for d-m-s).</summary>
        Private Function DegreesToAngleText(ByVal dDegrees As Double, ByVal sUnit As String, ByVal iPrecision As Integer) As String
            Select Case AngleUnitIndex(sUnit)
                Case 1
                    ' Whole seconds at the precision first, so 59.9999 seconds carries into the
                    ' minutes.
                    Dim dSeconds As Double = Math.Round(dDegrees * 3600, Math.Min(iPrecision, 10))
                    Dim iDeg As Integer = CInt(Floor(dSeconds / 3600))
                    dSeconds -= iDeg * 3600
                    ' A direction that rounds up to a whole turn is written as 0.
                    If iDeg >= 360 Then iDeg -= 360
                    Dim iMin As Integer = CInt(Floor(dSeconds / 60))
                    dSeconds -= iMin * 60
                    Dim sSeconds As String = Math.Round(dSeconds, Math.Min(iPrecision, 10)).ToString("F" & iPrecision)
                    If dSeconds < 10 Then sSeconds = "0" & sSeconds
                    Return iDeg & "-" & iMin.ToString("00") & "-" & sSeconds
                Case 2
                    Return ValueText(WholeTurnToZero(dDegrees * PI / 180, 2 * PI, iPrecision), iPrecision)
                Case 3
                    Return ValueText(WholeTurnToZero(dDegrees / 0.9, 400, iPrecision), iPrecision)
                Case Else
                    Return ValueText(WholeTurnToZero(dDegrees, 360, iPrecision), iPrecision)
            End Select
        End Function

        ''' <summary>
        ''' The value, or the value less a whole turn dTurn when at iPrecision decimals it would be
        ''' written as that turn (359.999 at 2 decimals is written 0.00, not 360.00).
        ''' </summary>
        Private Function WholeTurnToZero(ByVal dValue As Double, ByVal dTurn As Double, ByVal iPrecision As Integer) As Double
            If Math.Round(dValue, Math.Min(iPrecision, 15)) >= Math.Round(dTurn, Math.Min(iPrecision, 15)) Then Return dValue - dTurn
            Return dValue
        End Function

        Private Function LineXY(ByVal dX1 As Double, ByVal dY1 As Double, ByVal dX2 As Double, ByVal dY2 As Double) As ILine
            Dim pFrom As IPoint = New ESRI.ArcGIS.Geometry.Point
            pFrom.PutCoords(dX1, dY1)
            Dim pTo As IPoint = New ESRI.ArcGIS.Geometry.Point
            pTo.PutCoords(dX2, dY2)
            Dim pLine As ILine = New Line
            pLine.PutCoords(pFrom, pTo)
            Return pLine
        End Function

        ''' <summary>The direction at the end of the segment (clockwise from north): an arc's tangent there.</summary>
        Private Function EndDirection(ByVal pSegment As ISegment) As Double
            Dim pTangent As ILine = New Line
            pSegment.QueryTangent(esriSegmentExtension.esriNoExtension, 1, True, 1, pTangent)
            Return ArcObjectHelpers.GetLineDirection(pTangent)
        End Function

        ' The curve parameters as (radius, central angle in radians); Nothing when they make no
        ' curve.

        Private Function CurveRadiusDelta(ByVal dRadius As Double, ByVal dDeltaDegrees As Double) As Double()
            Dim dDelta As Double = dDeltaDegrees * PI / 180
            If dRadius <= 0 Or dDelta <= 0 Or dDelta >= 2 * PI Then Return Nothing
            Return New Double() {dRadius, dDelta}
        End Function

        Private Function CurveChordDelta(ByVal dChord As Double, ByVal dDeltaDegrees As Double) As Double()
            Dim dDelta As Double = dDeltaDegrees * PI / 180
            If dChord <= 0 Or dDelta <= 0 Or dDelta >= 2 * PI Then Return Nothing
            Return New Double() {dChord / (2 * Sin(dDelta / 2)), dDelta}
        End Function

        Private Function CurveChordRadius(ByVal dChord As Double, ByVal dRadius As Double) As Double()
            If dChord <= 0 Or dRadius <= 0 Or dChord > 2 * dRadius Then Return Nothing
            Return New Double() {dRadius, 2 * Asin(dChord / (2 * dRadius))}
        End Function

        Private Function CurveArcDelta(ByVal dArc As Double, ByVal dDeltaDegrees As Double) As Double()
            Dim dDelta As Double = dDeltaDegrees * PI / 180
            If dArc <= 0 Or dDelta <= 0 Or dDelta >= 2 * PI Then Return Nothing
            Return New Double() {dArc / dDelta, dDelta}
        End Function

        Private Function CurveArcRadius(ByVal dArc As Double, ByVal dRadius As Double) As Double()
            If dArc <= 0 Or dRadius <= 0 Or dArc >= 2 * PI * dRadius Then Return Nothing
            Return New Double() {dRadius, dArc / dRadius}
        End Function

        ''' <summary>
        ''' Chord c and arc L: the half angle h solves sin(h) / h = c / L (0 &lt; h &lt; pi), found by
        ''' halving the interval; the chord must be shorter than the arc.
        ''' </summary>
        Private Function CurveChordArc(ByVal dChord As Double, ByVal dArc As Double) As Double()
            If dChord <= 0 Or dArc <= 0 Or dChord >= dArc Then Return Nothing
            Dim dRatio As Double = dChord / dArc
            Dim dLow As Double = 0, dHigh As Double = PI
            For i As Integer = 1 To 200
                Dim dMid As Double = (dLow + dHigh) / 2
                If Sin(dMid) / dMid > dRatio Then
                    dLow = dMid
                Else
                    dHigh = dMid
                End If
            Next
            Dim dDelta As Double = dLow + dHigh
            Return New Double() {dArc / dDelta, dDelta}
        End Function

        ''' <summary>The arc from (dX, dY) whose chord runs in the direction dChordDegrees.</summary>
        Private Function CurveByChord(ByVal dX As Double, ByVal dY As Double, ByVal dChordDegrees As Double, ByVal bLeft As Boolean, _
                                      ByVal dCurve() As Double) As ISegment
            If dCurve Is Nothing Then Return Nothing
            Dim dRadius As Double = dCurve(0)
            Dim dDelta As Double = dCurve(1)
            Dim dChord As Double = 2 * dRadius * Sin(dDelta / 2)
            Dim dA As Double = dChordDegrees * PI / 180
            ' The chord's direction and the normal to its left, in X and Y.
            Dim ux As Double = Sin(dA), uy As Double = Cos(dA)
            Dim nx As Double = -uy, ny As Double = ux
            If Not bLeft Then
                nx = -nx : ny = -ny
            End If
            ' The centre lies off the chord's middle by r cos(delta / 2), towards the turn (past
            ' half a circle, cos is negative and it lies the other way).
            Dim dOff As Double = dRadius * Cos(dDelta / 2)

            Dim pFrom As IPoint = New ESRI.ArcGIS.Geometry.Point
            pFrom.PutCoords(dX, dY)
            Dim pTo As IPoint = New ESRI.ArcGIS.Geometry.Point
            pTo.PutCoords(dX + dChord * ux, dY + dChord * uy)
            Dim pCenter As IPoint = New ESRI.ArcGIS.Geometry.Point
            pCenter.PutCoords(dX + dChord * ux / 2 + dOff * nx, dY + dChord * uy / 2 + dOff * ny)

            Dim pArc As ICircularArc = New CircularArc
            If bLeft Then
                pArc.PutCoords(pCenter, pFrom, pTo, esriArcOrientation.esriArcCounterClockwise)
            Else
                pArc.PutCoords(pCenter, pFrom, pTo, esriArcOrientation.esriArcClockwise)
            End If
            Return pArc
        End Function

        ''' <summary>The arc going on from the end of pSegment along its end direction.</summary>
        Private Function CurveByTangent(ByVal pSegment As ISegment, ByVal bLeft As Boolean, ByVal dCurve() As Double) As ISegment
            If dCurve Is Nothing Or pSegment Is Nothing Then Return Nothing
            Dim dTurn As Double = dCurve(1) * 90 / PI
            Dim dChord As Double
            If bLeft Then
                dChord = EndDirection(pSegment) - dTurn
            Else
                dChord = EndDirection(pSegment) + dTurn
            End If
            Dim pEnd As IPoint = pSegment.ToPoint
            Return CurveByChord(pEnd.X, pEnd.Y, Normal360(dChord), bLeft, dCurve)
        End Function

    End Module
End Namespace
