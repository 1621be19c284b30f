Imports CogoTools
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The smoothing, densify and generalize tools (a dragged box) and commands (the selected lines of
''' the target layer), and the selection tools (box, circle, polygon, line; S picks the layer, D
''' clears it), each run through its own handlers as ArcMap runs them.
''' </summary>
Public Class SmoothSelectTests
    Private ReadOnly host As New Host()

    ''' <summary>The vertices of a feature's shape as (x, y) pairs.</summary>
    Private Function Vertices(oid As Integer, Optional fc As FeatureClass = Nothing) As List(Of Double())
        Dim pc As IPointCollection = CType(If(fc, host.Lines).GetFeature(oid).Shape, IPointCollection)
        Dim l As New List(Of Double())
        For i As Integer = 0 To pc.PointCount - 1
            l.Add({pc.Point(i).X, pc.Point(i).Y})
        Next
        Return l
    End Function

    Private Shared Sub AssertAt(x As Double, y As Double, p As Double())
        Assert.Equal(x, p(0), 6)
        Assert.Equal(y, p(1), 6)
    End Sub

    ''' <summary>
    ''' Runs a handler and returns how many message boxes it showed (closed as they show, so that a
    ''' box from a handler's error fails the test instead of hanging the run).
    ''' </summary>
    Private Shared Function Messages(handler As Action) As Integer
        Dim shown = MessageBoxes.Watch()
        handler()
        Return shown()
    End Function

    ''' <summary>Records a drag between two map points and presses the button there, as the user drags a box.</summary>
    Private Function DragBox(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool, x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional button As Integer = 1, Optional shift As Integer = 0) As Integer
        host.Map.Display.RecordDrag(Host.Px(x1), Host.Py(y1), Host.Px(x2), Host.Py(y2))
        Return Messages(Sub() tool.OnMouseDown(button, shift, Host.Px(x1), Host.Py(y1)))
    End Function

    ''' <summary>Selects the tool, moves the pointer onto the map and releases S (its prompt answered before).</summary>
    Private Shared Function PressS(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool) As Integer
        tool.OnClick()
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        Return Messages(Sub() tool.OnKeyUp(Asc("S"), 0))
    End Function

    Private Function Selected(layer As FeatureLayer) As List(Of Integer)
        Dim ids As New List(Of Integer)
        Dim e As IEnumIDs = CType(layer, IFeatureSelection).SelectionSet.IDs
        Dim id As Integer = e.Next()
        While id >= 0
            ids.Add(id)
            id = e.Next()
        End While
        ids.Sort()
        Return ids
    End Function

    ' ---- smoothing ----

    ' The line the smoothing tests use: four vertices, three stretches.
    Private Function WaveLine() As Integer
        Return host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 30, 30, 30, 40, 10))
    End Function

    <Fact>
    Public Sub BezierToolTurnsTheLinesInTheBoxIntoBezierCurvesOfTheSmoothnessSetWithS()
        Host.Restoring({"BezierSmoothness"},
                       Sub()
                           Dim oid As Integer = WaveLine()
                           Dim away As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 60, 70, 80, 80, 60))
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETSmoothBezier()
                           host.HandOver(tool)
                           Host.Answer(Of RangePromptForm)(Sub(f)
                                                               f.FirstCombo.Text = "4"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           Assert.Equal(0, PressS(tool))
                           Assert.Equal(4, SettingsAccess.Settings.BezierSmoothness)
                           Assert.Equal(0, DragBox(tool, 5, 35, 45, 5))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           ' 4 points for each of the 3 stretches, the ends kept, the vertices as control points.
                           Assert.Equal(13, pts.Count)
                           AssertAt(10, 10, pts(0))
                           AssertAt(25, 25, pts(6))
                           AssertAt(40, 10, pts(12))
                           Assert.Equal(3, Vertices(away).Count)
                       End Sub)
    End Sub

    <Fact>
    Public Sub BezierCommandSmoothsTheSelectedLinesWithTheAnsweredSmoothness()
        Host.Restoring({"BezierSmoothness"},
                       Sub()
                           Dim oid As Integer = WaveLine()
                           Dim other As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 20, 70, 30, 50))
                           CType(host.LineLayer, IFeatureSelection).Add(host.Lines.GetFeature(oid))
                           host.StartEditing(host.LineLayer)
                           Dim command As New CytaRen.ETSmoothBezierCommand()
                           host.HandOver(command)
                           Host.Answer(Of RangePromptForm)(Sub(f)
                                                               f.FirstCombo.Text = "2"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           Assert.Equal(0, Messages(AddressOf command.OnClick))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           Assert.Equal(7, pts.Count)
                           AssertAt(25, 25, pts(3))
                           Assert.Equal(3, Vertices(other).Count)
                           Assert.Equal(2, SettingsAccess.Settings.BezierSmoothness)
                       End Sub)
    End Sub

    <Fact>
    Public Sub BSplineToolTurnsTheLinesInTheBoxIntoBSplinesOfTheSetOrder()
        Host.Restoring({"BSmoothness", "BFreedom"},
                       Sub()
                           SettingsAccess.Settings.BSmoothness = 4
                           SettingsAccess.Settings.BFreedom = 3
                           Dim oid As Integer = WaveLine()
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETSmoothBSpline()
                           host.HandOver(tool)
                           ' S splits the reply on a hidden (empty) separator: one field, not a number, so the
                           ' tool shows its message and keeps the set values.
                           Host.Answer(Of RangePromptForm)(Sub(f)
                                                               f.FirstCombo.Text = "6"
                                                               f.SecondCombo.Text = "5"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           Assert.Equal(1, PressS(tool))
                           Assert.Equal(4, SettingsAccess.Settings.BSmoothness)
                           Assert.Equal(3, SettingsAccess.Settings.BFreedom)
                           Assert.Equal(0, DragBox(tool, 5, 35, 45, 5))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           ' Order 3: the middle of the curve is the middle of the second stretch.
                           Assert.Equal(13, pts.Count)
                           AssertAt(10, 10, pts(0))
                           AssertAt(25, 30, pts(6))
                           AssertAt(40, 10, pts(12))
                       End Sub)
    End Sub

    <Fact>
    Public Sub BSplineCommandSmoothsTheSelectionWithTheAnsweredPairAndSavesIt()
        Host.Restoring({"BSmoothness", "BFreedom"},
                       Sub()
                           Dim oid As Integer = WaveLine()
                           CType(host.LineLayer, IFeatureSelection).Add(host.Lines.GetFeature(oid))
                           host.StartEditing(host.LineLayer)
                           Dim command As New CytaRen.ETSmoothBSplineCommand()
                           host.HandOver(command)
                           Host.Answer(Of RangePromptForm)(Sub(f)
                                                               f.FirstCombo.Text = "2"
                                                               f.SecondCombo.Text = "3"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           Assert.Equal(0, Messages(AddressOf command.OnClick))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           Assert.Equal(7, pts.Count)
                           AssertAt(25, 30, pts(3))
                           Assert.Equal(2, SettingsAccess.Settings.BSmoothness)
                           Assert.Equal(3, SettingsAccess.Settings.BFreedom)
                       End Sub)
    End Sub

    <Fact>
    Public Sub TSplineToolTakesTheBSplineBranchWithTheTensionSetWithSAsTheOrder()
        Host.Restoring({"TSmoothness", "TTension"},
                       Sub()
                           Dim oid As Integer = WaveLine()
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETSmoothTSpline()
                           host.HandOver(tool)
                           Host.Answer(Of RangePromptForm)(Sub(f)
                                                               f.FirstCombo.Text = "4"
                                                               f.SecondCombo.Text = "3"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           Assert.Equal(0, PressS(tool))
                           Assert.Equal(4, My.Settings.TSmoothness)
                           Assert.Equal(3, My.Settings.TTension)
                           Assert.Equal(0, DragBox(tool, 5, 35, 45, 5))
                           ' The curve type is a hidden (empty) string here: the B-spline of order 3.
                           Dim pts As List(Of Double()) = Vertices(oid)
                           Assert.Equal(13, pts.Count)
                           AssertAt(25, 30, pts(6))
                       End Sub)
    End Sub

    <Fact>
    Public Sub TSplineCommandRejectsTheReplyItCannotSplitAndLeavesTheLine()
        Dim smooth As Short = SettingsAccess.Settings.TSmoothness
        Host.Restoring({"TSmoothness", "TTension"},
                       Sub()
                           Dim oid As Integer = WaveLine()
                           CType(host.LineLayer, IFeatureSelection).Add(host.Lines.GetFeature(oid))
                           host.StartEditing(host.LineLayer)
                           Dim command As New CytaRen.ETSmoothTSplineCommand()
                           host.HandOver(command)
                           Host.Answer(Of RangePromptForm)(Sub(f)
                                                               f.FirstCombo.Text = "4"
                                                               f.SecondCombo.Text = "20"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           ' The separator it splits the reply on is a hidden (empty) string: the reply is one
                           ' field, not a number, and the command stops with its message.
                           Assert.Equal(1, Messages(AddressOf command.OnClick))
                           Assert.Equal(4, Vertices(oid).Count)
                           Assert.Equal(smooth, SettingsAccess.Settings.TSmoothness)
                           Assert.Equal(0, host.Editor.Operations.Count)
                       End Sub)
    End Sub

    <Fact>
    Public Sub SmoothingARingKeepsThePolygonClosed()
        Host.Restoring({"BezierSmoothness"},
                       Sub()
                           SettingsAccess.Settings.BezierSmoothness = 3
                           Dim oid As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
                           host.StartEditing(host.PolygonLayer)
                           Dim tool As New CytaRen.ETSmoothBezier()
                           host.HandOver(tool)
                           Assert.Equal(0, DragBox(tool, 5, 35, 35, 5))
                           Dim shape As IPolygon = CType(host.Polygons.GetFeature(oid).Shape, IPolygon)
                           Dim pts As List(Of Double()) = Vertices(oid, host.Polygons)
                           ' A vertex is put in the middle of a side, and the ring is one curve from there round.
                           Assert.Equal(16, pts.Count)
                           Assert.Equal(pts(0)(0), pts(pts.Count - 1)(0), 6)
                           Assert.Equal(pts(0)(1), pts(pts.Count - 1)(1), 6)
                           Dim area As Double = CType(shape, IArea).Area
                           Assert.True(area > 0 And area < 400)
                       End Sub)
    End Sub

    <Fact>
    Public Sub SmoothingRefusesAClassOf100FeaturesWithoutTheAdvancedLicence()
        For i As Integer = 1 To 99
            host.Lines.AddFeature(Host.Shape(Of Polyline)(50, i * 0.5, 60, i * 0.5))
        Next
        Dim oid As Integer = WaveLine()
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETSmoothBezier()
        host.HandOver(tool)
        Assert.Equal(1, DragBox(tool, 5, 35, 45, 5))
        Assert.Equal(4, Vertices(oid).Count)
    End Sub

    ' ---- densify / generalize ----

    <Fact>
    Public Sub DensifyToolSplitsTheLinesInTheBoxToTheLengthSetWithS()
        Host.Restoring({"DenTol1", "DenTol2"},
                       Sub()
                           Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10))
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETDensify()
                           host.HandOver(tool)
                           Host.AnswerTwo("2", "0.1")
                           Assert.Equal(0, PressS(tool))
                           Assert.Equal(2.0, SettingsAccess.Settings.DenTol1)
                           Assert.Equal(0.1, SettingsAccess.Settings.DenTol2)
                           Assert.Equal(0, DragBox(tool, 5, 15, 25, 5))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           Assert.Equal(6, pts.Count)
                           AssertAt(12, 10, pts(1))
                           AssertAt(20, 10, pts(5))
                           Assert.Equal(1, host.Editor.Operations.Count)
                       End Sub)
    End Sub

    <Fact>
    Public Sub DensifyToolAsksForTheTolerancesWhenSetToAskEachTime()
        Host.Restoring({"DenTol1", "DenTol2", "GenParEach"},
                       Sub()
                           SettingsAccess.Settings.GenParEach = True
                           Dim oid As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10))
                           host.StartEditing(host.PolygonLayer)
                           Dim tool As New CytaRen.ETDensify()
                           host.HandOver(tool)
                           Host.AnswerTwo("5", "0")
                           Assert.Equal(0, DragBox(tool, 5, 25, 25, 5))
                           ' Each 10-unit side in two: 8 vertices and the closing one.
                           Assert.Equal(9, Vertices(oid, host.Polygons).Count)
                           Assert.Equal(5.0, SettingsAccess.Settings.DenTol1)
                           Assert.Equal(0.0, SettingsAccess.Settings.DenTol2)
                           ' A first tolerance of 0 is refused with a message, and the shape stays.
                           Host.AnswerTwo("0", "1")
                           Assert.Equal(1, DragBox(tool, 5, 25, 25, 5))
                           Assert.Equal(9, Vertices(oid, host.Polygons).Count)
                           Assert.Equal(5.0, SettingsAccess.Settings.DenTol1)
                       End Sub)
    End Sub

    <Fact>
    Public Sub DensifyByAngleToolDensifiesTheLinesInTheBoxWithTheTolerancesSetWithS()
        Host.Restoring({"DenATol1", "DenATol2"},
                       Sub()
                           Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10))
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETDensifyByAngle()
                           host.HandOver(tool)
                           Host.AnswerTwo("2.5", "0.5")
                           Assert.Equal(0, PressS(tool))
                           Assert.Equal(2.5, SettingsAccess.Settings.DenATol1)
                           Assert.Equal(0.5, SettingsAccess.Settings.DenATol2)
                           Assert.Equal(0, DragBox(tool, 5, 15, 25, 5))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           Assert.Equal(5, pts.Count)
                           AssertAt(12.5, 10, pts(1))
                       End Sub)
    End Sub

    <Fact>
    Public Sub DensifyCommandDensifiesTheSelectionWithTheAnsweredTolerances()
        Dim tol1 As Double = SettingsAccess.Settings.DenTol1
        Host.Restoring({"DenTol1"},
                       Sub()
                           Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10))
                           Dim other As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 20, 20, 20))
                           CType(host.LineLayer, IFeatureSelection).Add(host.Lines.GetFeature(oid))
                           host.StartEditing(host.LineLayer)
                           Dim command As New CytaRen.ETDensifyCommand()
                           host.HandOver(command)
                           Host.AnswerTwo("2", "0.5")
                           Assert.Equal(0, Messages(AddressOf command.OnClick))
                           Assert.Equal(6, Vertices(oid).Count)
                           Assert.Equal(2, Vertices(other).Count)
                           ' The answer is not saved.
                           Assert.Equal(tol1, SettingsAccess.Settings.DenTol1)
                       End Sub)
    End Sub

    <Fact>
    Public Sub GeneralizeToolDropsTheVerticesWithinTheToleranceSetWithS()
        Host.Restoring({"GenTol"},
                       Sub()
                           Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 15, 10.5, 20, 10, 25, 15, 30, 10))
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETGeneralize()
                           host.HandOver(tool)
                           Host.AnswerNumber("1")
                           Assert.Equal(0, PressS(tool))
                           Assert.Equal(1.0, SettingsAccess.Settings.GenTol)
                           Assert.Equal(0, DragBox(tool, 5, 20, 35, 5))
                           Dim pts As List(Of Double()) = Vertices(oid)
                           Assert.Equal(4, pts.Count)
                           AssertAt(20, 10, pts(1))
                           AssertAt(25, 15, pts(2))
                       End Sub)
    End Sub

    <Fact>
    Public Sub GeneralizeCommandGeneralizesTheSelectionWithTheAnsweredTolerance()
        Host.Restoring({"GenTol"},
                       Sub()
                           Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 15, 10.5, 20, 10, 25, 15, 30, 10))
                           CType(host.LineLayer, IFeatureSelection).Add(host.Lines.GetFeature(oid))
                           host.StartEditing(host.LineLayer)
                           Dim command As New CytaRen.ETGeneralizeCommand()
                           host.HandOver(command)
                           Host.AnswerNumber("6")
                           Assert.Equal(0, Messages(AddressOf command.OnClick))
                           Assert.Equal(2, Vertices(oid).Count)
                           Assert.Equal(6.0, SettingsAccess.Settings.GenTol)
                       End Sub)
    End Sub

    ' ---- selection ----

    ' Three squares: two side by side at the bottom, one at the top right.
    Private Sub ThreeSquares()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 20, 40, 20, 40, 10, 30, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(60, 60, 60, 70, 70, 70, 70, 60, 60, 60))
    End Sub

    <Fact>
    Public Sub BoxSelectsNewAddsWithShiftAndTakesOnlyWholeFeaturesWithTheRightButton()
        Host.Restoring({"Selection_Layer"},
                       Sub()
                           SettingsAccess.Settings.Selection_Layer = "<none>"
                           ThreeSquares()
                           host.StartEditing(host.PolygonLayer)
                           Dim tool As New CytaRen.ETSelectByBox()
                           host.HandOver(tool)
                           Assert.Equal(0, DragBox(tool, 5, 25, 35, 5))
                           Assert.Equal({1, 2}, Selected(host.PolygonLayer))
                           Assert.Equal(0, DragBox(tool, 55, 75, 65, 65))
                           Assert.Equal({3}, Selected(host.PolygonLayer))
                           Assert.Equal(0, DragBox(tool, 5, 25, 15, 15, 1, 1))
                           Assert.Equal({1, 3}, Selected(host.PolygonLayer))
                           Assert.Equal(0, DragBox(tool, 5, 25, 35, 5, 2))
                           Assert.Equal({1}, Selected(host.PolygonLayer))
                       End Sub)
    End Sub

    <Fact>
    Public Sub BoxSelectsOnTheLayerPickedWithSUntilDClearsIt()
        Host.Restoring({"Selection_Layer"},
                       Sub()
                           ThreeSquares()
                           host.Points.AddFeature(Host.Pt(15, 15))
                           host.StartEditing(host.PolygonLayer)
                           Dim tool As New CytaRen.ETSelectByBox()
                           host.HandOver(tool)
                           tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Points"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           Assert.Equal(0, Messages(Sub() tool.OnKeyUp(Asc("S"), 0)))
                           Assert.Equal("Points", SettingsAccess.Settings.Selection_Layer)
                           Assert.Equal(0, DragBox(tool, 5, 25, 35, 5))
                           Assert.Equal({1}, Selected(host.PointLayer))
                           Assert.Empty(Selected(host.PolygonLayer))
                           Assert.Equal(0, Messages(Sub() tool.OnKeyUp(Asc("D"), 0)))
                           Assert.Equal("<none>", SettingsAccess.Settings.Selection_Layer)
                           Assert.Equal(0, DragBox(tool, 5, 25, 35, 5))
                           Assert.Equal({1, 2}, Selected(host.PolygonLayer))
                       End Sub)
    End Sub

    <Fact>
    Public Sub CircleSelectsOnThePickedLayerWithoutAnEditSession()
        Host.Restoring({"Selection_Layer"},
                       Sub()
                           ThreeSquares()
                           Dim tool As New CytaRen.ETSelectByCircle()
                           host.HandOver(tool)
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Polygons"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           Assert.Equal(0, Messages(Sub() tool.OnKeyUp(83, 0)))
                           ' A circle round (25, 15) of radius 6 reaches both bottom squares.
                           Assert.Equal(0, DragBox(tool, 25, 15, 31, 15))
                           Assert.Equal({1, 2}, Selected(host.PolygonLayer))
                           ' With the right button only squares wholly inside: a circle of radius 10 round (15, 15).
                           Assert.Equal(0, DragBox(tool, 15, 15, 25, 15, 2))
                           Assert.Equal({1}, Selected(host.PolygonLayer))
                           Assert.Equal(0, DragBox(tool, 65, 65, 66, 65, 1, 1))
                           Assert.Equal({1, 3}, Selected(host.PolygonLayer))
                       End Sub)
    End Sub

    <Fact>
    Public Sub PolygonSelectsWhatItTouchesOnTheEditLayerAfterD()
        Host.Restoring({"Selection_Layer"},
                       Sub()
                           SettingsAccess.Settings.Selection_Layer = "Points"
                           ThreeSquares()
                           host.StartEditing(host.PolygonLayer)
                           Dim tool As New CytaRen.ETSelectByPolygon()
                           host.HandOver(tool)
                           Assert.Equal(0, Messages(Sub() tool.OnKeyUp(68, 0)))
                           ' A triangle that reaches into the first square and the top one, not the second.
                           For Each xy As Double() In {New Double() {5, 5}, New Double() {65, 65}, New Double() {15, 50}}
                               host.Map.Display.RecordPoint(Host.Px(xy(0)), Host.Py(xy(1)))
                           Next
                           Assert.Equal(0, Messages(Sub() tool.OnMouseDown(1, 0, Host.Px(5), Host.Py(5))))
                           Assert.Equal({1, 3}, Selected(host.PolygonLayer))
                           For Each xy As Double() In {New Double() {35, 5}, New Double() {45, 5}, New Double() {40, 15}}
                               host.Map.Display.RecordPoint(Host.Px(xy(0)), Host.Py(xy(1)))
                           Next
                           Assert.Equal(0, Messages(Sub() tool.OnMouseDown(1, 1, Host.Px(35), Host.Py(5))))
                           Assert.Equal({1, 2, 3}, Selected(host.PolygonLayer))
                       End Sub)
    End Sub

    <Fact>
    Public Sub PolylineSelectsTheFeaturesTheLineCrossesOnThePickedLayer()
        Host.Restoring({"Selection_Layer"},
                       Sub()
                           ThreeSquares()
                           host.StartEditing(host.LineLayer)
                           Dim tool As New CytaRen.ETSelectByPolyline()
                           host.HandOver(tool)
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Polygons"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           Assert.Equal(0, Messages(Sub() tool.OnKeyUp(83, 0)))
                           host.Map.Display.RecordDrag(Host.Px(5), Host.Py(15), Host.Px(35), Host.Py(15))
                           Assert.Equal(0, Messages(Sub() tool.OnMouseDown(1, 0, Host.Px(5), Host.Py(15))))
                           Assert.Equal({1, 2}, Selected(host.PolygonLayer))
                           host.Map.Display.RecordDrag(Host.Px(50), Host.Py(65), Host.Px(65), Host.Py(65))
                           Assert.Equal(0, Messages(Sub() tool.OnMouseDown(1, 1, Host.Px(50), Host.Py(65))))
                           Assert.Equal({1, 2, 3}, Selected(host.PolygonLayer))
                       End Sub)
    End Sub
End Class
