Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.IO
Imports ESRI.ArcGIS.Display

Namespace CogoTools
Partial Friend Class CogoForm
    Inherits System.Windows.Forms.Form

    Private m_App As ESRI.ArcGIS.Display.IAppDisplay
    Private m_Document As IMxDocument
    Private m_Pnt As IPoint
    Private m_lStart As Long
    Private m_lY As Long
    Private m_lX As Long
    Private m_lAng As Long
    Private m_lAngType As Integer
    Private m_lDirType As Integer
    Private m_Av As ESRI.ArcGIS.Carto.IActiveView
    Private m_pSelMethod As Object
    Private m_pAccMethod As Object
    Private m_bMovingP As Boolean
    Private m_lSelFID As Long
    Private m_pSegPL As ISegment
    Private m_CurrDir As Double
    Private m_CapCourse As Boolean
    Private m_CapAng As Boolean
    Private m_lUnitType As Integer
    Private m_lDirUnit As Integer
    Private m_pPLNew As IPolyline
    Private bPLDone As Boolean = True
    Private ToolTip1 As New ToolTip()

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler CmdDrawStart.Click, AddressOf CmdDrawStart_Click
        AddHandler CmdEditStart.Click, AddressOf CmdEditStart_Click
        AddHandler CmbMethod.KeyPress, AddressOf Combo_KeyPress
        AddHandler CmbMethod.KeyPress, AddressOf Combo_KeyPress
        AddHandler CmbMethod.SelectedIndexChanged, AddressOf CmbMethod_SelectedIndexChanged
        AddHandler TabPage4.Enter, AddressOf TabPage4_Enter
        AddHandler TxtC2.TextChanged, AddressOf TxtC2_TextChanged
        AddHandler TxtC2.KeyPress, AddressOf TxtC2_KeyPress
        AddHandler TxtC2.KeyDown, AddressOf TxtC2_KeyDown
        AddHandler TxtC1.TextChanged, AddressOf TxtC1_TextChanged
        AddHandler TxtC1.KeyPress, AddressOf TxtC1_KeyPress
        AddHandler TxtC1.KeyDown, AddressOf TxtC1_KeyDown
        AddHandler CmbCMethod.SelectedIndexChanged, AddressOf CmbCMethod_SelectedIndexChanged
        AddHandler CmbCMethod.KeyPress, AddressOf Combo_KeyPress
        AddHandler CmdGetXY.Click, AddressOf CmdGetXY_Click
        AddHandler TxtS2.TextChanged, AddressOf TxtS2_TextChanged
        AddHandler TxtS2.KeyPress, AddressOf TxtS2_KeyPress
        AddHandler TxtS2.KeyDown, AddressOf TxtS2_KeyDown
        AddHandler TxtS1.TextChanged, AddressOf TxtS1_TextChanged
        AddHandler TxtS1.LostFocus, AddressOf TxtS1_LostFocus
        AddHandler TxtS1.KeyDown, AddressOf TxtS1_KeyDown
        AddHandler TxtS1.GotFocus, AddressOf TxtS1_GotFocus
        AddHandler CmbSMethod.SelectedIndexChanged, AddressOf CmbSMethod_SelectedIndexChanged
        AddHandler CmbSMethod.KeyPress, AddressOf Combo_KeyPress
        AddHandler TxtC3.TextChanged, AddressOf TxtC3_TextChanged
        AddHandler TxtC3.LostFocus, AddressOf TxtC3_LostFocus
        AddHandler TxtC3.KeyPress, AddressOf TxtC3_KeyPress
        AddHandler TxtC3.KeyDown, AddressOf TxtC3_KeyDown
        AddHandler TxtC3.GotFocus, AddressOf TxtC3_GotFocus
        AddHandler TxtT2.TextChanged, AddressOf TxtT2_TextChanged
        AddHandler TxtT2.KeyPress, AddressOf TxtT2_KeyPress
        AddHandler TxtT2.KeyDown, AddressOf TxtT2_KeyDown
        AddHandler TxtT1.TextChanged, AddressOf TxtT1_TextChanged
        AddHandler TxtT1.KeyPress, AddressOf TxtT1_KeyPress
        AddHandler TxtT1.KeyDown, AddressOf TxtT1_KeyDown
        AddHandler CmbTMethod.SelectedIndexChanged, AddressOf CmbTMethod_SelectedIndexChanged
        AddHandler CmbTMethod.KeyPress, AddressOf Combo_KeyPress
        AddHandler CmbAngType.SelectedIndexChanged, AddressOf CmbAngType_SelectedIndexChanged
        AddHandler CmbAngType.KeyPress, AddressOf Combo_KeyPress
        AddHandler CmbDirType.SelectedIndexChanged, AddressOf CmbDirType_SelectedIndexChanged
        AddHandler CmbDirType.KeyPress, AddressOf Combo_KeyPress
        AddHandler CmbInputLinUnits.KeyPress, AddressOf Combo_KeyPress
        AddHandler TxtAPrec.TextChanged, AddressOf TxtAPrec_TextChanged
        AddHandler TxtAPrec.KeyPress, AddressOf TxtAPrec_KeyPress
        AddHandler TxtLPrec.KeyPress, AddressOf TxtLPrec_KeyPress
        AddHandler TxtLPrec.TextChanged, AddressOf TxtLPrec_TextChanged
        AddHandler Cmd90Minus.Click, AddressOf Cmd90Minus_Click
        AddHandler CmdGetDir.Click, AddressOf CmdGetDir_Click
        AddHandler Cmd90Plus.Click, AddressOf Cmd90Plus_Click
        AddHandler CmdAdd.Click, AddressOf CmdAdd_Click
        AddHandler CmdFinish.Click, AddressOf CmdFinish_Click
        AddHandler PFlexGrid.CellClick, AddressOf PFlexGrid_CellClick
        AddHandler CmdCogoReset.Click, AddressOf CmdCogoReset_Click
        AddHandler CmdZoomToTraverse.Click, AddressOf CmdZoomToTraverse_Click
        AddHandler CmdCopyTraverse.Click, AddressOf CmdCopyTraverse_Click
        AddHandler CmdExport.Click, AddressOf CmdExport_Click
        AddHandler CmdImport.Click, AddressOf CmdImport_Click
        AddHandler CmdSelectInverse.Click, AddressOf CmdSelectInverse_Click
        AddHandler CmdEditCourse.Click, AddressOf CmdEditCourse_Click
        AddHandler CmdDeleteCourse.Click, AddressOf CmdDeleteCourse_Click
        AddHandler PFlexGridAtt.CellContentClick, AddressOf PFlexGridAtt_CellContentClick
        AddHandler PFlexGridAtt.EditingControlShowing, AddressOf PFlexGridAtt_EditingControlShowing
        AddHandler PFlexGridAtt.CellMouseUp, AddressOf PFlexGridAtt_CellMouseUp
        AddHandler PFlexGridAtt.CellClick, AddressOf PFlexGridAtt_CellClick
        AddHandler Button2.Click, AddressOf Button2_Click
        AddHandler Button1.Click, AddressOf Button1_Click
        AddHandler TxtDy.KeyPress, AddressOf TxtDxDy_KeyPress
        AddHandler TxtDx.KeyPress, AddressOf TxtDxDy_KeyPress
        AddHandler OpOpen.Click, AddressOf OpOpen_Click
        AddHandler OpClosed.Click, AddressOf OpClosed_Click
        AddHandler CmdCalcMis.Click, AddressOf CmdCalcMis_Click
        AddHandler CmdReject.Click, AddressOf CmdReject_Click
        AddHandler CmdAccept.Click, AddressOf CmdAccept_Click
        AddHandler CmdAdjust.Click, AddressOf CmdAdjust_Click
        AddHandler ListSubtype.Click, AddressOf ListSubtype_Click
        AddHandler ListDomain.Click, AddressOf ListDomain_Click
    End Sub

#End Region

    Public WriteOnly Property MxDocument() As IMxDocument
        Set(ByVal Value As IMxDocument)
            m_Document = Value
        End Set
    End Property
    Public WriteOnly Property AppDisplay() As IAppDisplay
        Set(ByVal Value As IAppDisplay)
            m_App = Value
        End Set
    End Property
    Public WriteOnly Property CurrentPoint() As IPoint
        Set(ByVal Value As IPoint)
            m_Pnt = Value
        End Set
    End Property

    ''' <summary>
    ''' This removes every course row. exportTraverse needs at least one row, since it reads row 0
    ''' for the header.
    ''' </summary>
    Public Sub clearFlexi()

        Try
            With Me.PFlexGrid
                .Rows.Clear()
                .Refresh()
            End With
        Catch ex As Exception
            ' Any failure is reported to the user and not rethrown, so callers cannot tell whether
            ' the rows were cleared.
            MsgBox(Err.Description & StringTable.GetString(111796))
        End Try

    End Sub
    Public Function exportTraverse(ByVal sOutFName As String) As Boolean
        Dim bSideFlag As Boolean
        Dim dDir As Double
        Dim dDeg As Double
        Dim dX As Double, dY As Double
        Dim bDirFlag As Boolean
        Dim i As Integer
        Dim lAngPrec As Integer
        Dim pSC As ISegmentCollection
        Dim pSeg As ISegment
        pSeg = Nothing

        Dim sPar1 As String
        Dim sPar2 As String
        Dim sPar3 As String
        Dim sOutDir As String
        Dim sCourse As String
        Dim sSide As String
        Dim sDirType As String
        Dim sDirUnit As String
        Dim sDU As String
        Dim sOutLine As String
        sOutLine = String.Empty
        sPar1 = String.Empty
        sPar2 = String.Empty
        sPar3 = String.Empty

        Try
            ' The angle precision comes from the saved settings, not from the TxtAPrec box on the
            ' form.
            lAngPrec = SettingsAccess.Settings.cogoAngPrec
            Dim sValue1 As String
            Dim sValue2 As String
            Dim sValue3 As String
            Dim sValue4 As String
            Dim sAng As String
            Dim sCharDir As String
            Dim fiTemp As New FileInfo(sOutFName)
            ' File.CreateText overwrites any existing file at sOutFName. The file exists from this
            ' point on, so a later failure leaves a partial or empty file behind.
            Dim sw As StreamWriter = File.CreateText(sOutFName)
            Try

                ' The start coordinates are read back from the label text with CDbl, which uses
                ' the current culture. Text that is not a number throws, the outer Catch shows the
                ' message, and the function returns False.
                dX = CDbl(LabXStart.Text)
                dY = CDbl(LabYStart.Text)

                pSC = New PathClass

                ' The header lines come from row 0 only. An empty grid throws here, after the file
                ' has been created. Cells(2) holds the direction type and unit joined by the 15268
                ' separator. A value without that separator makes index 1 throw.
                sDU = Me.PFlexGrid.Rows(0).Cells(2).Value.ToString

                sDirType = Split(sDU, StringTable.GetString(15268))(0)
                sDirUnit = Split(sDU, StringTable.GetString(15268))(1)

                ' If no case matches, sOutLine is still empty and an empty first line is written.
                Select Case sDirType
                    Case StringTable.GetString(15553)
                        sOutLine = StringTable.GetString(111973)
                    Case StringTable.GetString(15580)
                        sOutLine = StringTable.GetString(111984)
                    Case StringTable.GetString(15607)
                        sOutLine = StringTable.GetString(111995)
                    Case StringTable.GetString(15618)
                        sOutLine = StringTable.GetString(112004)
                End Select
                sw.WriteLine(sOutLine)


                Select Case sDirUnit
                    Case StringTable.GetString(15651)
                        sOutLine = StringTable.GetString(112015)
                    Case StringTable.GetString(15666)
                        sOutLine = StringTable.GetString(112024)
                    Case StringTable.GetString(15697)
                        sOutLine = StringTable.GetString(112035)
                    Case StringTable.GetString(15744)
                        sOutLine = StringTable.GetString(112048)
                    ' Both of these units produce the same header line.
                    Case StringTable.GetString(15761)
                        sOutLine = StringTable.GetString(112048)
                End Select
                sw.WriteLine(sOutLine)


                ' The start point is written with the dX and dY just parsed, before any segment
                ' moves them.
                sOutLine = StringTable.GetString(112057) & dX & StringTable.GetString(10548) & dY
                sw.WriteLine(sOutLine)


                ' Rows are processed in grid order and each course starts where the previous one
                ' ended. Reordering rows changes every later coordinate.
                For i = 0 To Me.PFlexGrid.RowCount - 1

                    sCourse = Me.PFlexGrid.Rows(i).Cells(1).Value.ToString
                    sDU = Me.PFlexGrid.Rows(i).Cells(2).Value.ToString

                    sDirType = Split(sDU, StringTable.GetString(15268))(0)
                    sDirUnit = Split(sDU, StringTable.GetString(15268))(1)
                    ' An empty angle string stops the export and returns False. The Finally below
                    ' still disposes the writer, so the file keeps the header and the courses
                    ' already written.
                    sAng = Me.getAngString(sCourse)

                    If Len(Trim(sAng)) = 0 Then
                        bDirFlag = False
                        Return bDirFlag
                    End If

                    ' Field 0 of the course string is its kind. The value fields sit at fixed
                    ' positions: 2 and 4 for lines, 2, 4, 6 and 7 for curves, and 2, 4 and 5 for
                    ' tangent curves. Changing the course format means changing these indexes.
                    sCharDir = Split(sCourse, StringTable.GetString(15268))(0)
                    Select Case sCharDir

                        Case StringTable.GetString(5623) ' Straight line
                            sValue1 = Split(sCourse, StringTable.GetString(15268))(2)
                            sValue2 = Split(sCourse, StringTable.GetString(15268))(4)
                            Select Case sAng

                                Case StringTable.GetString(112064)
                                    ' Every occurrence of the 10548 string is stripped from the
                                    ' direction, because that same string separates the fields of
                                    ' each output line.
                                    sOutLine = StringTable.GetString(112071) & Replace(sValue1, StringTable.GetString(10548), "") & StringTable.GetString(10548) & sValue2
                                    dDeg = CogoFunctions.DirectionToDegrees(sValue1, sDirType, sDirUnit)
                                    pSeg = CogoFunctions.CreateLineByDirection(dX, dY, dDeg, CDbl(sValue2))

                                Case StringTable.GetString(112078)
                                    ' This method builds from the previous segment, so it is
                                    ' skipped when no segment has been built yet.
                                    If Not pSeg Is Nothing Then
                                        sOutLine = StringTable.GetString(112085) & sValue1 & StringTable.GetString(10548) & sValue2
                                        pSeg = CogoFunctions.CreateLineFromSegment(pSeg, CDbl(sValue1), CDbl(sValue2))
                                    End If

                                Case StringTable.GetString(112092)
                                    ' Offset and to-point courses are written out as direction and
                                    ' distance. The direction is measured from the built segment
                                    ' and formatted with the first row's type and unit at
                                    ' lAngPrec. The distance is the segment length.
                                    pSeg = CogoFunctions.CreateLineByOffsets(dX, dY, CDbl(sValue1), CDbl(sValue2))
                                    If Not pSeg Is Nothing Then
                                        dDir = ArcObjectHelpers.GetLineDirection(pSeg)
                                        sOutDir = CogoFunctions.DegreesToDirection(dDir, sDirType, sDirUnit, lAngPrec)
                                        sOutLine = StringTable.GetString(112071) & Replace(sOutDir, StringTable.GetString(10548), "") & StringTable.GetString(10548) & pSeg.Length
                                    End If

                                Case StringTable.GetString(112103)
                                    ' This case builds the segment before any Nothing check and
                                    ' reads pSeg.Length directly.
                                    pSeg = CogoFunctions.CreateLineToPoint(dX, dY, CDbl(sValue1), CDbl(sValue2))
                                    dDir = ArcObjectHelpers.GetLineDirection(pSeg)
                                    sOutDir = CogoFunctions.DegreesToDirection(dDir, sDirType, sDirUnit, lAngPrec)
                                    sOutLine = StringTable.GetString(112071) & Replace(sOutDir, StringTable.GetString(10548), "") & StringTable.GetString(10548) & pSeg.Length
                            End Select
                            sw.WriteLine(sOutLine)

                        Case StringTable.GetString(15439) ' Curve
                            sValue1 = Split(sCourse, StringTable.GetString(15268))(2)
                            sValue2 = Split(sCourse, StringTable.GetString(15268))(4)
                            sValue3 = Split(sCourse, StringTable.GetString(15268))(6)
                            sValue4 = Split(sCourse, StringTable.GetString(15268))(7)
                            ' The marker in field 7 selects the side word and bSideFlag. Every
                            ' value other than the 16946 marker is treated as the other side.
                            If sValue4 = StringTable.GetString(16946) Then
                                sSide = StringTable.GetString(70196)
                                bSideFlag = True
                            Else
                                sSide = StringTable.GetString(112110)
                                bSideFlag = False
                            End If
                            sPar3 = StringTable.GetString(70169)
                            ' The curve direction in field 6 is converted with the current row's
                            ' direction type and unit, not the header's.
                            dDeg = CogoFunctions.DirectionToDegrees(sValue3, sDirType, sDirUnit)
                            ' sPar1 and sPar2 label the two values each curve method uses. sPar3
                            ' always labels the direction.
                            Select Case sAng
                                Case StringTable.GetString(112113)
                                    sPar1 = StringTable.GetString(70169)
                                    sPar2 = StringTable.GetString(112128)
                                    ' Each curve builder receives the second value before the
                                    ' first. The output line below keeps the field order, sValue1
                                    ' then sValue2.
                                    pSeg = CogoFunctions.CreateCurve1(dX, dY, dDeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                Case StringTable.GetString(112131)
                                    sPar1 = StringTable.GetString(70169)
                                    sPar2 = StringTable.GetString(70166)
                                    pSeg = CogoFunctions.CreateCurve2(dX, dY, dDeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                Case StringTable.GetString(112142)
                                    sPar1 = StringTable.GetString(70169)
                                    sPar2 = StringTable.GetString(112110)
                                    pSeg = CogoFunctions.CreateCurve3(dX, dY, dDeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                Case StringTable.GetString(112149)
                                    sPar1 = StringTable.GetString(70166)
                                    sPar2 = StringTable.GetString(112128)
                                    pSeg = CogoFunctions.CreateCurve4(dX, dY, dDeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                Case StringTable.GetString(112164)
                                    sPar1 = StringTable.GetString(70166)
                                    sPar2 = StringTable.GetString(112110)
                                    pSeg = CogoFunctions.CreateCurve5(dX, dY, dDeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                Case StringTable.GetString(112171)
                                    sPar1 = StringTable.GetString(112110)
                                    sPar2 = StringTable.GetString(112128)
                                    pSeg = CogoFunctions.CreateCurve6(dX, dY, dDeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                            End Select
                            sOutLine = StringTable.GetString(112178) & sPar1 & StringTable.GetString(10548) & sValue1 & StringTable.GetString(10548) & sPar2 & StringTable.GetString(10548) & sValue2 & StringTable.GetString(10548) & sPar3 & StringTable.GetString(10548) & Replace(sValue3, StringTable.GetString(10548), "") & StringTable.GetString(10548) & sSide
                            sw.WriteLine(sOutLine)

                        Case StringTable.GetString(112185) ' Tangent curve
                            sValue1 = Split(sCourse, StringTable.GetString(15268))(2)
                            sValue2 = Split(sCourse, StringTable.GetString(15268))(4)
                            sValue3 = Split(sCourse, StringTable.GetString(15268))(5)
                            If sValue3 = StringTable.GetString(16946) Then
                                sSide = StringTable.GetString(70196)
                                bSideFlag = True
                            Else
                                sSide = StringTable.GetString(112110)
                                bSideFlag = False
                            End If
                            ' A tangent curve continues the previous segment. When no segment
                            ' exists yet, nothing is written and the position does not move.
                            If Not pSeg Is Nothing Then
                                Select Case sAng
                                    Case StringTable.GetString(112212)
                                        sPar1 = StringTable.GetString(70169)
                                        sPar2 = StringTable.GetString(112128)
                                        pSeg = CogoFunctions.CreateTangentCurve1(pSeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                    Case StringTable.GetString(112227)
                                        sPar1 = StringTable.GetString(70169)
                                        sPar2 = StringTable.GetString(70166)
                                        pSeg = CogoFunctions.CreateTangentCurve2(pSeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                    Case StringTable.GetString(112238)
                                        sPar1 = StringTable.GetString(70169)
                                        sPar2 = StringTable.GetString(112110)
                                        pSeg = CogoFunctions.CreateTangentCurve3(pSeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                    Case StringTable.GetString(112245)
                                        sPar1 = StringTable.GetString(70166)
                                        sPar2 = StringTable.GetString(112128)
                                        pSeg = CogoFunctions.CreateTangentCurve4(pSeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                    Case StringTable.GetString(112260)
                                        sPar1 = StringTable.GetString(70166)
                                        sPar2 = StringTable.GetString(112110)
                                        pSeg = CogoFunctions.CreateTangentCurve5(pSeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                    Case StringTable.GetString(112267)
                                        sPar1 = StringTable.GetString(112110)
                                        sPar2 = StringTable.GetString(112128)
                                        pSeg = CogoFunctions.CreateTangentCurve6(pSeg, bSideFlag, CDbl(sValue2), CDbl(sValue1))
                                End Select
                                sOutLine = StringTable.GetString(112274) & sPar1 & StringTable.GetString(10548) & sValue1 & StringTable.GetString(10548) & sPar2 & StringTable.GetString(10548) & sValue2 & StringTable.GetString(10548) & sSide
                                sw.WriteLine(sOutLine)
                            End If
                    End Select

                    ' This moves the running position to the segment's end point, so the next
                    ' course starts there. A course that built no segment leaves the position
                    ' where it was.
                    If Not pSeg Is Nothing Then
                        dX = pSeg.ToPoint.X
                        dY = pSeg.ToPoint.Y
                        pSC.AddSegment(pSeg)
                        ' After the loop, m_pSegPL holds the last segment built.
                        m_pSegPL = pSeg
                    End If
                Next

                sw.Close()
            Finally
                ' Ensure that the target file is closed 
                If Not sw Is Nothing Then sw.Dispose()

            End Try

            ' This is reached only when every row has been processed without an early return or an
            ' exception.
            bDirFlag = True

        Catch ex As Exception
            MsgBox(Err.Description)

            bDirFlag = False
        End Try

        Return bDirFlag


    End Function
    ''' <summary>
    ''' This converts the direction to degrees and back at lAngPrec, so the same direction always
    ''' comes out in the same text form. sStanDir is ByRef and is always assigned before returning.
    ''' </summary>
    Public Function standardizeDir(ByVal sDir As String, ByVal sDirType As String, ByVal sDirUnit As String,
                                ByVal lAngPrec As Integer, ByRef sStanDir As String) As Boolean

        Dim dDir As Double
        Dim sOutDir As String

        dDir = CogoFunctions.DirectionToDegrees(sDir, sDirType, sDirUnit)

        ' A result of exactly 9.9999999E+07 from DirectionToDegrees returns False with an empty
        ' sStanDir. Every other value is formatted and returns True.
        Select Case dDir
            Case 9.9999999E+07

            Case Else
                sOutDir = CogoFunctions.DegreesToDirection(dDir, sDirType, sDirUnit, lAngPrec)
                sStanDir = sOutDir
                Return True
        End Select
        sStanDir = "" 'to make sure it is not an old value that exists in sStanDir
        Return False
    End Function

    Public Function flexiAddCourse(ByVal sCourse As String, ByVal sDU As String) As Boolean

        Dim bResult As Boolean

        ' First add row and get added row index
        Dim lRowIdx As Integer
        With Me.PFlexGrid
            ' Growing RowCount appends one row at the end. With 3 rows, RowCount becomes 4 and the
            ' new row's index is 3.
            .RowCount = Me.PFlexGrid.RowCount + 1
            lRowIdx = Me.PFlexGrid.RowCount - 1
            ' Column 0 stores the zero-based index the row had when it was added, not a count
            ' starting at 1.
            .Rows(lRowIdx).Cells(0).Value = lRowIdx
            .Rows(lRowIdx).Cells(1).Value = sCourse
            ' sDU must be "type" + 15268 separator + "unit", because exportTraverse splits column
            ' 2 on that separator.
            .Rows(lRowIdx).Cells(2).Value = sDU

        End With

        Return bResult
    End Function

End Class
End Namespace
