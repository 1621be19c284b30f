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
                    If lTableCountX < 100 Then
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
                                    End If


                                End If

                            Next iSeg
                            ' Deletion follows all of this feature's segments, whatever each
                            ' insert returned.
                            pFet.Delete()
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


                    If lTableCountX < 100 Then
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

                ' Any error, including one from AddField, is caught and dropped, so the caller
                ' gets no sign that a field was not added.
                pFeatureClass.AddField(pField)
            Catch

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
                    pNewSeg = ET_CreateLine(pOldE, pOldN, pNewDir, pNewDist)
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

    End Module
End Namespace
