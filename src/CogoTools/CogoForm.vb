Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports System.IO
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase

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

    ''' <summary>The course kinds in CmbMethod's order: straight line, curve, tangent curve.</summary>
    Private Shared ReadOnly KindIds() As Integer = {5623, 15439, 112185}

    ''' <summary>
    ''' The methods of each kind by the names exportTraverse and getAngString give them, in the
    ''' order of the kind's method list (CmbSMethod, CmbCMethod, CmbTMethod).
    ''' </summary>
    Private Shared ReadOnly MethodCodeIds()() As Integer = { _
        New Integer() {112064, 112078, 112092, 112103}, _
        New Integer() {112113, 112131, 112142, 112149, 112164, 112171}, _
        New Integer() {112212, 112227, 112238, 112245, 112260, 112267}}

    ''' <summary>
    ''' The labels of the two values of each curve method, in method order, as exportTraverse
    ''' writes them; the tangent curve methods use the same six pairs.
    ''' </summary>
    Private Shared ReadOnly CurveLabelIds()() As Integer = { _
        New Integer() {70169, 112128}, New Integer() {70169, 70166}, New Integer() {70169, 112110}, _
        New Integer() {70166, 112128}, New Integer() {70166, 112110}, New Integer() {112110, 112128}}

    ''' <summary>The label of a curve's direction, the third value of a curve course.</summary>
    Private Const CurveDirLabelId As Integer = 70169

    ''' <summary>Undo name of the edit operation that writes a traverse.</summary>
    Private Const TraverseOperationName As String = "COGO Traverse"

    ''' <summary>The adjusted traverse while it waits for Accept or Reject.</summary>
    Private m_pPLAdjusted As IPolyline
    ''' <summary>The layer whose fields fill the attribute grids.</summary>
    Private m_pAttLayer As IFeatureLayer

    ''' <summary>
    ''' The labels of the values of one method, as the entry frame shows them and as a course
    ''' keeps them: iKind is the course kind (0 straight line, 1 curve, 2 tangent curve), iMethod
    ''' its position in the kind's method list. A straight line has direction and distance (15508,
    ''' 15527), angle from the previous course and distance (113012, 15527), offsets dX and dY, or
    ''' the X and Y of the end point (the captions of the misclosure and start boxes). A curve has
    ''' the pair exportTraverse gives the method and, third, the direction label.
    ''' </summary>
    Friend Function methodLabels(ByVal iKind As Integer, ByVal iMethod As Integer) As String()
        If iKind = 0 Then
            Select Case iMethod
                Case 0
                    Return New String() {StringTable.GetString(15508), StringTable.GetString(15527)}
                Case 1
                    Return New String() {StringTable.GetString(113012), StringTable.GetString(15527)}
                Case 2
                    Return New String() {Label13.Text, Label14.Text}
                Case Else
                    Return New String() {Label1.Text, Label2.Text}
            End Select
        End If
        Return New String() {StringTable.GetString(CurveLabelIds(iMethod)(0)), StringTable.GetString(CurveLabelIds(iMethod)(1)), StringTable.GetString(CurveDirLabelId)}
    End Function

    ''' <summary>The position of a course kind text in KindIds; -1 when it is none of them.</summary>
    Private Function kindIndex(ByVal sKind As String) As Integer
        For i As Integer = 0 To KindIds.Length - 1
            If sKind = StringTable.GetString(KindIds(i)) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The method of a course split into its fields: the one whose two labels are fields 1 and 3;
    ''' -1 when no method of the kind has them.
    ''' </summary>
    Private Function courseMethod(ByVal sParts() As String, ByVal iKind As Integer) As Integer
        Dim sLabels() As String
        If iKind < 0 Or sParts.Length < 5 Then Return -1
        For iMethod As Integer = 0 To MethodCodeIds(iKind).Length - 1
            sLabels = methodLabels(iKind, iMethod)
            If sParts(1) = sLabels(0) And sParts(3) = sLabels(1) Then Return iMethod
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The name of a course's method, as exportTraverse compares it: the method of the course's
    ''' kind whose labels the course holds. "" when the course cannot be read.
    ''' </summary>
    Private Function getAngString(ByVal sCourse As String) As String
        Dim sParts() As String = Split(sCourse, StringTable.GetString(15268))
        Dim iKind As Integer = kindIndex(sParts(0))
        Dim iMethod As Integer = courseMethod(sParts, iKind)
        If iMethod < 0 Then Return ""
        Return StringTable.GetString(MethodCodeIds(iKind)(iMethod))
    End Function

    ''' <summary>
    ''' The segment of one course that starts at (dX, dY), built as exportTraverse builds it;
    ''' pPrev is the segment before it, which the angle method and the tangent curves continue.
    ''' Nothing when the course cannot be read or built (or needs a previous segment there is not).
    ''' </summary>
    Private Function buildSegment(ByVal sCourse As String, ByVal sDU As String, ByVal dX As Double, ByVal dY As Double, _
                                  ByVal pPrev As ISegment) As ISegment
        Dim sSep As String = StringTable.GetString(15268)
        Dim sParts() As String
        Dim sDirType As String
        Dim sDirUnit As String
        Dim sAng As String
        Dim dDeg As Double
        Dim bSideFlag As Boolean

        Try
            sParts = Split(sCourse, sSep)
            sDirType = Split(sDU, sSep)(0)
            sDirUnit = Split(sDU, sSep)(1)
            sAng = Me.getAngString(sCourse)
            If Len(Trim(sAng)) = 0 Then Return Nothing

            Select Case kindIndex(sParts(0))
                Case 0
                    Select Case sAng
                        Case StringTable.GetString(112064)
                            dDeg = CogoFunctions.DirectionToDegrees(sParts(2), sDirType, sDirUnit)
                            Return CogoFunctions.CreateLineByDirection(dX, dY, dDeg, CDbl(sParts(4)))
                        Case StringTable.GetString(112078)
                            If pPrev Is Nothing Then Return Nothing
                            Return CogoFunctions.CreateLineFromSegment(pPrev, CDbl(sParts(2)), CDbl(sParts(4)))
                        Case StringTable.GetString(112092)
                            Return CogoFunctions.CreateLineByOffsets(dX, dY, CDbl(sParts(2)), CDbl(sParts(4)))
                        Case StringTable.GetString(112103)
                            Return CogoFunctions.CreateLineToPoint(dX, dY, CDbl(sParts(2)), CDbl(sParts(4)))
                    End Select

                Case 1
                    bSideFlag = (sParts(7) = StringTable.GetString(16946))
                    dDeg = CogoFunctions.DirectionToDegrees(sParts(6), sDirType, sDirUnit)
                    Select Case sAng
                        Case StringTable.GetString(112113)
                            Return CogoFunctions.CreateCurve1(dX, dY, dDeg, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112131)
                            Return CogoFunctions.CreateCurve2(dX, dY, dDeg, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112142)
                            Return CogoFunctions.CreateCurve3(dX, dY, dDeg, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112149)
                            Return CogoFunctions.CreateCurve4(dX, dY, dDeg, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112164)
                            Return CogoFunctions.CreateCurve5(dX, dY, dDeg, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112171)
                            Return CogoFunctions.CreateCurve6(dX, dY, dDeg, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                    End Select

                Case 2
                    If pPrev Is Nothing Then Return Nothing
                    bSideFlag = (sParts(5) = StringTable.GetString(16946))
                    Select Case sAng
                        Case StringTable.GetString(112212)
                            Return CogoFunctions.CreateTangentCurve1(pPrev, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112227)
                            Return CogoFunctions.CreateTangentCurve2(pPrev, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112238)
                            Return CogoFunctions.CreateTangentCurve3(pPrev, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112245)
                            Return CogoFunctions.CreateTangentCurve4(pPrev, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112260)
                            Return CogoFunctions.CreateTangentCurve5(pPrev, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                        Case StringTable.GetString(112267)
                            Return CogoFunctions.CreateTangentCurve6(pPrev, bSideFlag, CDbl(sParts(4)), CDbl(sParts(2)))
                    End Select
            End Select
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the traverse: from the start point (LabXStart, LabYStart) each course of the grid, in
    ''' grid order, adds one segment that starts where the one before it ended, as exportTraverse
    ''' builds them; a course that builds no segment is passed over and leaves the position where it
    ''' was. The current point (LabXCur, LabYCur) moves to the traverse's end, the last segment and
    ''' its direction are kept for the courses that continue from them, and the traverse is kept in
    ''' m_pPLNew. With bDraw the map is redrawn with the traverse over it; with bStore the traverse
    ''' is also written as a new feature of the editor's current layer, and bPLDone tells whether it
    ''' was (a rebuild without bStore leaves a traverse not yet written). Returns the polyline, in the
    ''' spatial reference of the current layer (where the start point is); Nothing, after a message,
    ''' when the start point is not a number.
    ''' </summary>
    Friend Function createTraverse(ByVal bDraw As Boolean, ByVal bStore As Boolean) As IGeometry
        Dim dX As Double, dY As Double
        Dim pSeg As ISegment = Nothing
        Dim pNewSeg As ISegment
        Dim pSC As ISegmentCollection
        Dim pPolyline As IPolyline
        Dim pLayer As IFeatureLayer
        Dim sCourse As String
        Dim sDU As String

        Try
            dX = CDbl(LabXStart.Text)
            dY = CDbl(LabYStart.Text)
            pSC = New Polyline

            For i As Integer = 0 To Me.PFlexGrid.RowCount - 1
                sCourse = Me.PFlexGrid.Rows(i).Cells(1).Value.ToString
                sDU = Me.PFlexGrid.Rows(i).Cells(2).Value.ToString
                pNewSeg = buildSegment(sCourse, sDU, dX, dY, pSeg)
                If Not pNewSeg Is Nothing Then
                    pSeg = pNewSeg
                    dX = pSeg.ToPoint.X
                    dY = pSeg.ToPoint.Y
                    pSC.AddSegment(pSeg)
                End If
            Next

            pPolyline = CType(pSC, IPolyline)
            pLayer = currentLayer()
            If Not pLayer Is Nothing Then pPolyline.SpatialReference = CType(pLayer.FeatureClass, IGeoDataset).SpatialReference

            m_pPLNew = pPolyline
            m_pPLAdjusted = Nothing
            m_pSegPL = pSeg
            If Not pSeg Is Nothing Then m_CurrDir = ArcObjectHelpers.GetLineDirection(pSeg)
            LabXCur.Text = FormatNumber(dX, linPrec())
            LabYCur.Text = FormatNumber(dY, linPrec())

            If bDraw Then drawTraverse()
            If bStore Then
                bPLDone = storeTraverse(pPolyline)
            Else
                bPLDone = False
            End If
            checkCourse()
            Return pPolyline

        Catch ex As Exception
            MsgBox(Err.Description)
            Return Nothing
        End Try
    End Function

    ''' <summary>The editor's current layer; Nothing without an editor or a target layer.</summary>
    Private Function currentLayer() As IFeatureLayer
        Dim pEditor As ESRI.ArcGIS.Editor.IEditor = EditorAccess.GetEditor()
        If pEditor Is Nothing Then Return Nothing
        Return CType(pEditor, ESRI.ArcGIS.Editor.IEditLayers).CurrentLayer
    End Function

    ''' <summary>The linear precision of the precision box, 2 when it holds no number (as the tools read it).</summary>
    Private Function linPrec() As Integer
        If IsNumeric(TxtLPrec.Text) Then Return CInt(TxtLPrec.Text)
        Return 2
    End Function

    ''' <summary>The angle precision of the precision box, 2 when it holds no number.</summary>
    Private Function angPrec() As Integer
        If IsNumeric(TxtAPrec.Text) Then Return CInt(TxtAPrec.Text)
        Return 2
    End Function

    ''' <summary>A copy of a traverse in the map's spatial reference, for drawing and zooming.</summary>
    Private Function traverseInMap(ByVal pPolyline As IPolyline) As IPolyline
        Dim pCopy As IPolyline = CType(CType(pPolyline, ESRI.ArcGIS.esriSystem.IClone).Clone, IPolyline)
        If Not m_Document Is Nothing Then
            If Not m_Document.FocusMap.SpatialReference Is Nothing And Not pCopy.SpatialReference Is Nothing Then
                pCopy.Project(m_Document.FocusMap.SpatialReference)
            End If
        End If
        Return pCopy
    End Function

    ''' <summary>
    ''' Redraws the map and draws the traverse over it in red: the adjusted one while it waits for
    ''' Accept or Reject, otherwise m_pPLNew. The drawing lasts until the map is next redrawn.
    ''' </summary>
    Private Sub drawTraverse()
        Dim pAV As IActiveView
        Dim pShape As IPolyline = m_pPLAdjusted
        Dim pColor As IRgbColor
        Dim pSymbol As ISimpleLineSymbol

        If pShape Is Nothing Then pShape = m_pPLNew
        If m_Document Is Nothing Then Exit Sub
        pAV = CType(m_Document.FocusMap, IActiveView)
        pAV.Refresh()
        pAV.ScreenDisplay.UpdateWindow()

        If m_App Is Nothing Or pShape Is Nothing Then Exit Sub
        If pShape.IsEmpty Then Exit Sub

        pColor = New RgbColor
        pColor.Red = 255
        pSymbol = New SimpleLineSymbol
        pSymbol.Color = pColor
        pSymbol.Width = 2

        m_App.StartDrawing(0, esriScreenCache.esriNoScreenCache)
        m_App.SetSymbol(CType(pSymbol, ISymbol))
        m_App.DrawPolyline(traverseInMap(pShape))
        m_App.FinishDrawing()
    End Sub

    ''' <summary>
    ''' Writes a traverse as a new feature of the editor's current layer, in one edit operation: as
    ''' a polygon in a polygon layer, as the polyline otherwise, with the ticked attributes of the
    ''' attribute grid. LabFid shows the new feature's ID. False, with nothing written, outside an
    ''' edit session, without a current layer or with an empty traverse; False after a message when
    ''' the feature cannot be stored.
    ''' </summary>
    Private Function storeTraverse(ByVal pPolyline As IPolyline) As Boolean
        Dim pEditor As ESRI.ArcGIS.Editor.IEditor = EditorAccess.GetEditor()
        Dim pLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pShape As IGeometry
        Dim pFeature As IFeature
        Dim bStarted As Boolean = False

        If pEditor Is Nothing Then Return False
        If pEditor.EditState <> ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then Return False
        pLayer = CType(pEditor, ESRI.ArcGIS.Editor.IEditLayers).CurrentLayer
        If pLayer Is Nothing Or pPolyline Is Nothing Then Return False
        If pPolyline.IsEmpty Then Return False
        pFClass = pLayer.FeatureClass

        Try
            If pFClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                pShape = New Polygon
                CType(pShape, ISegmentCollection).AddSegmentCollection(CType(CType(pPolyline, ESRI.ArcGIS.esriSystem.IClone).Clone, ISegmentCollection))
                CType(pShape, IPolygon).SimplifyPreserveFromTo()
            Else
                pShape = CType(CType(pPolyline, ESRI.ArcGIS.esriSystem.IClone).Clone, IGeometry)
            End If
            If LayerUtilities.ET_HasZ(pFClass) Then CType(pShape, IZAware).ZAware = True
            If LayerUtilities.ET_HasM(pFClass) Then CType(pShape, IMAware).MAware = True
            pShape.SpatialReference = CType(pFClass, IGeoDataset).SpatialReference

            pEditor.StartOperation()
            bStarted = True
            pFeature = pFClass.CreateFeature()
            pFeature.Shape = pShape
            writeAttributes(pFeature)
            pFeature.Store()
            pEditor.StopOperation(TraverseOperationName)
            bStarted = False

            m_lSelFID = pFeature.OID
            LabFid.Text = CStr(pFeature.OID)
            Return True

        Catch ex As Exception
            If bStarted Then pEditor.AbortOperation()
            MsgBox(Err.Description)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts the ticked values of the attribute grid into the fields of the same name: an empty
    ''' value as null, a number field's value as a number, a date field's as a date.
    ''' </summary>
    Private Sub writeAttributes(ByVal pFeature As IFeature)
        Dim pField As IField
        Dim iField As Integer
        Dim sValue As String

        Me.PFlexGridAtt.EndEdit()
        For Each pRow As DataGridViewRow In Me.PFlexGridAtt.Rows
            If CBool(pRow.Cells(1).Value) And Not pRow.Cells(2).Value Is Nothing Then
                iField = pFeature.Fields.FindField(pRow.Cells(0).Value.ToString)
                If iField >= 0 Then
                    pField = pFeature.Fields.Field(iField)
                    sValue = pRow.Cells(2).Value.ToString
                    If Len(Trim(sValue)) = 0 Then
                        pFeature.Value(iField) = System.DBNull.Value
                    Else
                        Select Case pField.Type
                            Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger
                                pFeature.Value(iField) = CInt(sValue)
                            Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble
                                pFeature.Value(iField) = CDbl(sValue)
                            Case esriFieldType.esriFieldTypeDate
                                pFeature.Value(iField) = CDate(sValue)
                            Case Else
                                pFeature.Value(iField) = sValue
                        End Select
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts the COGO tool with this UID on the command bar (once) and makes it ArcMap's current
    ''' tool, so the next click on the map goes to it; the tool takes itself off the bar again on
    ''' mouse-up. Nothing happens when the bar is not there.
    ''' </summary>
    Private Sub activateTool(ByVal sBar As String, ByVal sUID As String)
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pCommandBar As ESRI.ArcGIS.Framework.ICommandBar
        Dim pItem As ESRI.ArcGIS.Framework.ICommandItem
        Dim pUID As New ESRI.ArcGIS.esriSystem.UID

        Try
            pApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            pCommandBar = CType(pApp.Document.CommandBars.Find(sBar, False, False), ESRI.ArcGIS.Framework.ICommandBar)
            If pCommandBar Is Nothing Then Exit Sub
            pUID.Value = sUID
            pItem = pCommandBar.Find(pUID, False)
            If pItem Is Nothing Then pItem = pCommandBar.Add(pUID)
            If Not pItem Is Nothing Then pApp.CurrentTool = pItem
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the start point, and the current point with it, to (dX, dY) in the current layer's
    ''' units, as ETCogoSetStart does, and rebuilds the traverse from it when there are courses.
    ''' </summary>
    Private Sub setStart(ByVal dX As Double, ByVal dY As Double)
        LabXStart.Text = FormatNumber(dX, linPrec())
        LabYStart.Text = FormatNumber(dY, linPrec())
        LabXCur.Text = FormatNumber(dX, linPrec())
        LabYCur.Text = FormatNumber(dY, linPrec())
        CmbMethod.Enabled = True
        If Me.PFlexGrid.RowCount > 0 Then
            createTraverse(True, False)
        End If
        checkCourse()
    End Sub

    ''' <summary>
    ''' Add is enabled when there is a current point and the boxes of the chosen kind hold a
    ''' course: numbers where a number goes, some text where a direction goes, and a previous
    ''' segment for the methods that continue one (the angle method and the tangent curves).
    ''' </summary>
    Private Sub checkCourse()
        Dim bOK As Boolean = IsNumeric(LabXCur.Text) And IsNumeric(LabYCur.Text)

        Select Case CmbMethod.SelectedIndex
            Case 0
                bOK = bOK And IsNumeric(TxtS2.Text)
                Select Case CmbSMethod.SelectedIndex
                    Case 0
                        bOK = bOK And Len(Trim(TxtS1.Text)) > 0
                    Case 1
                        bOK = bOK And IsNumeric(TxtS1.Text) And Not m_pSegPL Is Nothing
                    Case Else
                        bOK = bOK And IsNumeric(TxtS1.Text)
                End Select
            Case 1
                bOK = bOK And IsNumeric(TxtC1.Text) And IsNumeric(TxtC2.Text) And Len(Trim(TxtC3.Text)) > 0
            Case 2
                bOK = bOK And IsNumeric(TxtT1.Text) And IsNumeric(TxtT2.Text) And Not m_pSegPL Is Nothing
            Case Else
                bOK = False
        End Select
        CmdAdd.Enabled = bOK
    End Sub

    ''' <summary>
    ''' The box that holds the direction of the course being entered: TxtS1 for the direction
    ''' method of a straight line, TxtC3 for a curve; Nothing for the other methods.
    ''' </summary>
    Private Function directionBox() As TextBox
        Select Case CmbMethod.SelectedIndex
            Case 0
                If CmbSMethod.SelectedIndex = 0 Then Return TxtS1
            Case 1
                Return TxtC3
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Rewrites the direction in a box in the standard text of the chosen direction type and unit
    ''' at the angle precision (standardizeDir); a direction that cannot be read is left as typed.
    ''' </summary>
    Private Sub standardBox(ByVal pBox As TextBox)
        Dim sStanDir As String = ""
        If Len(Trim(pBox.Text)) = 0 Then Exit Sub
        Try
            If standardizeDir(pBox.Text, CmbDirType.Text, CmbAngType.Text, angPrec(), sStanDir) Then
                pBox.Text = sStanDir
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns the direction being entered by dTurn degrees (clockwise from north, as the COGO
    ''' functions count them): the typed direction, or the direction of the last course when the
    ''' box is empty or cannot be read.
    ''' </summary>
    Private Sub turnDirection(ByVal dTurn As Double)
        Dim pBox As TextBox = directionBox()
        Dim dDeg As Double

        If pBox Is Nothing Then
            Beep()
            Exit Sub
        End If
        Try
            dDeg = m_CurrDir
            If Len(Trim(pBox.Text)) > 0 Then
                dDeg = CogoFunctions.DirectionToDegrees(pBox.Text, CmbDirType.Text, CmbAngType.Text)
                If dDeg = 99999999.0 Then dDeg = m_CurrDir
            End If
            dDeg = dDeg + dTurn
            Do While dDeg < 0
                dDeg = dDeg + 360
            Loop
            Do While dDeg >= 360
                dDeg = dDeg - 360
            Loop
            pBox.Text = CogoFunctions.DegreesToDirection(dDeg, CmbDirType.Text, CmbAngType.Text, angPrec())
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' A key of a number box: digits, one decimal separator, and a minus sign in front where
    ''' bMinus allows it; editing keys always pass.
    ''' </summary>
    Private Function isNumberKey(ByVal pBox As TextBox, ByVal cKey As Char, ByVal bMinus As Boolean) As Boolean
        Dim sDecimal As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Char.IsControl(cKey) Or Char.IsDigit(cKey) Then Return True
        If CStr(cKey) = sDecimal AndAlso Not pBox.Text.Contains(sDecimal) Then Return True
        If bMinus AndAlso cKey = "-"c AndAlso pBox.SelectionStart = 0 AndAlso Not pBox.Text.Contains("-") Then Return True
        Return False
    End Function

    ''' <summary>Enter in a course box adds the course when it is complete.</summary>
    Private Sub courseKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            If CmdAdd.Enabled Then CmdAdd_Click(CmdAdd, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Shows how far the end of a traverse misses its start (a closed traverse): dX, dY, the
    ''' distance and the accuracy as 1 : length / distance. Adjust is offered while there is a miss.
    ''' </summary>
    Private Sub showMisclosure(ByVal pPolyline As IPolyline)
        Dim dDX As Double, dDY As Double, dDelta As Double

        dDX = pPolyline.ToPoint.X - pPolyline.FromPoint.X
        dDY = pPolyline.ToPoint.Y - pPolyline.FromPoint.Y
        dDelta = Math.Sqrt(dDX * dDX + dDY * dDY)
        LabDeltaX.Text = FormatNumber(dDX, linPrec())
        LabDeltaY.Text = FormatNumber(dDY, linPrec())
        LabDelta.Text = FormatNumber(dDelta, linPrec())
        If dDelta > 0 Then
            LabAcc.Text = FormatNumber(pPolyline.Length / dDelta, 0)
        Else
            LabAcc.Text = ""
        End If
        CmdAdjust.Enabled = (dDelta > 0) And m_pPLAdjusted Is Nothing
    End Sub

    ''' <summary>
    ''' Fills the attribute grids with the fields of the editor's current layer, once per layer, so
    ''' values typed for that layer stay: PFlexGridAtt gets the editable attribute fields (name,
    ''' use, value), gridcodeconfig every field but the shape in table order, the object ID first
    ''' (the select-inverse tool fills in their values, from row 0).
    ''' </summary>
    Private Sub loadAttributeFields()
        Dim pLayer As IFeatureLayer = currentLayer()
        Dim pFields As IFields
        Dim pField As IField

        If pLayer Is Nothing Then Exit Sub
        If pLayer Is m_pAttLayer Then Exit Sub
        m_pAttLayer = pLayer

        Me.PFlexGridAtt.Rows.Clear()
        Me.gridcodeconfig.Rows.Clear()
        ListSubtype.Items.Clear()
        ListDomain.Items.Clear()

        pFields = pLayer.FeatureClass.Fields
        For i As Integer = 0 To pFields.FieldCount - 1
            pField = pFields.Field(i)
            Select Case pField.Type
                Case esriFieldType.esriFieldTypeGeometry
                Case esriFieldType.esriFieldTypeOID
                    Me.gridcodeconfig.Rows.Add(pField.Name, False, "")
                Case Else
                    Me.gridcodeconfig.Rows.Add(pField.Name, False, "")
                    If pField.Editable Then Me.PFlexGridAtt.Rows.Add(pField.Name, False, "")
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Offers the values the current layer already holds in a field, sorted, to pick from: a whole
    ''' number field's values (codes, such as a subtype field's) in ListSubtype, any other field's
    ''' in ListDomain.
    ''' </summary>
    Private Sub fillValueLists(ByVal sField As String)
        Dim pLayer As IFeatureLayer = m_pAttLayer
        Dim pCursor As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim iField As Integer
        Dim pValues As New SortedSet(Of String)
        Dim pList As ListBox

        ListSubtype.Items.Clear()
        ListDomain.Items.Clear()
        If pLayer Is Nothing Then Exit Sub
        iField = pLayer.FeatureClass.FindField(sField)
        If iField < 0 Then Exit Sub

        Select Case pLayer.FeatureClass.Fields.Field(iField).Type
            Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger
                pList = ListSubtype
            Case Else
                pList = ListDomain
        End Select

        Try
            pCursor = pLayer.FeatureClass.Search(Nothing, False)
            pFeature = pCursor.NextFeature
            Do Until pFeature Is Nothing
                If Not IsDBNull(pFeature.Value(iField)) And Not pFeature.Value(iField) Is Nothing Then
                    pValues.Add(pFeature.Value(iField).ToString)
                End If
                pFeature = pCursor.NextFeature
            Loop
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pCursor)
        End Try
        For Each sValue As String In pValues
            pList.Items.Add(sValue)
        Next
    End Sub

    ''' <summary>Puts a value picked from a list into the current attribute row and ticks it.</summary>
    Private Sub pickValue(ByVal pList As ListBox)
        If pList.SelectedItem Is Nothing Then Exit Sub
        If Me.PFlexGridAtt.CurrentRow Is Nothing Then Exit Sub
        Me.PFlexGridAtt.CurrentRow.Cells(2).Value = pList.SelectedItem.ToString
        Me.PFlexGridAtt.CurrentRow.Cells(1).Value = True
    End Sub

    ''' <summary>
    ''' Reads a file exportTraverse wrote (direction type line, unit line, start point line, one
    ''' line per course) into the window: the direction type and unit are chosen, the start point
    ''' set, and the courses replace those in the grid, each with the type and unit of the file;
    ''' the traverse is then built and drawn. Lines of no known kind are passed over. False, after a
    ''' message, when the file cannot be read.
    ''' </summary>
    Private Function importTraverse(ByVal sInFName As String) As Boolean
        Dim sTypeHeaders() As Integer = {111973, 111984, 111995, 112004}
        Dim sUnitHeaders() As Integer = {112015, 112024, 112035, 112048}
        Dim sSep As String = StringTable.GetString(15268)
        Dim sOutSep As String = StringTable.GetString(10548)
        Dim sLines() As String
        Dim sLine As String
        Dim sParts() As String
        Dim sLabels() As String
        Dim sDU As String
        Dim sCourse As String
        Dim iType As Integer = -1
        Dim iUnit As Integer = -1
        Dim sPrefix As String

        Try
            sLines = File.ReadAllLines(sInFName)
            If sLines.Length < 3 Then Return False

            For i As Integer = 0 To sTypeHeaders.Length - 1
                If sLines(0) = StringTable.GetString(sTypeHeaders(i)) Then iType = i : Exit For
            Next
            For i As Integer = 0 To sUnitHeaders.Length - 1
                If sLines(1) = StringTable.GetString(sUnitHeaders(i)) Then iUnit = i : Exit For
            Next
            If iType >= 0 Then CmbDirType.SelectedIndex = iType
            If iUnit >= 0 Then CmbAngType.SelectedIndex = iUnit
            sDU = CmbDirType.Text & sSep & CmbAngType.Text

            sPrefix = StringTable.GetString(112057)
            sParts = Split(Mid(sLines(2), Len(sPrefix) + 1), sOutSep)
            LabXStart.Text = FormatNumber(CDbl(sParts(0)), linPrec())
            LabYStart.Text = FormatNumber(CDbl(sParts(1)), linPrec())
            CmbMethod.Enabled = True

            Me.clearFlexi()
            For i As Integer = 3 To sLines.Length - 1
                sLine = sLines(i)
                sCourse = ""
                If Len(Trim(sLine)) = 0 Then Continue For

                If sLine.StartsWith(StringTable.GetString(112071)) Then
                    sParts = Split(Mid(sLine, Len(StringTable.GetString(112071)) + 1), sOutSep)
                    sLabels = methodLabels(0, 0)
                    sCourse = CmbMethod.Items(0).ToString & sSep & sLabels(0) & sSep & sParts(0) & sSep & sLabels(1) & sSep & sParts(1)
                ElseIf sLine.StartsWith(StringTable.GetString(112085)) Then
                    sParts = Split(Mid(sLine, Len(StringTable.GetString(112085)) + 1), sOutSep)
                    sLabels = methodLabels(0, 1)
                    sCourse = CmbMethod.Items(0).ToString & sSep & sLabels(0) & sSep & sParts(0) & sSep & sLabels(1) & sSep & sParts(1)
                ElseIf sLine.StartsWith(StringTable.GetString(112178)) Then
                    ' par1, value1, par2, value2, par3, direction, side
                    sParts = Split(Mid(sLine, Len(StringTable.GetString(112178)) + 1), sOutSep)
                    sCourse = CmbMethod.Items(1).ToString & sSep & sParts(0) & sSep & sParts(1) & sSep & sParts(2) & sSep & sParts(3) _
                        & sSep & sParts(4) & sSep & sParts(5) & sSep & importSide(sParts(6))
                ElseIf sLine.StartsWith(StringTable.GetString(112274)) Then
                    ' par1, value1, par2, value2, side
                    sParts = Split(Mid(sLine, Len(StringTable.GetString(112274)) + 1), sOutSep)
                    sCourse = CmbMethod.Items(2).ToString & sSep & sParts(0) & sSep & sParts(1) & sSep & sParts(2) & sSep & sParts(3) _
                        & sSep & importSide(sParts(4))
                End If
                If Len(sCourse) > 0 Then Me.flexiAddCourse(sCourse, sDU)
            Next

            createTraverse(True, False)
            Return True

        Catch ex As Exception
            MsgBox(Err.Description)
            Return False
        End Try
    End Function

    ''' <summary>The side marker of a course for the side word of a traverse file (70196 is left).</summary>
    Private Function importSide(ByVal sSide As String) As String
        If sSide = StringTable.GetString(70196) Then Return StringTable.GetString(16946)
        Return StringTable.GetString(16955)
    End Function

    ' ---- handlers -------------------------------------------------------------------------------

    ''' <summary>Makes the set-start tool current: the next click on the map sets the start point.</summary>
    Private Sub CmdDrawStart_Click(ByVal sender As Object, ByVal e As EventArgs)
        activateTool(StringTable.GetString(4813), StringTable.GetString(5811))
    End Sub

    ''' <summary>
    ''' Asks for the start point's X and Y (CogoInputForm; the third box is not used) and sets it
    ''' when both are numbers.
    ''' </summary>
    Private Sub CmdEditStart_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pPrompt As New CogoInputForm
        Dim sX As String = ""
        Dim sY As String = ""
        Dim sResult As String
        Dim sParts() As String

        Try
            If IsNumeric(LabXStart.Text) Then sX = CStr(CDbl(LabXStart.Text))
            If IsNumeric(LabYStart.Text) Then sY = CStr(CDbl(LabYStart.Text))
            sResult = pPrompt.getModalResult(Me.Text, sX, sY, "", Label1.Text, Label2.Text, "", _
                                             StringTable.GetString(6779), StringTable.GetString(6779), StringTable.GetString(10551), _
                                             True, True, False, Nothing)
            sParts = Split(sResult, StringTable.GetString(12021))
            If sParts.Length < 2 Then Exit Sub
            If IsNumeric(sParts(0)) And IsNumeric(sParts(1)) Then setStart(CDbl(sParts(0)), CDbl(sParts(1)))
        Catch ex As Exception
            MsgBox(Err.Description)
        Finally
            pPrompt.Dispose()
        End Try
    End Sub

    ''' <summary>The lists are picked from, not typed into.</summary>
    Private Sub Combo_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>Shows the entry frame of the chosen course kind.</summary>
    Private Sub CmbMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        FrStraight.Visible = (CmbMethod.SelectedIndex = 0)
        FrCurve.Visible = (CmbMethod.SelectedIndex = 1)
        FrTanCurve.Visible = (CmbMethod.SelectedIndex = 2)
        FrQuickDir.Enabled = Not directionBox() Is Nothing
        checkCourse()
    End Sub

    ''' <summary>The attribute page shows the fields of the current layer.</summary>
    Private Sub TabPage4_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Try
            loadAttributeFields()
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    Private Sub TxtC1_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        checkCourse()
    End Sub

    Private Sub TxtC1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isNumberKey(TxtC1, e.KeyChar, False)
    End Sub

    Private Sub TxtC1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    Private Sub TxtC2_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        checkCourse()
    End Sub

    Private Sub TxtC2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isNumberKey(TxtC2, e.KeyChar, False)
    End Sub

    Private Sub TxtC2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    ''' <summary>The value labels follow the curve method.</summary>
    Private Sub CmbCMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim sLabels() As String
        If CmbCMethod.SelectedIndex < 0 Then Exit Sub
        sLabels = methodLabels(1, CmbCMethod.SelectedIndex)
        LabC1.Text = sLabels(0)
        LabC2.Text = sLabels(1)
        LabC3.Text = sLabels(2)
        checkCourse()
    End Sub

    ''' <summary>
    ''' Switches to the to-point method and makes the get-XY tool current: the next click on the
    ''' map writes its X and Y into the two boxes.
    ''' </summary>
    Private Sub CmdGetXY_Click(ByVal sender As Object, ByVal e As EventArgs)
        CmbSMethod.SelectedIndex = 3
        activateTool(StringTable.GetString(4813), StringTable.GetString(4994))
    End Sub

    Private Sub TxtS2_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        checkCourse()
    End Sub

    ''' <summary>The second value is a distance, or a dY or Y that may be negative.</summary>
    Private Sub TxtS2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isNumberKey(TxtS2, e.KeyChar, CmbSMethod.SelectedIndex >= 2)
    End Sub

    Private Sub TxtS2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    ''' <summary>m_CapCourse marks the first value as changed since it got the focus.</summary>
    Private Sub TxtS1_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        m_CapCourse = True
        checkCourse()
    End Sub

    ''' <summary>A changed direction is rewritten in the standard form.</summary>
    Private Sub TxtS1_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If m_CapCourse And directionBox() Is TxtS1 Then standardBox(TxtS1)
        m_CapCourse = False
    End Sub

    Private Sub TxtS1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    Private Sub TxtS1_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        TxtS1.SelectAll()
        m_CapCourse = False
    End Sub

    ''' <summary>The value labels follow the straight-line method; the quick directions serve the direction method.</summary>
    Private Sub CmbSMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim sLabels() As String
        If CmbSMethod.SelectedIndex < 0 Then Exit Sub
        sLabels = methodLabels(0, CmbSMethod.SelectedIndex)
        LabS1.Text = sLabels(0)
        LabS2.Text = sLabels(1)
        FrQuickDir.Enabled = Not directionBox() Is Nothing
        checkCourse()
    End Sub

    ''' <summary>m_CapAng marks the curve direction as changed since it got the focus.</summary>
    Private Sub TxtC3_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        m_CapAng = True
        checkCourse()
    End Sub

    Private Sub TxtC3_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If m_CapAng Then standardBox(TxtC3)
        m_CapAng = False
    End Sub

    ''' <summary>
    ''' A direction takes digits, the decimal and degree-minute-second marks, spaces and the
    ''' quadrant letters N, S, E and W (typed in either case, kept in capitals).
    ''' </summary>
    Private Sub TxtC3_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) Or Char.IsDigit(e.KeyChar) Then Exit Sub
        If (".,-'"" " & ChrW(176)).IndexOf(e.KeyChar) >= 0 Then Exit Sub
        If "NSEW".IndexOf(Char.ToUpper(e.KeyChar)) >= 0 Then
            e.KeyChar = Char.ToUpper(e.KeyChar)
            Exit Sub
        End If
        e.Handled = True
    End Sub

    Private Sub TxtC3_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    Private Sub TxtC3_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        TxtC3.SelectAll()
        m_CapAng = False
    End Sub

    Private Sub TxtT1_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        checkCourse()
    End Sub

    Private Sub TxtT1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isNumberKey(TxtT1, e.KeyChar, False)
    End Sub

    Private Sub TxtT1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    Private Sub TxtT2_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        checkCourse()
    End Sub

    Private Sub TxtT2_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isNumberKey(TxtT2, e.KeyChar, False)
    End Sub

    Private Sub TxtT2_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        courseKeyDown(e)
    End Sub

    ''' <summary>The value labels follow the tangent curve method.</summary>
    Private Sub CmbTMethod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim sLabels() As String
        If CmbTMethod.SelectedIndex < 0 Then Exit Sub
        sLabels = methodLabels(2, CmbTMethod.SelectedIndex)
        LabT1.Text = sLabels(0)
        LabT2.Text = sLabels(1)
        checkCourse()
    End Sub

    ''' <summary>The direction unit is kept in the settings, where the COGO inverse tool reads it.</summary>
    Private Sub CmbAngType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        m_lAngType = CmbAngType.SelectedIndex
        SettingsAccess.Settings.cogoDirUnits = CmbAngType.Text
    End Sub

    ''' <summary>
    ''' The direction type is kept in the settings, where the COGO inverse tool reads it, and the
    ''' picture shows how it measures: polar, north azimuth, south azimuth or quadrant bearing (the
    ''' order of the list, as CogoFunctions reads the type).
    ''' </summary>
    Private Sub CmbDirType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        m_lDirType = CmbDirType.SelectedIndex
        SettingsAccess.Settings.cogoDirType = CmbDirType.Text
        Select Case m_lDirType
            Case 0
                PicDir.Image = ToolImageResources.ang_polar
            Case 1
                PicDir.Image = ToolImageResources.ang_NA
            Case 2
                PicDir.Image = ToolImageResources.ang_SA
            Case 3
                PicDir.Image = ToolImageResources.ang_QB
        End Select
    End Sub

    ''' <summary>The angle precision is kept in the settings, where the COGO tools read it.</summary>
    Private Sub TxtAPrec_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If IsNumeric(TxtAPrec.Text) Then SettingsAccess.Settings.cogoAngPrec = CShort(TxtAPrec.Text)
    End Sub

    Private Sub TxtAPrec_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not (Char.IsControl(e.KeyChar) Or Char.IsDigit(e.KeyChar))
    End Sub

    Private Sub TxtLPrec_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not (Char.IsControl(e.KeyChar) Or Char.IsDigit(e.KeyChar))
    End Sub

    ''' <summary>The linear precision is kept in the settings, where the COGO tools read it.</summary>
    Private Sub TxtLPrec_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        If IsNumeric(TxtLPrec.Text) Then SettingsAccess.Settings.cogoLinPrec = CShort(TxtLPrec.Text)
    End Sub

    Private Sub Cmd90Minus_Click(ByVal sender As Object, ByVal e As EventArgs)
        turnDirection(-90)
    End Sub

    ''' <summary>Makes the segment-direction tool current: the next click on a line reads its direction.</summary>
    Private Sub CmdGetDir_Click(ByVal sender As Object, ByVal e As EventArgs)
        activateTool(StringTable.GetString(4813), StringTable.GetString(4840))
    End Sub

    Private Sub Cmd90Plus_Click(ByVal sender As Object, ByVal e As EventArgs)
        turnDirection(90)
    End Sub

    ''' <summary>
    ''' Adds the course in the boxes of the chosen kind to the grid (its kind, each value after its
    ''' label, and a curve's side) with the chosen direction type and unit, rebuilds and draws the
    ''' traverse, and empties the boxes for the next course.
    ''' </summary>
    Private Sub CmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sSep As String = StringTable.GetString(15268)
        Dim sCourse As String
        Dim sSide As String

        Try
            If Not directionBox() Is Nothing Then standardBox(directionBox())

            Select Case CmbMethod.SelectedIndex
                Case 0
                    sCourse = CmbMethod.Text & sSep & LabS1.Text & sSep & TxtS1.Text & sSep & LabS2.Text & sSep & TxtS2.Text
                Case 1
                    sSide = If(OpCLeft.Checked, StringTable.GetString(16946), StringTable.GetString(16955))
                    sCourse = CmbMethod.Text & sSep & LabC1.Text & sSep & TxtC1.Text & sSep & LabC2.Text & sSep & TxtC2.Text _
                        & sSep & LabC3.Text & sSep & TxtC3.Text & sSep & sSide
                Case 2
                    sSide = If(OpTLeft.Checked, StringTable.GetString(16946), StringTable.GetString(16955))
                    sCourse = CmbMethod.Text & sSep & LabT1.Text & sSep & TxtT1.Text & sSep & LabT2.Text & sSep & TxtT2.Text & sSep & sSide
                Case Else
                    Beep()
                    Exit Sub
            End Select

            Me.flexiAddCourse(sCourse, CmbDirType.Text & sSep & CmbAngType.Text)
            createTraverse(True, False)

            TxtS1.Text = ""
            TxtS2.Text = ""
            TxtC1.Text = ""
            TxtC2.Text = ""
            TxtC3.Text = ""
            TxtT1.Text = ""
            TxtT2.Text = ""
            checkCourse()
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Finishes the traverse: it is built from the grid, drawn, and written as a new feature of the
    ''' current layer with the ticked attributes. A traverse already written and not changed since
    ''' (bPLDone), or no course at all, beeps instead, so the same feature is not written twice.
    ''' </summary>
    Private Sub CmdFinish_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Me.PFlexGrid.RowCount = 0 Or bPLDone Then
            Beep()
            Exit Sub
        End If
        createTraverse(True, True)
    End Sub

    ''' <summary>A course picked in the grid can be edited or deleted.</summary>
    Private Sub PFlexGrid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim bRow As Boolean = (e.RowIndex >= 0 And e.RowIndex < Me.PFlexGrid.RowCount)
        CmdEditCourse.Enabled = bRow
        CmdDeleteCourse.Enabled = bRow
    End Sub

    ''' <summary>
    ''' Starts over: the courses, the traverse and its drawing and the misclosure are cleared, and
    ''' the current point goes back to the start point.
    ''' </summary>
    Private Sub CmdCogoReset_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.clearFlexi()
        m_pPLNew = Nothing
        m_pPLAdjusted = Nothing
        m_pSegPL = Nothing
        m_CurrDir = 0
        bPLDone = True
        LabXCur.Text = LabXStart.Text
        LabYCur.Text = LabYStart.Text
        LabDeltaX.Text = ""
        LabDeltaY.Text = ""
        LabDelta.Text = ""
        LabAcc.Text = ""
        CmdAdjust.Enabled = False
        CmdAccept.Enabled = False
        CmdReject.Enabled = False
        CmdEditCourse.Enabled = False
        CmdDeleteCourse.Enabled = False
        drawTraverse()
        checkCourse()
    End Sub

    ''' <summary>Zooms the map to the traverse, with a margin, and draws it.</summary>
    Private Sub CmdZoomToTraverse_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pEnv As IEnvelope
        If m_pPLNew Is Nothing Or m_Document Is Nothing Then
            Beep()
            Exit Sub
        End If
        If m_pPLNew.IsEmpty Then
            Beep()
            Exit Sub
        End If
        pEnv = traverseInMap(m_pPLNew).Envelope
        pEnv.Expand(1.2, 1.2, True)
        CType(m_Document.FocusMap, IActiveView).Extent = pEnv
        drawTraverse()
    End Sub

    ''' <summary>
    ''' Writes a copy of the traverse, moved by dX and dY of the copy-offset boxes, as a new feature
    ''' of the current layer with the ticked attributes.
    ''' </summary>
    Private Sub CmdCopyTraverse_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pCopy As IPolyline
        If m_pPLNew Is Nothing Or Not (IsNumeric(TxtDx.Text) And IsNumeric(TxtDy.Text)) Then
            Beep()
            Exit Sub
        End If
        If m_pPLNew.IsEmpty Then
            Beep()
            Exit Sub
        End If
        pCopy = CType(CType(m_pPLNew, ESRI.ArcGIS.esriSystem.IClone).Clone, IPolyline)
        CType(pCopy, ITransform2D).Move(CDbl(TxtDx.Text), CDbl(TxtDy.Text))
        If storeTraverse(pCopy) Then drawTraverse()
    End Sub

    ''' <summary>Writes the courses to a traverse file the user names (exportTraverse).</summary>
    Private Sub CmdExport_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pDialog As New SaveFileDialog
        If Me.PFlexGrid.RowCount = 0 Then
            Beep()
            Exit Sub
        End If
        Try
            If pDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then exportTraverse(pDialog.FileName)
        Finally
            pDialog.Dispose()
        End Try
    End Sub

    ''' <summary>Reads the courses of a traverse file the user picks (importTraverse).</summary>
    Private Sub CmdImport_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pDialog As New OpenFileDialog
        Try
            If pDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then importTraverse(pDialog.FileName)
        Finally
            pDialog.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Makes the select-inverse tool current: the next click on a feature reads its traverse into
    ''' gridvertices and the ticked fields of gridcodeconfig, which is filled first.
    ''' </summary>
    Private Sub CmdSelectInverse_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            loadAttributeFields()
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
        ' The traverse the tool reads in is not written yet.
        bPLDone = False
        activateTool("Under_Construction", "CytaRen_09_ETCogoAngles")
    End Sub

    ''' <summary>
    ''' Edits the picked course in InputBoxForm, which opens with the course's method, values and
    ''' side, and rebuilds the traverse with what comes back; nothing changes when it is closed
    ''' without OK. A course that cannot be read beeps.
    ''' </summary>
    Private Sub CmdEditCourse_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pRow As DataGridViewRow = Me.PFlexGrid.CurrentRow
        Dim pEdit As InputBoxForm
        Dim sParts() As String
        Dim iKind As Integer
        Dim iMethod As Integer
        Dim sSubMethod As String
        Dim sNumber As String = StringTable.GetString(6779)
        Dim sText As String = StringTable.GetString(10551)
        Dim sType1 As String = sNumber
        Dim sType3 As String = sNumber
        Dim sDefault3 As String = ""
        Dim sPar3 As String = ""
        Dim bLeft As Boolean = False
        Dim bMinus As Boolean
        Dim sNew As String

        If pRow Is Nothing Then
            Beep()
            Exit Sub
        End If
        sParts = Split(pRow.Cells(1).Value.ToString, StringTable.GetString(15268))
        iKind = kindIndex(sParts(0))
        iMethod = courseMethod(sParts, iKind)
        If iMethod < 0 Then
            Beep()
            Exit Sub
        End If

        Try
            Select Case iKind
                Case 0
                    sSubMethod = CmbSMethod.Items(iMethod).ToString
                    If iMethod = 0 Then sType1 = sText
                Case 1
                    sSubMethod = CmbCMethod.Items(iMethod).ToString
                    sPar3 = sParts(5)
                    sDefault3 = sParts(6)
                    sType3 = sText
                    bLeft = (sParts(7) = StringTable.GetString(16946))
                Case Else
                    sSubMethod = CmbTMethod.Items(iMethod).ToString
                    bLeft = (sParts(5) = StringTable.GetString(16946))
            End Select
            ' Offsets and coordinates may be negative.
            bMinus = (iKind = 0 And iMethod >= 2)

            pEdit = New InputBoxForm
            sNew = pEdit.getModalResult(Me.Text, sParts(2), sParts(4), sParts(1), sParts(3), sType1, sNumber, bMinus, bMinus, _
                                        sParts(0), sSubMethod, bLeft, sDefault3, sPar3, sType3, False)
            pEdit.Dispose()
            If Len(sNew) = 0 Then Exit Sub

            pRow.Cells(1).Value = sNew
            createTraverse(True, False)
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    ''' <summary>Deletes the picked course and rebuilds the traverse without it.</summary>
    Private Sub CmdDeleteCourse_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Me.PFlexGrid.CurrentRow Is Nothing Then
            Beep()
            Exit Sub
        End If
        Me.PFlexGrid.Rows.Remove(Me.PFlexGrid.CurrentRow)
        CmdEditCourse.Enabled = False
        CmdDeleteCourse.Enabled = False
        createTraverse(True, False)
    End Sub

    ''' <summary>A click on a use box takes effect at once, not when the cell is left.</summary>
    Private Sub PFlexGridAtt_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.ColumnIndex = 1 And e.RowIndex >= 0 Then
            Me.PFlexGridAtt.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>A value being typed is a value to use, so its row is ticked.</summary>
    Private Sub PFlexGridAtt_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
        If Me.PFlexGridAtt.CurrentCell Is Nothing Then Exit Sub
        If Me.PFlexGridAtt.CurrentCell.ColumnIndex = 2 Then
            Me.PFlexGridAtt.CurrentRow.Cells(1).Value = True
        End If
    End Sub

    ''' <summary>Leaves a use box once the mouse is released on it, so its value is stored.</summary>
    Private Sub PFlexGridAtt_CellMouseUp(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs)
        If e.ColumnIndex = 1 And e.RowIndex >= 0 Then
            Me.PFlexGridAtt.EndEdit()
        End If
    End Sub

    ''' <summary>A click on a field offers the values the layer already holds in it.</summary>
    Private Sub PFlexGridAtt_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Exit Sub
        Try
            fillValueLists(Me.PFlexGridAtt.Rows(e.RowIndex).Cells(0).Value.ToString)
        Catch ex As Exception
            MsgBox(Err.Description)
        End Try
    End Sub

    ''' <summary>Unticks every attribute.</summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.PFlexGridAtt.EndEdit()
        For Each pRow As DataGridViewRow In Me.PFlexGridAtt.Rows
            pRow.Cells(1).Value = False
        Next
    End Sub

    ''' <summary>Ticks every attribute.</summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.PFlexGridAtt.EndEdit()
        For Each pRow As DataGridViewRow In Me.PFlexGridAtt.Rows
            pRow.Cells(1).Value = True
        Next
    End Sub

    ''' <summary>The copy offsets are numbers, negative ones included.</summary>
    Private Sub TxtDxDy_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isNumberKey(CType(sender, TextBox), e.KeyChar, True)
    End Sub

    ''' <summary>An open traverse has no misclosure to work out or adjust.</summary>
    Private Sub OpOpen_Click(ByVal sender As Object, ByVal e As EventArgs)
        CmdCalcMis.Enabled = False
        CmdAdjust.Enabled = False
    End Sub

    ''' <summary>A closed traverse should end at its start, so its misclosure can be worked out.</summary>
    Private Sub OpClosed_Click(ByVal sender As Object, ByVal e As EventArgs)
        CmdCalcMis.Enabled = True
    End Sub

    ''' <summary>Works out the misclosure of the traverse (showMisclosure).</summary>
    Private Sub CmdCalcMis_Click(ByVal sender As Object, ByVal e As EventArgs)
        If m_pPLNew Is Nothing Then
            Beep()
            Exit Sub
        End If
        If m_pPLNew.IsEmpty Then
            Beep()
            Exit Sub
        End If
        showMisclosure(m_pPLNew)
    End Sub

    ''' <summary>Drops the adjusted traverse; the traverse of the courses is shown again.</summary>
    Private Sub CmdReject_Click(ByVal sender As Object, ByVal e As EventArgs)
        m_pPLAdjusted = Nothing
        CmdAccept.Enabled = False
        CmdReject.Enabled = False
        If Not m_pPLNew Is Nothing Then showMisclosure(m_pPLNew)
        drawTraverse()
    End Sub

    ''' <summary>
    ''' Writes the adjusted traverse as a new feature of the current layer with the ticked
    ''' attributes.
    ''' </summary>
    Private Sub CmdAccept_Click(ByVal sender As Object, ByVal e As EventArgs)
        If m_pPLAdjusted Is Nothing Then
            Beep()
            Exit Sub
        End If
        If storeTraverse(m_pPLAdjusted) Then
            m_pPLAdjusted = Nothing
            CmdAccept.Enabled = False
            CmdReject.Enabled = False
            bPLDone = True
            drawTraverse()
        End If
    End Sub

    ''' <summary>
    ''' Adjusts the closed traverse (CogoFunctions.ET_CorrectCrandall) and shows the adjusted one and
    ''' its misclosure, to be accepted or rejected.
    ''' </summary>
    Private Sub CmdAdjust_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim pAdjusted As IPolyline
        If m_pPLNew Is Nothing Then
            Beep()
            Exit Sub
        End If
        pAdjusted = CogoFunctions.ET_CorrectCrandall(m_pPLNew)
        If pAdjusted Is Nothing Then
            Beep()
            Exit Sub
        End If
        pAdjusted.SpatialReference = m_pPLNew.SpatialReference
        m_pPLAdjusted = pAdjusted
        CmdAccept.Enabled = True
        CmdReject.Enabled = True
        showMisclosure(m_pPLAdjusted)
        drawTraverse()
    End Sub

    ''' <summary>A picked code goes into the current attribute row.</summary>
    Private Sub ListSubtype_Click(ByVal sender As Object, ByVal e As EventArgs)
        pickValue(ListSubtype)
    End Sub

    ''' <summary>A picked value goes into the current attribute row.</summary>
    Private Sub ListDomain_Click(ByVal sender As Object, ByVal e As EventArgs)
        pickValue(ListDomain)
    End Sub

End Class
End Namespace
