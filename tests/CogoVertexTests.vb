Imports CogoTools
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The COGO tools (the COGO window, the points, directions and traverses written into it, the inverse and
''' the COGO fields) and the vertex and shape tools, through their own handlers.
''' </summary>
Public Class CogoVertexTests
    Implements IDisposable

    Private ReadOnly host As New Host()

    ''' <summary>The precisions as they were before the test: the COGO window's precision boxes write them into the settings.</summary>
    Private ReadOnly precisions As Short() = {SettingsAccess.Settings.cogoLinPrec, SettingsAccess.Settings.cogoAngPrec}

    ''' <summary>The COGO window is one for the whole program: each test leaves it closed and the precisions as they were.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If AppContext.ExtensionHost IsNot Nothing Then
            AppContext.ExtensionHost.Close()
            AppContext.ExtensionHost = Nothing
        End If
        SettingsAccess.Settings.cogoLinPrec = precisions(0)
        SettingsAccess.Settings.cogoAngPrec = precisions(1)
        SettingsAccess.Settings.Save()
    End Sub

    ''' <summary>Opens the COGO window as ETCogoStart does.</summary>
    Private Function OpenCogo() As CogoForm
        Dim start As New CytaRen.ETCogoStart()
        host.HandOver(start)
        start.OnClick()
        Return AppContext.ExtensionHost
    End Function

    ''' <summary>Clicks the tool at map point (x, y) as ArcMap would: move there, press, release.</summary>
    Private Shared Sub ClickAt(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool, x As Double, y As Double)
        tool.OnMouseMove(0, 0, Host.Px(x), Host.Py(y))
        tool.OnMouseDown(1, 0, Host.Px(x), Host.Py(y))
        tool.OnMouseUp(1, 0, Host.Px(x), Host.Py(y))
    End Sub

    ''' <summary>The coordinates of a shape's vertices as "x y" texts.</summary>
    Private Shared Function Vertices(shape As IGeometry) As String()
        Dim pc As IPointCollection = CType(shape, IPointCollection)
        Dim xy As New List(Of String)
        For i As Integer = 0 To pc.PointCount - 1
            xy.Add(Math.Round(pc.Point(i).X, 6) & " " & Math.Round(pc.Point(i).Y, 6))
        Next
        Return xy.ToArray()
    End Function

    ''' <summary>Drags the tool's rubber box from map point (x1, y1) to (x2, y2) with the button (the left one unless given).</summary>
    Private Sub BoxWith(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool, x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional button As Integer = 1)
        host.Map.Display.RecordDrag(Host.Px(x1), Host.Py(y1), Host.Px(x2), Host.Py(y2))
        tool.OnMouseDown(button, 0, Host.Px(x1), Host.Py(y1))
    End Sub

    ''' <summary>A line of two parts: (x1, y1)-(x2, y2) and (x3, y3)-(x4, y4).</summary>
    Private Shared Function TwoPartLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Polyline
        Dim line As New Polyline()
        CType(line, IGeometryCollection).AddGeometry(Host.Shape(Of Path)(x1, y1, x2, y2))
        CType(line, IGeometryCollection).AddGeometry(Host.Shape(Of Path)(x3, y3, x4, y4))
        Return line
    End Function

    ''' <summary>The lines of the class, sorted: their vertices, "(multipart)" for a line of several parts, and NAME.</summary>
    Private Function AllLines() As String()
        Dim lines As New List(Of String)
        For Each line As IFeature In Host.Features(host.Lines)
            lines.Add(String.Join(", ", Vertices(line.Shape)) & If(CType(line.Shape, IGeometryCollection).GeometryCount > 1, " (multipart)", "") & " " & line.Value(line.Fields.FindField("NAME")).ToString())
        Next
        lines.Sort()
        Return lines.ToArray()
    End Function

    <Fact>
    Public Sub CogoStartOpensTheCogoWindowForTheTargetLayer()
        host.StartEditing(host.LineLayer)
        Dim form As CogoForm = OpenCogo()
        Assert.NotNull(form)
        Assert.True(form.Visible)
        Assert.Same(form, OpenCogo())
        host.Editor.StopEditing(False)
        Assert.Null(AppContext.ExtensionHost)
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub CogoStartWithoutATargetLayerReportsAndOpensNothing()
        Dim shown = MessageBoxes.Watch()
        Assert.Null(OpenCogo())
        Assert.Equal(1, shown())
    End Sub

    <Fact>
    Public Sub CogoSetStartWritesTheClickedPointAsStartAndCurrentPoint()
        host.StartEditing(host.LineLayer)
        Dim form As CogoForm = OpenCogo()
        form.TxtLPrec.Text = "2"
        Dim tool As New CytaRen.ETCogoSetStart()
        host.HandOver(tool)
        tool.OnClick()
        ClickAt(tool, 30, 40)
        Assert.Equal({"30.00", "40.00", "30.00", "40.00"}, {form.LabXStart.Text, form.LabYStart.Text, form.LabXCur.Text, form.LabYCur.Text})
        Assert.True(form.CmbMethod.Enabled)
    End Sub

    <Fact>
    Public Sub CogoGetXYWritesTheClickedPointIntoTheStartBoxes()
        host.StartEditing(host.LineLayer)
        Dim form As CogoForm = OpenCogo()
        form.TxtLPrec.Text = "1"
        Dim tool As New CytaRen.ETCogoGetXY()
        host.HandOver(tool)
        tool.OnClick()
        ClickAt(tool, 25.5, 60)
        Assert.Equal({"25.5", "60.0"}, {form.TxtS1.Text, form.TxtS2.Text})
    End Sub

    <Fact>
    Public Sub CogoGetSegmentDirWritesTheDirectionOfTheClickedSegment()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 20, 20, 40))
        host.StartEditing(host.LineLayer)
        Dim form As CogoForm = OpenCogo()
        form.TxtAPrec.Text = "2"
        Dim tool As New CytaRen.ETCogoGetSegmentDir()
        host.HandOver(tool)
        tool.OnClick()
        ClickAt(tool, 15, 15)
        Assert.Equal(CogoFunctions.DegreesToDirection(45, form.CmbDirType.Text, form.CmbAngType.Text, 2), form.TxtS1.Text)
        form.CmbMethod.SelectedIndex = 1
        ClickAt(tool, 20, 30)
        Assert.Equal(CogoFunctions.DegreesToDirection(0, form.CmbDirType.Text, form.CmbAngType.Text, 2), form.TxtC3.Text)
    End Sub

    <Fact>
    Public Sub CogoSelectGetTraverseLoadsTheClickedFeature()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 20, 20, 40))
        host.StartEditing(host.LineLayer)
        Dim form As CogoForm = OpenCogo()
        form.TxtLPrec.Text = "2"
        Dim tool As New CytaRen.ETCogoSelectGetTraverse()
        host.HandOver(tool)
        tool.OnClick()
        ClickAt(tool, 15, 15)
        Assert.Equal(3, form.gridvertices.RowCount)
        Assert.Equal("20.00", form.gridvertices.Rows(2).Cells(1).Value)
        Assert.Equal("40.00", form.gridvertices.Rows(2).Cells(2).Value)
        Assert.Equal({"10.00", "10.00", "20.00", "40.00"}, {form.LabXStart.Text, form.LabYStart.Text, form.LabXCur.Text, form.LabYCur.Text})
        Assert.Equal(2, form.PFlexGrid.RowCount)
        Assert.Equal("1", form.txtSearch.Text)
    End Sub

    <Fact>
    Public Sub CogoInverseBreaksEachLineInABoxIntoItsSegments()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 20, 20, 40), "NAME", "road")
        host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 60, 70, 60, 80, 60))
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETCogoInverse()
        host.HandOver(tool)
        host.Map.Display.RecordDrag(Host.Px(5), Host.Py(45), Host.Px(30), Host.Py(5))
        tool.OnMouseDown(1, 0, Host.Px(5), Host.Py(45))
        Assert.Equal({"10 10, 20 20 road", "20 20, 20 40 road", "60 60, 70 60, 80 60 "}, AllLines())
    End Sub

    <Fact>
    Public Sub AddCogoFieldsAddsTheFieldsToTheChosenLayer()
        Dim before As Integer = host.Lines.Fields.FieldCount
        Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                     f.ChoiceCombo.Text = "Lines"
                                                     f.OkButton.PerformClick()
                                                 End Sub)
        Dim shown = MessageBoxes.Watch()
        Dim command As New CytaRen.ETAddCogoFields()
        host.HandOver(command)
        command.OnClick()
        Assert.Equal(1, shown())
        Assert.Equal(before + 1, host.Lines.Fields.FieldCount)
    End Sub

    <Fact>
    Public Sub InsertVertexPutsAVertexOnBothPolygonsSharingTheClickedEdge()
        Dim a As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        Dim b As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 30, 50, 30, 50, 10, 30, 10))
        Dim tool = host.Ready(New CytaRen.ETInsertVertex(), host.PolygonLayer)
        ClickAt(tool, 30, 20)
        Assert.Contains("30 20", Vertices(host.Polygons.GetFeature(a).Shape))
        Assert.Contains("30 20", Vertices(host.Polygons.GetFeature(b).Shape))
        Assert.Equal(6, Vertices(host.Polygons.GetFeature(a).Shape).Length)
        Assert.Equal(400, CType(host.Polygons.GetFeature(a).Shape, IArea).Area, 6)
    End Sub

    <Fact>
    Public Sub InsertVertexLeavesPolygonsAloneWhereNoneOrMoreThanTwoAreClicked()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 30, 50, 30, 50, 10, 30, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 30, 10, 50, 50, 50, 50, 30, 10, 30))
        Dim tool = host.Ready(New CytaRen.ETInsertVertex(), host.PolygonLayer)
        Dim shown = MessageBoxes.Watch()
        ClickAt(tool, 80, 80)
        Assert.Equal(0, shown())
        ClickAt(tool, 30, 29.9)
        Assert.Empty(host.Editor.Operations)
    End Sub

    <Fact>
    Public Sub InsertVertexPutsAVertexOnTheClickedLine()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50))
        Dim tool = host.Ready(New CytaRen.ETInsertVertex(), host.LineLayer)
        ClickAt(tool, 30, 50.1)
        Assert.Equal({"10 50", "30 50", "50 50"}, Vertices(host.Lines.GetFeature(oid).Shape))
    End Sub

    <Fact>
    Public Sub DeleteVericesRemovesTheVerticesInTheBox()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 12, 30, 8, 40, 10))
        Dim other As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 20, 52, 30, 50))
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETDeleteVerices()
        host.HandOver(tool)
        BoxWith(tool, 15, 15, 35, 5)
        Assert.Equal({"10 10", "40 10"}, Vertices(host.Lines.GetFeature(oid).Shape))
        Assert.Equal(3, Vertices(host.Lines.GetFeature(other).Shape).Length)
    End Sub

    <Fact>
    Public Sub DeleteVericesKeepsAPolygonRingClosed()
        Dim oid As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 20, 35, 30, 30, 30, 10, 10, 10))
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDeleteVerices()
        host.HandOver(tool)
        BoxWith(tool, 15, 40, 25, 33)
        Assert.Equal({"10 10", "10 30", "30 30", "30 10", "10 10"}, Vertices(host.Polygons.GetFeature(oid).Shape))
    End Sub

    <Fact>
    Public Sub MoveSharedNodeDragsTheNodeButItsHiddenEndTagsMatchNoEnd()
        Dim a As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50))
        Dim b As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(50, 50, 50, 90))
        Dim tool = host.Ready(New CytaRen.ETMoveSharedNode(), host.LineLayer)
        Dim shown = MessageBoxes.Watch()
        ClickAt(tool, 50, 50)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseDown(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(55), Host.Py(45))
        tool.OnMouseUp(1, 0, Host.Px(55), Host.Py(45))
        Assert.Equal(0, shown())
        Assert.Equal({"Move Shared Point"}, host.Editor.Operations.ToArray())
        Assert.Equal({"10 50", "50 50"}, Vertices(host.Lines.GetFeature(a).Shape))
        Assert.Equal({"50 50", "50 90"}, Vertices(host.Lines.GetFeature(b).Shape))
    End Sub

    <Fact>
    Public Sub ExtendPolylineCarriesTheDraggedEndToTheLineItMeets()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 30, 50))
        Dim wall As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 20, 60, 80))
        Dim tool = host.Ready(New CytaRen.ETExtendPolyline(), host.LineLayer)
        tool.OnMouseDown(1, 0, Host.Px(30), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseUp(1, 0, Host.Px(70), Host.Py(50))
        Assert.Equal({"10 50", "60 50"}, Vertices(host.Lines.GetFeature(oid).Shape))
        Assert.Equal({"60 20", "60 80"}, Vertices(host.Lines.GetFeature(wall).Shape))
    End Sub

    <Fact>
    Public Sub ExtendWithTheSplitActionAlsoSplitsTheLineReached()
        Host.Restoring({"Extend_Action"},
                       Sub()
                           SettingsAccess.Settings.Extend_Action = StringTable.GetString(86724)
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 30, 50))
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 20, 60, 80))
                           Dim tool = host.Ready(New CytaRen.ETExtendPolyline(), host.LineLayer)
                           tool.OnMouseDown(1, 0, Host.Px(30), Host.Py(50))
                           tool.OnMouseUp(1, 0, Host.Px(70), Host.Py(50))
                           Assert.Equal({"10 50, 60 50 ", "60 20, 60 50 ", "60 50, 60 80 "}, AllLines())
                       End Sub)
    End Sub

    <Fact>
    Public Sub ReshapePolygonGrowsThePolygonByTheSketch()
        Dim oid As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        Dim tool = host.Ready(New CytaRen.ETReshapePolygon(), host.PolygonLayer)
        host.Sketch(tool, 20, 20, 40, 20, 40, 25, 20, 25)
        Assert.Equal(450, CType(host.Polygons.GetFeature(oid).Shape, IArea).Area, 6)
    End Sub

    <Fact>
    Public Sub ReshapePolygonTakesANeighboursAreaOnlyWithPriority()
        Host.Restoring({"Reshape_Priority"},
                       Sub()
                           Dim a As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
                           Dim b As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 30, 50, 30, 50, 10, 30, 10))
                           Dim tool = host.Ready(New CytaRen.ETReshapePolygon(), host.PolygonLayer)
                           SettingsAccess.Settings.Reshape_Priority = 0
                           host.Sketch(tool, 20, 20, 40, 20, 40, 25, 20, 25)
                           Assert.Equal({400.0, 400.0}, {CType(host.Polygons.GetFeature(a).Shape, IArea).Area, CType(host.Polygons.GetFeature(b).Shape, IArea).Area})
                           SettingsAccess.Settings.Reshape_Priority = 1
                           host.Sketch(tool, 20, 20, 40, 20, 40, 25, 20, 25)
                           Assert.Equal({450.0, 350.0}, {CType(host.Polygons.GetFeature(a).Shape, IArea).Area, CType(host.Polygons.GetFeature(b).Shape, IArea).Area})
                       End Sub)
    End Sub

    <Fact>
    Public Sub ReshapePolylineReplacesThePartBetweenTheSketchEnds()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 90, 50))
        Dim tool = host.Ready(New CytaRen.ETReshapePolyline(), host.LineLayer)
        host.Sketch(tool, 30, 50, 40, 60, 60, 60, 70, 50)
        Assert.Equal({"10 50", "30 50", "40 60", "60 60", "70 50", "90 50"}, Vertices(host.Lines.GetFeature(oid).Shape))
    End Sub

    <Fact>
    Public Sub MergePolygonsJoinsTheTwoPolygonsTheDraggedLineCrosses()
        Dim a As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10), "NAME", "a")
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 30, 50, 30, 50, 10, 30, 10), "NAME", "b")
        Dim tool = host.Ready(New CytaRen.ETMergePolygons(), host.PolygonLayer)
        tool.OnMouseDown(1, 0, Host.Px(20), Host.Py(20))
        tool.OnMouseMove(1, 0, Host.Px(30), Host.Py(20))
        tool.OnMouseUp(1, 0, Host.Px(40), Host.Py(20))
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim merged As IFeature = host.Polygons.GetFeature(a)
        Assert.Equal(800, CType(merged.Shape, IArea).Area, 6)
        Assert.Equal("a", merged.Value(merged.Fields.FindField("NAME")))
    End Sub

    <Fact>
    Public Sub MergePolygonsRefusesALineThatDoesNotCrossTwoPolygons()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 30, 50, 30, 50, 10, 30, 10))
        Dim tool = host.Ready(New CytaRen.ETMergePolygons(), host.PolygonLayer)
        Dim shown = MessageBoxes.Watch()
        tool.OnMouseDown(1, 0, Host.Px(15), Host.Py(20))
        tool.OnMouseUp(1, 0, Host.Px(25), Host.Py(20))
        Assert.Equal(1, shown())
        Assert.Equal(2, host.Polygons.FeatureCount(Nothing))
        Assert.Empty(host.Editor.Operations)
    End Sub

    <Fact>
    Public Sub ExplodeSplitsMultipartLinesInTheBoxIntoSingleParts()
        host.Lines.AddFeature(TwoPartLine(10, 10, 20, 10, 10, 20, 20, 20), "NAME", "two")
        host.Lines.AddFeature(TwoPartLine(60, 10, 70, 10, 60, 20, 70, 20))
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETExplode()
        host.HandOver(tool)
        BoxWith(tool, 5, 25, 25, 5)
        Assert.Equal({"10 10, 20 10 two", "10 20, 20 20 two", "60 10, 70 10, 60 20, 70 20 (multipart) "}, AllLines())
    End Sub

    <Fact>
    Public Sub ExplodeCommandSplitsTheSelectedMultipartLines()
        host.Lines.AddFeature(TwoPartLine(10, 10, 20, 10, 10, 20, 20, 20))
        Dim selected As Integer = host.Lines.AddFeature(TwoPartLine(60, 10, 70, 10, 60, 20, 70, 20))
        host.StartEditing(host.LineLayer)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(selected)
        Dim command As New CytaRen.ETExplodeCommand()
        host.HandOver(command)
        command.OnClick()
        Assert.Equal({"10 10, 20 10, 10 20, 20 20 (multipart) ", "60 10, 70 10 ", "60 20, 70 20 "}, AllLines())
    End Sub

    <Fact>
    Public Sub FlipReversesTheLinesInTheBox()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10, 30, 20))
        Dim other As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 10, 70, 10))
        Dim tool = host.Ready(New CytaRen.ETFlip(), host.LineLayer)
        BoxWith(tool, 5, 25, 25, 5)
        Assert.Equal({"30 20", "20 10", "10 10"}, Vertices(host.Lines.GetFeature(oid).Shape))
        Assert.Equal({"60 10", "70 10"}, Vertices(host.Lines.GetFeature(other).Shape))
    End Sub

    <Fact>
    Public Sub FlipCommandReversesTheSelectedLinesAndReportsWhenNoneIsSelected()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10, 30, 20))
        Dim other As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 10, 70, 10))
        host.StartEditing(host.LineLayer)
        Dim command As New CytaRen.ETFlipCommand()
        host.HandOver(command)
        Dim shown = MessageBoxes.Watch()
        command.OnClick()
        Assert.Equal(1, shown())
        Assert.Equal({"10 10", "20 10", "30 20"}, Vertices(host.Lines.GetFeature(oid).Shape))
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(oid)
        command.OnClick()
        Assert.Equal({"30 20", "20 10", "10 10"}, Vertices(host.Lines.GetFeature(oid).Shape))
        Assert.Equal({"60 10", "70 10"}, Vertices(host.Lines.GetFeature(other).Shape))
    End Sub

    <Fact>
    Public Sub QuickDeleteTakesOnlyWhatLiesWithinTheBoxWithTheRightButtonAndWhatItMeetsWithTheLeft()
        Dim crossing As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 40, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 12, 15, 12))
        Dim kept As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 40, 50))
        Dim tool = host.Ready(New CytaRen.ETQuickDelete(), host.LineLayer)
        BoxWith(tool, 5, 15, 20, 5, 2)
        Assert.Equal({crossing, kept}, host.Lines.OIDs)
        BoxWith(tool, 5, 15, 20, 5)
        Assert.Equal({kept}, host.Lines.OIDs)
    End Sub
End Class
