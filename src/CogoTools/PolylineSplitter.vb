' Splits polyline features into pieces, writes each piece back as a new feature and deletes the
' original once all its pieces are inserted. ET_SplitInPoint2 cuts one feature at points chosen by
' an option. ET_SplitWithPolyline2 cuts every feature that a cutting line meets, with
' ET_GetFeaturesToSplit2 finding where they meet. Both hand ratio positions along the line to
' ET_DoSplitPolylineLocal2, which cuts the line and passes each piece, in order from its start, to
' ET_InsertSplitFeature to fill its attributes from a rule dictionary keyed by field name; a
' per-field running value carries from/to ranges from piece to piece, so the pieces of one feature
' must be inserted in that order. Option Strict Off lets geometries be assigned to their other
' interfaces, such as polyline to point collection, curve or proximity operator, without explicit
' casts.
Option Strict Off
Option Explicit On
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.EditorExt
Imports CytaRen

Namespace CogoTools
Partial Module PolylineSplitter

#Region "Split Line Feature With Point"

    ''' <summary>
    ''' Splits the feature taken from pFeatureCursor at the point or points that sOption selects and
    ''' replaces it with the pieces; returns False after a message box whenever the line is refused
    ''' or an error occurs.
    ''' </summary>
    Public Function ET_SplitInPoint2(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal pPoint As IPoint, ByVal pRefresh As IInvalidArea, ByVal sOption As String, _
                                    ByVal dFuzzy As Double, ByVal pSRef As ISpatialReference, ByVal pMapSRef As ISpatialReference, _
                                    ByVal pEnv1 As IEnvelope, ByVal pApp As ESRI.ArcGIS.Framework.IApplication, ByVal bOver As Boolean, Optional ByVal dSplitLength As Double = 0) As Boolean
        Dim pBagGeometry As IGeometryCollection
        Dim pInsertFeatureCursor As IFeatureCursor = Nothing
        Dim pInsertFeatureBuffer As IFeatureBuffer = Nothing
        Dim pFeature As IFeature
        Dim pPointColl As IPointCollection
        Dim vPoints() As etVertex
        Dim bSuccess As Boolean
        Dim pGeometrycollection As IGeometryCollection
        Dim dLength2 As Double
        Dim pFeatureClass As IFeatureClass
        Dim pOrigPolyline As IPolyline
        Dim bWithinTolerance As Boolean
        Dim bSRIsEqual As Boolean
        Dim pProxOp As IProximityOperator
        Dim pNearestPoint As IPoint
        Dim pPointTemp As IPointCollection
        Dim updateDic As Dictionary(Of String, AppContext.attRulesX)
        Dim pFLayerCount As Integer
        Dim layerSRef As ISpatialReference
        Dim bRegistered As Boolean
        Dim msgbtn As MsgBoxResult

        Try
            pFeatureClass = pFLayer.FeatureClass
            pFLayerCount = pFeatureClass.FeatureCount(Nothing)

            ' The rule dictionary depends on the licence: only an unregistered licence on a class
            ' of 100 or more features gets the limited dictionary from AttributeUtilities, and
            ' every other case gets the full one.
            bRegistered = KeyData.CheckLicence(KeyData.GetLicenceLevel())
            If bRegistered Then
                updateDic = ET_GetAttDic(pFLayer.Name)
            ElseIf pFLayerCount >= 100 Then
                updateDic = AttributeUtilities.ET_GetAttDicLimited(pFLayer.Name)
            Else
                updateDic = ET_GetAttDic(pFLayer.Name)
            End If

            ' Only this first feature from the cursor is split; any further features in the cursor
            ' are left as they are.
            pFeature = pFeatureCursor.NextFeature
            pOrigPolyline = pFeature.Shape

            ' get feature spatial reference to project the split points into
            layerSRef = pOrigPolyline.SpatialReference
            ' Only the ByRef flag decides here: a point from a different coordinate system is
            ' refused, while one that differs only in tolerance, resolution or domains is
            ' accepted.
            bSRIsEqual = ET_SrRefIsEqual(pSRef, layerSRef, bWithinTolerance)
            If bWithinTolerance = False Then
                msgbtn = MsgBox(StringTable.GetString(22410), MsgBoxStyle.OkOnly)
                ET_SplitInPoint2 = False
                Exit Function
            Else
                ' The old shape is added to the invalid area so the display is redrawn where the
                ' line was.
                pRefresh.Add(pOrigPolyline)
            End If

            ' Under Option Strict Off these plain assignments give the polyline's point-collection
            ' and geometry-collection interfaces.
            pPointColl = pOrigPolyline
            pGeometrycollection = pOrigPolyline

            ' Exit if the polyline has more than one part.
            If pGeometrycollection.GeometryCount > 1 Then
                msgbtn = MsgBox(StringTable.GetString(18818), MsgBoxStyle.OkOnly)
                ET_SplitInPoint2 = False
                Exit Function
            End If

            ' One slot serves every option that yields a single split point; the vertex option
            ' replaces the whole array.
            ReDim vPoints(0)

            ' sOption is compared with entries from the string table, so it must match one of them
            ' exactly; with no match vPoints(0) stays Nothing and no cut is made.
            Select Case sOption
                Case StringTable.GetString(9124)
                    ' Get geometry nearest to mouse location and calculate distance and position
                    vPoints(0) = New etVertex(0, 0, 0, 0, -1, -1)
                    ' Nearest point anywhere on the line's segments, not extended past its ends,
                    ' so the cut can fall inside a segment.
                    pProxOp = pOrigPolyline
                    pNearestPoint = pProxOp.ReturnNearestPoint(pPoint, esriSegmentExtension.esriNoExtension)

                    'set attributes to break up geometry
                    vPoints(0).X = pNearestPoint.X
                    vPoints(0).Y = pNearestPoint.Y
                    '   determine some important characteristics of the polyline
                    vPoints(0).Pos = GeometryBuilder.ET_GetFraction(pOrigPolyline, pNearestPoint, esriSegmentExtension.esriNoExtension, True, StringTable.GetString(17533))
                Case StringTable.GetString(24316)
                    vPoints(0) = New etVertex(0, 0, 0, 0, -1, -1)
                    ' Copying the line's vertices into a multipoint makes the proximity query
                    ' return the nearest existing vertex rather than a point on a segment.
                    pPointTemp = New MultipointClass

                    pPointTemp.AddPointCollection(pPointColl)
                    pProxOp = pPointTemp
                    pNearestPoint = pProxOp.ReturnNearestPoint(pPoint, esriSegmentExtension.esriNoExtension)

                    'set attributes to break up geometry
                    vPoints(0).X = pNearestPoint.X
                    vPoints(0).Y = pNearestPoint.Y
                    '   determine some important characteristics of the polyline
                    vPoints(0).Pos = GeometryBuilder.ET_GetFraction(pOrigPolyline, pNearestPoint, esriSegmentExtension.esriNoExtension, True, StringTable.GetString(17533))
                Case StringTable.GetString(24329)
                    vPoints(0) = New etVertex(0, 0, 0, 0, -1, -1)
                    pNearestPoint = New PointClass
                    ' Ratio 0.5 with asRatio True is the point halfway along the length, so Pos
                    ' can be set directly without ET_GetFraction.
                    pOrigPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, 0.5, True, pNearestPoint)

                    'set attributes to break up geometry
                    vPoints(0).X = pNearestPoint.X
                    vPoints(0).Y = pNearestPoint.Y
                    '   determine some important characteristics of the polyline
                    vPoints(0).Pos = 0.5
                Case StringTable.GetString(24342)
                    ' Every interior vertex becomes a cut carrying its own Z and M; a two-vertex
                    ' line yields an empty array and is reinserted whole as one piece.
                    vPoints = ET_GetSidePoints(pOrigPolyline, False)
                Case StringTable.GetString(15527)
                    vPoints(0) = New etVertex(0, 0, 0, 0, -1, -1)

                    dLength2 = pOrigPolyline.Length

                    ' A zero-length line cannot give a ratio, so it is refused before the division
                    ' below.
                    Select Case dLength2
                        Case 0
                            msgbtn = MsgBox(StringTable.GetString(24365), MsgBoxStyle.OkOnly)
                            ET_SplitInPoint2 = False
                            Exit Function
                    End Select

                    Dim dPositionL As Double
                    ' The distance from the start as a ratio of the length: 30 along a 120-long
                    ' line gives 0.25, while a distance past the end gives more than 1 and is
                    ' refused.
                    dPositionL = dSplitLength / dLength2
                    If dPositionL > 1 Then
                        msgbtn = MsgBox(StringTable.GetString(18384), MsgBoxStyle.OkOnly)
                        ET_SplitInPoint2 = False
                        Exit Function
                    End If

                    pNearestPoint = New PointClass
                    ' QueryPoint at that ratio gives the coordinates, and ET_GetFraction then
                    ' recomputes Pos from the point found.
                    pOrigPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, dPositionL, True, pNearestPoint)
                    vPoints(0).X = pNearestPoint.X
                    vPoints(0).Y = pNearestPoint.Y
                    '   determine some important characteristics of the polyline
                    vPoints(0).Pos = GeometryBuilder.ET_GetFraction(pOrigPolyline, pNearestPoint, esriSegmentExtension.esriNoExtension, True, StringTable.GetString(17533))
            End Select

            ' Table to hold the polyline pieces.
            pBagGeometry = New GeometryBagClass
            ' Create an insert cursor and a feature buffer
            pInsertFeatureCursor = pFeatureClass.Insert(True)
            ' The buffered insert cursor and this single buffer are shared by every piece; the
            ' Finally block releases both on every exit, including the Exit Function calls inside
            ' Try.
            pInsertFeatureBuffer = pFeatureClass.CreateFeatureBuffer
            bSuccess = ET_DoSplitPolylineLocal2(pInsertFeatureCursor, pInsertFeatureBuffer, pFeature, vPoints, updateDic, pFeatureClass, dFuzzy, bOver)
            If bSuccess Then
                ' The original is deleted only when all its pieces were inserted; if any insert
                ' fails it stays and False is returned.
                pFeature.Delete()
            End If

            ET_SplitInPoint2 = bSuccess
            Exit Function

        Catch ex As Exception
            ' Any exception from the steps above ends here with False.
            msgbtn = MsgBox(Err.Description & StringTable.GetString(24408), MsgBoxStyle.OkOnly)
            ET_SplitInPoint2 = False
            Exit Function
        Finally
            ET_ReleaseObject(pInsertFeatureCursor)
            ET_ReleaseObject(pInsertFeatureBuffer)
        End Try
    End Function

    ''' <summary>
    ''' Cuts pOrigFeature's line at the Pos ratios in vPoints and inserts one feature per piece
    ''' through the given cursor and buffer, in order from the line's start; returns False on the
    ''' first failed insert or on any error.
    ''' </summary>
    Public Function ET_DoSplitPolylineLocal2(ByVal pInsertFeatureCursor As IFeatureCursor, ByVal pInsertFeatureBuffer As IFeatureBuffer, ByVal pOrigFeature As IFeature, _
                                            ByVal vPoints() As etVertex, ByVal updateDic As Dictionary(Of String, AppContext.attRulesX), ByVal pFeatureClass As IFeatureClass, ByVal dFuzzy As Double, _
                                            ByVal bOver As Boolean) As Boolean
        On Error GoTo ErrHandler
        Dim pSubCurve As ICurve
        Dim dPosition() As Double
        Dim pPoint As IPoint
        Dim bZAware As Boolean
        Dim pZAware As IZAware
        Dim bMAware As Boolean
        Dim pMAware As IMAware
        Dim iK As Integer
        Dim iPos As Integer
        Dim pPolyline As IPolyline
        Dim curToPoint As IPoint
        Dim pPolycurve As IPolycurve2
        Dim iEditOpSeq As Integer
        Dim oriPolylineLen As Double
        Dim curFromPosition As Double
        Dim curToPosition As Double
        Dim curDic As Dictionary(Of String, Integer)
        Dim attField As String

        ' iEditOpSeq only records how far the method got, so the error message can report the step
        ' at which it stopped.
        iEditOpSeq = 1

        pPolyline = pOrigFeature.Shape
        pZAware = pPolyline
        pMAware = pPolyline
        ' The original's Z and M awareness is copied onto every new end point so the points match
        ' the pieces' geometry.
        bZAware = pZAware.ZAware
        bMAware = pMAware.MAware
        oriPolylineLen = pPolyline.Length

        'sort vertices
        iPos = UBound(vPoints)

        ' Correct Order of Vertecies
        If iPos > 0 Then
            ' Array.Sort with two arrays reorders vPoints by Pos, so callers may pass cuts in any
            ' order; a Nothing entry keys as 0 and is skipped in the loop below.
            Dim dArr() As Double
            ReDim dArr(iPos)
            For iK = 0 To iPos
                If Not vPoints(iK) Is Nothing Then
                    dArr(iK) = vPoints(iK).Pos
                End If
            Next iK
            Array.Sort(dArr, vPoints)
        End If
        ' Only slots 0 and 1 are read by ET_InsertSplitFeature: the start and end ratio of the
        ' current piece.
        ReDim dPosition(2)
        curFromPosition = 0
        ' cast to polycurve
        pPolycurve = pPolyline

        ' One running value per rule field, starting at 0, shared by all pieces of this feature
        ' through ET_InsertSplitFeature's ByRef parameter.
        curDic = New Dictionary(Of String, Integer)
        For Each attField In updateDic.Keys
            curDic.Add(attField, 0)
        Next

        ' pPoint holds the start of the next piece: first the line's own start point, then each
        ' cut point in turn.
        pPoint = pPolyline.FromPoint

        iEditOpSeq = 2

        For iK = 0 To UBound(vPoints)

            If Not vPoints(iK) Is Nothing Then
                curToPosition = vPoints(iK).Pos
                ' make no sense to split with 0 or 1
                If curToPosition > 0 And curToPosition < 1 Then
                    iEditOpSeq = 21
                    pSubCurve = Nothing
                    ' GetSubcurve with asRatio True takes the stretch between the previous cut and
                    ' this one; cuts at 0.25 and 0.6 on a 120-long line give pieces 0–30, 30–72
                    ' and, after the loop, 72–120.
                    pPolycurve.GetSubcurve(curFromPosition, curToPosition, True, pSubCurve)

                    ' An empty subcurve inserts nothing and leaves curFromPosition and pPoint
                    ' unchanged, so the next piece starts from the same place.
                    If Not pSubCurve.IsEmpty Then
                        iEditOpSeq = 22
                        Dim newTodoPoint As IPoint

                        ' The piece's end is set to the cut's exact X and Y, so adjoining pieces
                        ' share identical coordinates at the cut.
                        newTodoPoint = New PointClass
                        newTodoPoint.PutCoords(vPoints(iK).X, vPoints(iK).Y)
                        pZAware = newTodoPoint
                        pZAware.ZAware = bZAware
                        If bZAware Then
                            ' A Z that rounds to 0 at five decimals counts as not given, and the
                            ' subcurve's own end Z is used instead; M follows the same rule below.
                            If Math.Round(vPoints(iK).Z, 5) <> 0 Then
                                newTodoPoint.Z = vPoints(iK).Z
                            Else
                                newTodoPoint.Z = pSubCurve.ToPoint.Z
                            End If
                        End If

                        pMAware = newTodoPoint
                        pMAware.MAware = bMAware
                        If bMAware Then
                            If Math.Round(vPoints(iK).M, 5) <> 0 Then
                                newTodoPoint.M = vPoints(iK).M
                            Else
                                newTodoPoint.M = pSubCurve.ToPoint.M
                            End If
                        End If

                        ' Both ends are replaced: the start with the previous cut point (or the
                        ' line's start), the end with this cut point.
                        pSubCurve.FromPoint = pPoint
                        pSubCurve.ToPoint = newTodoPoint
                        If bMAware Then pSubCurve = ET_InterpolateMs(pSubCurve)

                        dPosition(0) = curFromPosition
                        dPosition(1) = curToPosition

                        ' -1 means the insert failed; the method stops at once and returns False,
                        ' which makes callers keep the original feature.
                        If ET_InsertSplitFeature(pInsertFeatureCursor, pInsertFeatureBuffer, dPosition, updateDic, curDic, pOrigFeature, pSubCurve, bOver) = -1 Then
                            ET_DoSplitPolylineLocal2 = False
                            Exit Function
                        End If

                        iEditOpSeq = 26
                        curFromPosition = curToPosition
                        ' now redefine ToPoint in todoPoints
                        pPoint = New PointClass
                        pPoint.PutCoords(vPoints(iK).X, vPoints(iK).Y)
                        pZAware = pPoint
                        pZAware.ZAware = bZAware
                        If bZAware Then
                            If Math.Round(vPoints(iK).Z, 5) <> 0 Then
                                pPoint.Z = vPoints(iK).Z
                            Else
                                pPoint.Z = pSubCurve.ToPoint.Z
                            End If
                        End If

                        iEditOpSeq = 27
                        pMAware = pPoint
                        pMAware.MAware = bMAware
                        If bMAware Then
                            If Math.Round(vPoints(iK).M, 5) <> 0 Then
                                pPoint.M = vPoints(iK).M
                            Else
                                pPoint.M = pSubCurve.ToPoint.M
                            End If
                        End If
                    End If
                End If
            End If
        Next iK

        iEditOpSeq = 4
        ' The tail from the last accepted cut to the end is added unless it comes back empty; with
        ' no accepted cut it is the whole line, so the feature is replaced by one copy of itself.
        If curFromPosition < 1 Then
            dPosition(0) = curFromPosition
            dPosition(1) = 1

            curToPoint = pPolyline.ToPoint
            pSubCurve = Nothing
            pPolycurve.GetSubcurve(curFromPosition, 1, True, pSubCurve)
            ' The tail starts at the last cut point and ends at the original line's own end point.
            pSubCurve.FromPoint = pPoint
            pSubCurve.ToPoint = curToPoint
            If bMAware Then pSubCurve = ET_InterpolateMs(pSubCurve)
            iEditOpSeq = 5
            ' An empty tail skips the insert, and the method still returns True.
            If (pSubCurve.IsEmpty) Then
                GoTo FeatureDoneLocal
            Else
                If ET_InsertSplitFeature(pInsertFeatureCursor, pInsertFeatureBuffer, dPosition, updateDic, curDic, pOrigFeature, pSubCurve, bOver) = -1 Then
                    ET_DoSplitPolylineLocal2 = False
                    Exit Function
                End If
            End If
        End If

FeatureDoneLocal:
        iEditOpSeq = 6
        ET_DoSplitPolylineLocal2 = True
        Exit Function

' Any runtime error jumps here through On Error GoTo; the message carries iEditOpSeq, so 21, for
' example, means the error was raised while taking a subcurve.
ErrHandler:
        ET_DoSplitPolylineLocal2 = False
        MsgBox(Err.Description & StringTable.GetString(24443) & iEditOpSeq)
        Exit Function

    End Function

    ''' <summary>
    ''' Fills the buffer with one piece's shape and attributes and inserts it; rAr holds the piece's
    ''' start and end ratios, and curDic carries each range field's running value between pieces of
    ''' one feature. Returns InsertFeature's result, the new object ID, or -1 after a message if
    ''' anything throws.
    ''' </summary>
    Public Function ET_InsertSplitFeature(ByVal pInsertFeatureCursor As IFeatureCursor, _
            ByVal pInsertFeatureBuffer As IFeatureBuffer, ByVal rAr As Double(), ByVal updateDic As Dictionary(Of String, AppContext.attRulesX), ByRef curDic As Dictionary(Of String, Integer), _
            ByVal pOrigFeature As IFeature, ByVal pPolyline As IPolyline, ByVal bOver As Boolean) As Integer
        Dim pLengthTemp As Double
        Dim pOrigLen As Double
        Dim dRatio As Double
        Dim l0 As Double
        Dim l1 As Double
        Dim oriFidx As Integer
        Dim splitMode As String
        Dim attField As String
        Dim attValue As String
        Dim relAttField As String
        Dim relAttFidx As Integer
        Dim insFidx As Integer
        Dim origPairFidx As Integer
        Dim dPosition0 As Integer
        Dim dPosition1 As Integer
        Dim dPartLength As Double
        Dim dMinPos As Integer
        Dim pLineFeature As IPolyline

        Try
            pLineFeature = pOrigFeature.Shape

            pLengthTemp = pPolyline.Length
            pOrigLen = pLineFeature.Length
            ' dRatio is the piece's share of the original length: a 30-long piece of a 120-long
            ' line gives 0.25.
            dRatio = pLengthTemp / pOrigLen

            l0 = rAr(0)
            l1 = rAr(1)

            pInsertFeatureBuffer.Shape = pPolyline

            For Each attField In updateDic.Keys
                oriFidx = pInsertFeatureBuffer.Fields.FindField(attField)
                relAttFidx = pOrigFeature.Fields.FindField(attField)

                ' A rule applies only when the field exists in both the buffer and the original
                ' and the buffer's field is editable.
                If oriFidx <> -1 And relAttFidx <> -1 Then
                    If pInsertFeatureBuffer.Fields.Field(oriFidx).Editable Then

                        splitMode = updateDic.Item(attField).split

                        Select Case splitMode
                            Case StringTable.GetString(24500) ' Null
                                pInsertFeatureBuffer.Value(oriFidx) = DBNull.Value
                            Case StringTable.GetString(24511) ' duplicate
                                ET_DuplicateAttTemplate(pInsertFeatureBuffer, pOrigFeature, relAttFidx, oriFidx)
                            Case StringTable.GetString(14094) 'Proportional value
                                If IsNumeric(pOrigFeature.Value(relAttFidx)) = True Then
                                    ' A value of 100 on a piece with ratio 0.25 becomes 25; a
                                    ' non-numeric value is copied unchanged instead.
                                    pInsertFeatureBuffer.Value(oriFidx) = (CDbl(pOrigFeature.Value(relAttFidx)) * dRatio)
                                Else
                                    ET_DuplicateAttTemplate(pInsertFeatureBuffer, pOrigFeature, relAttFidx, oriFidx)
                                End If
                            Case Else
                                ' Any other rule text is a range rule: this field and its pair
                                ' field hold a from and a to value that are shared out along the
                                ' pieces.
                                attValue = splitMode
                                relAttField = updateDic.Item(attField).pair
                                If pOrigFeature.Fields.FindField(relAttField) > 0 Then
                                    insFidx = pInsertFeatureBuffer.Fields.FindField(relAttField)
                                    origPairFidx = pOrigFeature.Fields.FindField(relAttField)

                                    If IsNumeric(pOrigFeature.Value(relAttFidx)) = True And IsNumeric(pOrigFeature.Value(origPairFidx)) = True Then
                                        ' CInt rounds both ends to integers, so the ranges are
                                        ' worked out in whole numbers.
                                        dPosition0 = CInt(pOrigFeature.Value(relAttFidx))
                                        dPosition1 = CInt(pOrigFeature.Value(origPairFidx))

                                        ' Zero on the first piece means the field has not been seeded yet, so the
                                        ' first piece starts at the original from-value. Later
                                        ' pieces continue from the running value left by the
                                        ' previous piece.
                                        If curDic(attField) = 0 And l0 = 0 Then
                                            curDic(attField) = dPosition0
                                        End If

                                        ' dPartLength is the size of the whole original range,
                                        ' whatever its direction.
                                        dPartLength = Math.Abs(dPosition1 - dPosition0)

                                        If dPosition0 < dPosition1 Then
                                            ' ascending range
                                            Select Case attValue
                                                Case StringTable.GetString(23880)
                                                    ' The piece's share of the range is floored to a
                                                    ' multiple of 2 for this rule and to a whole number
                                                    ' otherwise: a range of 100 with ratio 0.375 gives
                                                    ' 37.5, so 36 here and 37 in the other branch.
                                                    dMinPos = CInt(dPartLength * dRatio - (dPartLength * dRatio) Mod 2)
                                                Case Else
                                                    dMinPos = CInt(dPartLength * dRatio - (dPartLength * dRatio) Mod 1)
                                            End Select

                                            ' The piece starts at the running value; the last
                                            ' piece (end ratio 1) always ends at the original
                                            ' to-value, so rounding leaves no shortfall at the
                                            ' end.
                                            pInsertFeatureBuffer.Value(oriFidx) = curDic(attField)
                                            If l1 = 1 Then
                                                pInsertFeatureBuffer.Value(insFidx) = dPosition1
                                            Else
                                                pInsertFeatureBuffer.Value(insFidx) = curDic(attField) + dMinPos
                                            End If

                                            ' only if overwriting is activated
                                            If bOver = True Then
                                                ' With overwriting on, the next piece starts where
                                                ' this one ends, so neighbours share a boundary
                                                ' value: 100 to 200 at ratio 0.4 gives 100–140, then
                                                ' 140–200.
                                                curDic(attField) = curDic(attField) + dMinPos
                                            Else
                                                ' Otherwise the next piece starts one step past this
                                                ' end, 2 for this rule and 1 for the others, never
                                                ' beyond the to-value: 100–140, then 141–200.
                                                Select Case attValue
                                                    Case StringTable.GetString(23880)
                                                        If curDic(attField) + dMinPos + 2 <= dPosition1 Then
                                                            curDic(attField) = curDic(attField) + dMinPos + 2
                                                        Else
                                                            curDic(attField) = dPosition1
                                                        End If
                                                    Case Else
                                                        If curDic(attField) + dMinPos + 1 <= dPosition1 Then
                                                            curDic(attField) = curDic(attField) + dMinPos + 1
                                                        Else
                                                            curDic(attField) = dPosition1
                                                        End If
                                                End Select
                                            End If
                                        Else
                                            ' descending range
                                            Select Case attValue
                                                ' Descending ranges mirror the ascending case,
                                                ' subtracting steps and never going below the
                                                ' to-value: 200 to 100 at ratio 0.4 gives 200–160,
                                                ' then 159–100 without overwriting.
                                                Case StringTable.GetString(23880)
                                                    dMinPos = CInt(dPartLength * dRatio - (dPartLength * dRatio) Mod 2)
                                                Case Else
                                                    dMinPos = CInt(dPartLength * dRatio - (dPartLength * dRatio) Mod 1)
                                            End Select

                                            pInsertFeatureBuffer.Value(oriFidx) = curDic(attField)
                                            If l1 = 1 Then
                                                pInsertFeatureBuffer.Value(insFidx) = dPosition1
                                            Else
                                                pInsertFeatureBuffer.Value(insFidx) = curDic(attField) - dMinPos
                                            End If

                                            ' only if overwriting is activated
                                            If bOver = True Then
                                                curDic(attField) = curDic(attField) - dMinPos
                                            Else
                                                Select Case attValue
                                                    Case StringTable.GetString(23880)
                                                        If curDic(attField) - dMinPos - 2 >= dPosition1 Then
                                                            curDic(attField) = curDic(attField) - dMinPos - 2
                                                        Else
                                                            curDic(attField) = dPosition1
                                                        End If
                                                    Case Else
                                                        If curDic(attField) - dMinPos - 1 >= dPosition1 Then
                                                            curDic(attField) = curDic(attField) - dMinPos - 1
                                                        Else
                                                            curDic(attField) = dPosition1
                                                        End If
                                                End Select
                                            End If
                                        End If

                                    Else
                                        ' If either end is not numeric, both fields are copied
                                        ' unchanged.
                                        ET_DuplicateAttTemplate(pInsertFeatureBuffer, pOrigFeature, relAttFidx, oriFidx)
                                        ET_DuplicateAttTemplate(pInsertFeatureBuffer, pOrigFeature, origPairFidx, insFidx)
                                    End If

                                Else

                                    ' Without a pair field on the original, only this field is
                                    ' copied.
                                    ET_DuplicateAttTemplate(pInsertFeatureBuffer, pOrigFeature, relAttFidx, oriFidx)

                                End If
                        End Select
                    End If
                End If

            Next

            ' InsertFeature writes the buffer's current contents as a new row, so the same buffer
            ' can be refilled for the next piece.
            ET_InsertSplitFeature = pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)

        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(24520))
            ET_InsertSplitFeature = -1
        End Try

    End Function


    ''' <summary>
    ''' Splits every feature from pFeatureCursor that pSplitPolyline crosses or overlaps, replacing
    ''' each with its pieces; returns False when nothing is met or on an error, True once every met
    ''' feature was processed.
    ''' </summary>
    Public Function ET_SplitWithPolyline2(ByVal pFLayer As IFeatureLayer, ByVal pFeatureCursor As IFeatureCursor, ByVal pSplitPolyline As IPolyline, _
                                          ByVal fCount As Integer, ByVal pRefresh As IInvalidArea, ByVal dFuzzy As Double, ByVal bOver As Boolean) As Boolean
        Dim pFeature As IFeature
        Dim iFIDCounter As Integer
        Dim intMaxCount As Integer
        Dim iVertexCounter As Integer
        Dim vVertexBag() As etVertex
        Dim oriOID As Long
        Dim oriPLine As IPolyline
        Dim oidFeatureDic As Dictionary(Of Integer, IFeature)
        Dim oidFArr() As Integer
        Dim i As Integer
        Dim prevOriOID As Integer
        Dim pFeatureClass As IFeatureClass
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pStepProgressor As ESRI.ArcGIS.esriSystem.IStepProgressor
        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim bSplitResult As Boolean
        Dim pInsertFeatureCursor As IFeatureCursor = Nothing
        Dim pInsertFeatureBuffer As IFeatureBuffer = Nothing
        Dim updateDic As Dictionary(Of String, AppContext.attRulesX)
        Dim pFeat As IFeature
        Dim iProgSplitCount As Integer

        Try
            ' Unlike ET_SplitInPoint2, the full rule dictionary is used here whatever the licence.
            updateDic = ET_GetAttDic(pFLayer.Name)
            pFeatureClass = pFLayer.FeatureClass

            'Set Step progressor
            Dim dAreaOfInterest As Double
            dAreaOfInterest = ET_AreaOfInterest(pFeatureClass)
            ' intMaxCount first holds a decimal count derived from the class extent and is later
            ' reused for the last index of the vertex array.
            intMaxCount = ET_SetMaxCount(dAreaOfInterest)

            pApp = AppContext.MxApplication
            pStatusBar = pApp.StatusBar
            pStepProgressor = pStatusBar.ProgressBar
            Dim iProg As Integer
            ' The step is 1% of fCount: 300 features step by 3 over a range of 1 to 301.
            iProg = CInt((fCount / 100))
            With pStepProgressor
                .MinRange = 1
                .MaxRange = fCount + 1
                .StepValue = iProg
            End With

            'get oid features dictionary
            oidFeatureDic = New Dictionary(Of Integer, IFeature)

            Dim Keys As Integer

            iProgSplitCount = 11   ' Used to measure progress of code for error handler

            iVertexCounter = 0
            iFIDCounter = 0

            ' Iterate through the features
            pFeat = pFeatureCursor.NextFeature
            ' Each feature with a non-empty shape is kept by OID for the later split, and its
            ' shape marks an area to redraw; others are skipped.
            Do While Not pFeat Is Nothing
                If Not pFeat.Shape Is Nothing Then
                    oriPLine = pFeat.ShapeCopy
                    If Not oriPLine.IsEmpty Then
                        pRefresh.Add(oriPLine)
                        Keys = pFeat.OID
                        oidFeatureDic.Add(Keys, pFeat)
                    End If
                End If
                ' The progress bar moves only while the counter is below fCount.
                If iFIDCounter < fCount Then
                    pStepProgressor.Position = iFIDCounter
                    pStepProgressor.Message = StringTable.GetString(22768) & Str(iFIDCounter)
                    pStepProgressor.Step()
                    pStepProgressor.Show()
                End If
                pFeat = pFeatureCursor.NextFeature
                iFIDCounter = iFIDCounter + 1
            Loop

            iProgSplitCount = 20
            pStepProgressor.Hide()

            ' Each returned vertex carries in FID the OID of the feature it cuts, which is the key
            ' into oidFeatureDic.
            vVertexBag = ET_GetFeaturesToSplit2(oidFeatureDic, pSplitPolyline, intMaxCount)

            ' An empty result means no feature met the cutting line, and the method ends before
            ' any insert cursor is opened.
            If UBound(vVertexBag) < 0 Then
                ET_SplitWithPolyline2 = False
                Exit Function
            End If

            ' Split
            intMaxCount = UBound(vVertexBag)
            ' Sorting by FID groups each feature's cuts together; their order within a group does
            ' not matter because ET_DoSplitPolylineLocal2 sorts by Pos. A single vertex needs no
            ' sort.
            If intMaxCount > 0 Then
                ReDim oidFArr(intMaxCount)
                For i = 0 To intMaxCount
                    If Not vVertexBag(i) Is Nothing Then
                        oidFArr(i) = vVertexBag(i).FID
                    End If
                Next

                Array.Sort(oidFArr, vVertexBag)
            End If

            'Create a cursor to insert features
            pInsertFeatureCursor = pFeatureClass.Insert(True)
            pInsertFeatureBuffer = pFeatureClass.CreateFeatureBuffer

            iProgSplitCount = 22
            i = 0
            ' loopTime tracks the last index still needed, so each new group array fits the
            ' remaining vertices: 5 vertices with a first group of 2 give 4 - 2 = 2, that is three
            ' slots.
            Dim loopTime As Integer = UBound(vVertexBag)
            Dim newVVertexBag() As etVertex
            ReDim newVVertexBag(loopTime)
            Dim newCounter As Integer
            newCounter = 0
            ' Vertices are copied into newVVertexBag while their FID matches prevOriOID; when it
            ' changes, the gathered group splits that feature and a new group begins.
            For iVertexCounter = 0 To UBound(vVertexBag)
                If iVertexCounter = 0 Then
                    prevOriOID = vVertexBag(iVertexCounter).FID
                    newVVertexBag(newCounter) = New etVertex(0, 0, 0, 0, -1, -1)
                    newVVertexBag(newCounter).X = vVertexBag(iVertexCounter).X
                    newVVertexBag(newCounter).Y = vVertexBag(iVertexCounter).Y
                    newVVertexBag(newCounter).Pos = vVertexBag(iVertexCounter).Pos
                    newVVertexBag(newCounter).FID = vVertexBag(iVertexCounter).FID
                    newCounter = newCounter + 1
                    Continue For
                End If

                oriOID = vVertexBag(iVertexCounter).FID
                Select Case oriOID
                    Case prevOriOID
                        newVVertexBag(newCounter) = New etVertex(0, 0, 0, 0, -1, -1)
                        newVVertexBag(newCounter).X = vVertexBag(iVertexCounter).X
                        newVVertexBag(newCounter).Y = vVertexBag(iVertexCounter).Y
                        newVVertexBag(newCounter).Pos = vVertexBag(iVertexCounter).Pos
                        newVVertexBag(newCounter).FID = vVertexBag(iVertexCounter).FID
                        newCounter = newCounter + 1
                    Case Else
                        'select cases: normal oids have one vertex, but two-vertex ones have two cases; Can be circled, with sameID.
                        ReDim Preserve newVVertexBag(newCounter - 1)
                        pFeature = oidFeatureDic(prevOriOID)
                        bSplitResult = ET_DoSplitPolylineLocal2(pInsertFeatureCursor, pInsertFeatureBuffer, pFeature, newVVertexBag, updateDic, pFeatureClass, dFuzzy, bOver)

                        If bSplitResult = True Then
                            ' A feature is deleted only when all its pieces were inserted.
                            pFeature.Delete()
                        End If
                        loopTime = loopTime - newCounter
                        ReDim newVVertexBag(loopTime)
                        prevOriOID = vVertexBag(iVertexCounter).FID
                        newCounter = 0

                        newVVertexBag(newCounter) = New etVertex(0, 0, 0, 0, -1, -1)
                        newVVertexBag(newCounter).X = vVertexBag(iVertexCounter).X
                        newVVertexBag(newCounter).Y = vVertexBag(iVertexCounter).Y
                        newVVertexBag(newCounter).Pos = vVertexBag(iVertexCounter).Pos
                        newVVertexBag(newCounter).FID = vVertexBag(iVertexCounter).FID
                        newCounter = newCounter + 1

                End Select
            Next iVertexCounter
            ' The last group is never closed inside the loop, so it is split here.
            ReDim Preserve newVVertexBag(newCounter - 1)
            pFeature = oidFeatureDic(prevOriOID)

            bSplitResult = ET_DoSplitPolylineLocal2(pInsertFeatureCursor, pInsertFeatureBuffer, pFeature, newVVertexBag, updateDic, pFeatureClass, dFuzzy, bOver)
            If bSplitResult = True Then
                pFeature.Delete()
            End If
            ET_SplitWithPolyline2 = True

            Exit Function

        Catch ex As Exception
            ' The message carries iProgSplitCount, the last stage reached: 11 while collecting
            ' features, 20 while finding cuts, 22 while splitting.
            MsgBox(Err.Description & StringTable.GetString(21065) & CStr(iProgSplitCount) & StringTable.GetString(23463))
            ET_SplitWithPolyline2 = False
            Exit Function
        Finally
            ET_ReleaseObject(pInsertFeatureCursor)
            ET_ReleaseObject(pInsertFeatureBuffer)
        End Try
    End Function


    ''' <summary>
    ''' Finds where pSplitPolyline meets each feature in fDic and returns one vertex per cut, with
    ''' its coordinates, its Pos along that feature and the feature's key in FID; returns an empty
    ''' array when nothing is met and Nothing after an error message.
    ''' </summary>
    Public Function ET_GetFeaturesToSplit2(ByVal fDic As Dictionary(Of Integer, IFeature), ByVal pSplitPolyline As IPolyline, ByVal iPrec As Integer) As etVertex()
        Dim pFeatureGeometry As IPolyline
        Dim pGeometryCollection As IGeometryCollection
        Dim iProgressBarMax As Integer
        Dim pTopologyOperator As ITopologicalOperator
        Dim iGeom As Integer
        Dim iStep As Integer
        Dim iProgPos As Integer
        Dim iProgSplitCount As Long
        Dim pFeature As IFeature
        Dim pIntPoint As IPoint
        Dim pIntPath As IPath
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pStepProgressor As ESRI.ArcGIS.esriSystem.IStepProgressor
        Dim pStatusBar As ESRI.ArcGIS.esriSystem.IStatusBar
        Dim newPArray() As etVertex
        Dim msgbtn As MsgBoxResult

        Try
            iProgressBarMax = fDic.Count

            'Set Step progressor
            pApp = AppContext.MxApplication
            pStatusBar = pApp.StatusBar
            pStepProgressor = pStatusBar.ProgressBar
            Dim iProg As Integer
            ' The progress range and step follow the same 1% rule as in ET_SplitWithPolyline2.
            iProg = CInt((iProgressBarMax / 100))
            With pStepProgressor
                .MinRange = 1
                .MaxRange = iProgressBarMax + 1
                .StepValue = iProg
            End With

            pTopologyOperator = pSplitPolyline
            ' Initial capacity grows with the square of the feature count. For example, 4 features give 81
            ' slots.
            ReDim newPArray(iProgressBarMax * iProgressBarMax * 5)
            iProgSplitCount = 1
            For Each inum2 As Integer In fDic.Keys
                pGeometryCollection = New GeometryBagClass
                pFeature = fDic(inum2)
                pFeatureGeometry = pFeature.ShapeCopy
                ' Crossings in single points are asked for first; each point in the result becomes
                ' one cut.
                pGeometryCollection = pTopologyOperator.Intersect(pFeatureGeometry, esriGeometryDimension.esriGeometry0Dimension)

                iProgSplitCount = 2

                If pGeometryCollection.GeometryCount > 0 Then
                    iProgSplitCount = 3
                    ' The array grows only when the new points would pass its current upper bound,
                    ' and Preserve keeps the entries from earlier features.
                    ReDim Preserve newPArray(Math.Max(UBound(newPArray), iStep + pGeometryCollection.GeometryCount))
                    For iGeom = 0 To pGeometryCollection.GeometryCount - 1
                        pIntPoint = pGeometryCollection.Geometry(iGeom)
                        newPArray(iStep) = New etVertex(0, 0, 0, 0, -1, -1)
                        newPArray(iStep).X = pIntPoint.X
                        newPArray(iStep).Y = pIntPoint.Y
                        ' Pos is measured along this feature's own line, so positions from
                        ' different features do not depend on each other.
                        newPArray(iStep).Pos = GeometryBuilder.ET_GetFraction(pFeatureGeometry, pIntPoint, esriSegmentExtension.esriNoExtension, True, StringTable.GetString(17533))
                        newPArray(iStep).FID = inum2
                        iStep += 1
                    Next iGeom

                    iProgSplitCount = 4
                Else
                    ' Only when there are no single-point crossings are shared stretches asked
                    ' for; each overlap adds its start and end as two cuts, so a shared stretch
                    ' lying inside the feature is cut out as a piece of its own.
                    pGeometryCollection = pTopologyOperator.Intersect(pFeatureGeometry, esriGeometryDimension.esriGeometry1Dimension)

                    If pGeometryCollection.GeometryCount > 0 Then
                        ' Each overlap path adds two entries, hence twice the path count.
                        ReDim Preserve newPArray(Math.Max(UBound(newPArray), iStep + 2 * pGeometryCollection.GeometryCount))
                        For iGeom = 0 To pGeometryCollection.GeometryCount - 1
                            pIntPath = pGeometryCollection.Geometry(iGeom)
                            pIntPoint = New PointClass
                            pIntPath.QueryFromPoint(pIntPoint)
                            newPArray(iStep) = New etVertex(0, 0, 0, 0, -1, -1)
                            newPArray(iStep).X = pIntPoint.X
                            newPArray(iStep).Y = pIntPoint.Y
                            newPArray(iStep).Pos = GeometryBuilder.ET_GetFraction(pFeatureGeometry, pIntPoint, esriSegmentExtension.esriNoExtension, True, StringTable.GetString(17533))
                            newPArray(iStep).FID = inum2
                            iStep += 1
                            pIntPoint = New PointClass
                            pIntPath.QueryToPoint(pIntPoint)
                            newPArray(iStep) = New etVertex(0, 0, 0, 0, -1, -1)
                            newPArray(iStep).X = pIntPoint.X
                            newPArray(iStep).Y = pIntPoint.Y
                            newPArray(iStep).Pos = GeometryBuilder.ET_GetFraction(pFeatureGeometry, pIntPoint, esriSegmentExtension.esriNoExtension, True, StringTable.GetString(17533))
                            newPArray(iStep).FID = inum2
                            iStep += 1
                        Next iGeom
                    End If
                End If

                If iProgressBarMax > iProgPos Then
                    pStepProgressor.Position = iProgPos
                    pStepProgressor.Message = StringTable.GetString(23582) & Str(iProgPos)
                    pStepProgressor.Step()
                    pStepProgressor.Show()
                End If
                iProgPos += 1
            Next

            ' Trims to the iStep entries filled; with no cuts iStep is 0 and ReDim to -1 leaves an
            ' empty array whose UBound of -1 the caller tests.
            ReDim Preserve newPArray(iStep - 1)
            pStepProgressor.Hide()
            ET_GetFeaturesToSplit2 = newPArray

        Catch ex As Exception
            ' The message carries iProgSplitCount, the stage reached within the last feature
            ' handled.
            msgbtn = MsgBox(Err.Description & StringTable.GetString(24565) & CStr(iProgSplitCount))
            newPArray = Nothing
            ET_GetFeaturesToSplit2 = newPArray
        End Try
    End Function

#End Region

#Region "Split Helpers"

    ''' <summary>
    ''' The vertices of the polyline as split points, in order from its start: each with its X, Y,
    ''' Z and M and its Pos, the ratio of the length up to it (measured along the segments, arcs
    ''' included) to the whole length. The first and last vertex of the line are included only
    ''' with bWithEnds; their Pos of 0 and 1 would not cut anyway. FID is left at -1.
    ''' </summary>
    Public Function ET_GetSidePoints(ByVal pPolyline As IPolyline, ByVal bWithEnds As Boolean) As etVertex()
        Dim vPoints As New List(Of etVertex)
        Dim pParts As IGeometryCollection = pPolyline
        Dim bZAware As Boolean = CType(pPolyline, IZAware).ZAware
        Dim bMAware As Boolean = CType(pPolyline, IMAware).MAware
        Dim dTotal As Double = pPolyline.Length
        Dim dAlong As Double = 0
        ' iLast marks the final part, so only the line's very last vertex counts as an end; the
        ' end points of inner parts are kept as cuts.
        Dim iLast As Integer = pParts.GeometryCount - 1

        For iPart As Integer = 0 To iLast
            Dim pSegs As ISegmentCollection = pParts.Geometry(iPart)
            Dim pPts As IPointCollection = pParts.Geometry(iPart)
            For iPt As Integer = 0 To pPts.PointCount - 1
                ' Point i of a part ends segment i - 1 of that part.
                If iPt > 0 Then dAlong = dAlong + pSegs.Segment(iPt - 1).Length
                Dim bEnd As Boolean = (iPart = 0 And iPt = 0) Or (iPart = iLast And iPt = pPts.PointCount - 1)
                ' Skipping an end only leaves out the point; dAlong was already advanced, so later
                ' positions stay correct.
                If bEnd And Not bWithEnds Then Continue For

                Dim pPt As IPoint = pPts.Point(iPt)
                Dim vPoint As New etVertex(pPt.X, pPt.Y, 0, 0, -1, -1)
                ' Z and M are copied only when the line carries them; otherwise they stay as
                ' constructed.
                If bZAware Then vPoint.Z = pPt.Z
                If bMAware Then vPoint.M = pPt.M
                ' Segments of 30, 50 and 20 give the interior vertices Pos 0.3 and 0.8; a
                ' zero-length line gives every vertex 0.
                If dTotal > 0 Then vPoint.Pos = dAlong / dTotal Else vPoint.Pos = 0
                vPoints.Add(vPoint)
            Next
        Next

        Return vPoints.ToArray()
    End Function

    ''' <summary>
    ''' Copies the value of field iSource of the original feature into field iTarget of the insert
    ''' buffer, so the piece carries the original's value unchanged.
    ''' </summary>
    Public Sub ET_DuplicateAttTemplate(ByVal pInsertFeatureBuffer As IFeatureBuffer, ByVal pOrigFeature As IFeature, _
                                       ByVal iSource As Integer, ByVal iTarget As Integer)
        pInsertFeatureBuffer.Value(iTarget) = pOrigFeature.Value(iSource)
    End Sub

    ''' <summary>
    ''' Compares the spatial reference the split point is given in with the line's. True when they
    ''' are the same: the same object, or equal in kind, name, tolerance, resolution and domains; a
    ''' missing one counts as the same, as there is nothing to compare. bWithinTolerance tells
    ''' whether the point can be used on the line as it is: True when the two are the same, or
    ''' describe the same coordinate system (same kind and name) and differ only in tolerance,
    ''' resolution or domains; False for two different coordinate systems.
    ''' </summary>
    Public Function ET_SrRefIsEqual(ByVal pSRef1 As ISpatialReference, ByVal pSRef2 As ISpatialReference, ByRef bWithinTolerance As Boolean) As Boolean
        bWithinTolerance = True
        ' Nothing to compare, or the same object, counts as equal and within tolerance.
        If pSRef1 Is Nothing OrElse pSRef2 Is Nothing OrElse pSRef1 Is pSRef2 Then Return True

        Dim pClone1 As ESRI.ArcGIS.esriSystem.IClone = TryCast(pSRef1, ESRI.ArcGIS.esriSystem.IClone)
        Dim pClone2 As ESRI.ArcGIS.esriSystem.IClone = TryCast(pSRef2, ESRI.ArcGIS.esriSystem.IClone)
        ' TryCast gives Nothing for an object without IClone, which skips this comparison.
        If pClone1 IsNot Nothing AndAlso pClone2 IsNot Nothing AndAlso pClone1.IsEqual(pClone2) Then Return True

        bWithinTolerance = (pSRef1.GetType() Is pSRef2.GetType()) AndAlso (pSRef1.Name = pSRef2.Name)
        Return False
    End Function

    ''' <summary>
    ''' The area of the class's extent, the region the split may reach; 0 when the class has no
    ''' extent.
    ''' </summary>
    Public Function ET_AreaOfInterest(ByVal pFeatureClass As IFeatureClass) As Double
        Dim pEnv As IEnvelope = CType(pFeatureClass, IGeoDataset).Extent
        If pEnv Is Nothing OrElse pEnv.IsEmpty Then Return 0
        Return pEnv.Width * pEnv.Height
    End Function

    ''' <summary>
    ''' The number of decimals a coordinate still carries in an area of dArea square units: a
    ''' Double holds 15 significant digits, less those the side of the area takes before the
    ''' decimal point. For example, 1,000,000 (a side of 1,000, 4 digits) gives 11; an area under
    ''' 1 gives 15.
    ''' </summary>
    Public Function ET_SetMaxCount(ByVal dArea As Double) As Integer
        If Double.IsNaN(dArea) OrElse dArea < 1 Then Return 15
        ' An area of 250,000 has a side of 500, three digits before the point, so 12 decimals
        ' remain.
        Dim iDigits As Integer = CInt(Math.Floor(Math.Log10(Math.Sqrt(dArea)))) + 1
        ' Sides of 10^15 or more would give a negative count, so the result is held at 0.
        Return Math.Max(0, 15 - iDigits)
    End Function

#End Region

End Module
End Namespace
