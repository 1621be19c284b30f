Imports CogoTools
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The split, offset, chamfer, fillet and square-corner tools, each through its own handlers on the
''' edit layer. The split modes the line tools pass are hidden strings (empty in this build), so
''' ET_SplitInPoint2 takes its first mode for each of them: the line is cut at the point nearest the
''' click. ETSplitPoint passes a plain mode name, which matches none of the empty ones.
''' </summary>
Public Class SplitOffsetTests
    Private ReadOnly host As New Host()

    ''' <summary>
    ''' Runs the action and then puts back every setting these tools read or save: the offset distance,
    ''' copies, join types and prompt flag, the chamfer and fillet sizes and the angle tolerance.
    ''' </summary>
    Private Shared Sub KeepingSettings(action As Action)
        Host.Restoring({"OffDist", "OffCopies", "OffMit", "OffBev", "OffRound", "OffParEach", "Chamfer", "Fillet", "AngleTolerance"}, action)
    End Sub

    ''' <summary>Presses the button at (x1, y1), moves to (x2, y2) and releases it there.</summary>
    Private Shared Sub Drag(tool As BaseTool, x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional shift As Integer = 0)
        tool.OnMouseDown(1, shift, Host.Px(x1), Host.Py(y1))
        tool.OnMouseMove(1, shift, Host.Px(x2), Host.Py(y2))
        tool.OnMouseUp(1, shift, Host.Px(x2), Host.Py(y2))
    End Sub

    ''' <summary>The shapes of the class, smallest (by area, else by length) first.</summary>
    Private Shared Function Shapes(fc As IFeatureClass) As List(Of IGeometry)
        Return Host.Features(fc).Select(Function(f) f.ShapeCopy).OrderBy(Function(g) If(TypeOf g Is IArea, CType(g, IArea).Area, CType(g, IPolyline).Length)).ToList()
    End Function

    ''' <summary>The y where each line of the class starts, lowest first.</summary>
    Private Shared Function Heights(fc As IFeatureClass) As Double()
        Return Shapes(fc).Select(Function(g) Math.Round(CType(g, IPolyline).FromPoint.Y, 6)).OrderBy(Function(y) y).ToArray()
    End Function

    ''' <summary>The vertices of the only feature of the class, as "x y" rounded to 4 decimals.</summary>
    Private Shared Function Vertices(fc As IFeatureClass) As String()
        Dim pc As IPointCollection = CType(Shapes(fc).Single(), IPointCollection)
        Return Enumerable.Range(0, pc.PointCount).Select(Function(i) Math.Round(pc.Point(i).X, 4) & " " & Math.Round(pc.Point(i).Y, 4)).ToArray()
    End Function

    ''' <summary>The circular arcs of the only feature of the class.</summary>
    Private Shared Function Arcs(fc As IFeatureClass) As List(Of ICircularArc)
        Dim sc As ISegmentCollection = CType(Shapes(fc).Single(), ISegmentCollection)
        Return Enumerable.Range(0, sc.SegmentCount).Select(Function(i) sc.Segment(i)).OfType(Of ICircularArc)().ToList()
    End Function

    ' ---- Split ----

    <Fact>
    Public Sub SplitMiddleCutsTheClickedLineInTwo()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50), "NAME", "road")
        host.Click(host.Ready(New CytaRen.ETSplitMiddle(), host.LineLayer), 20, 50)
        Assert.Equal({10.0, 30.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub SplitPointRewritesTheClickedLineWhole()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50), "NAME", "road")
        host.Click(host.Ready(New CytaRen.ETSplitPoint(), host.LineLayer), 20, 50)
        Assert.Equal({40.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub SplitVertexFollowsTheEditSessionAndCutsTheClickedLineInTwo()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 30, 50, 30, 70), "NAME", "road")
        Dim tool = host.Ready(New CytaRen.ETSplitVertex(), host.LineLayer)
        host.Editor.StopEditing(True)
        Assert.False(tool.Enabled)
        host.StartEditing(host.LineLayer)
        Assert.True(tool.Enabled)
        host.Click(tool, 20, 50)
        Assert.Equal({10.0, 30.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub SplitAllVerticesCutsTheOneLineUnderTheClick()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 30, 50, 30, 70), "NAME", "road")
        host.Click(host.Ready(New CytaRen.ETSplitAllVertices(), host.LineLayer), 30, 60)
        Assert.Equal({10.0, 30.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub SplitDistanceCutsAfterADistanceIsTypedAndRefusesNone()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50), "NAME", "road")
        Dim tool = host.Ready(New CytaRen.ETSplitDistance(), host.LineLayer)
        For Each typed As String In {"0", "5"}
            Host.Answer(Of InputDialog)(Sub(f)
                                            f.InputTextBox.Text = typed
                                            f.OkButton.PerformClick()
                                        End Sub)
            Dim shown = MessageBoxes.Watch()
            host.Click(tool, 40, 50)
            Assert.Equal(If(typed = "0", 1, 0), shown())
        Next
        Assert.Equal({10.0, 30.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub SplitPolygonByAreaCutsOffTheAskedAreaAgainAfterTheToolWasLeft()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10), "NAME", "lot")
        Dim neighbour As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 30, 50, 30, 50, 10, 30, 10), "NAME", "next")
        Dim tool = host.Ready(New CytaRen.ETSplitPolygonByArea(), host.PolygonLayer)
        Dim shown = MessageBoxes.Watch()
        Try
            ' 100 cut off the bottom of the lot, then (a new form, started from the left) 60 off the rest.
            AppContext.CurrentForm.BottomOption.Checked = True
            For Each wanted As String In {"100", "60"}
                AppContext.CurrentForm.RequiredTextBox.Text = wanted
                AppContext.CurrentForm.PrecisionTextBox.Text = "0.5"
                host.Click(tool, 20, 25)
                Assert.True(tool.Deactivate())
                tool.OnClick()
            Next
        Finally
            tool.Deactivate()
        End Try
        Assert.Equal(0, shown())
        Dim areas = Shapes(host.Polygons).Select(Function(g) CType(g, IArea).Area).ToArray()
        Assert.Equal(4, areas.Length)
        Assert.InRange(areas(0), 59.5, 60.5)
        Assert.InRange(areas(1), 99.5, 100.5)
        Assert.InRange(areas(2), 239.0, 241.0)
        ' The neighbour takes the end of the first cut on the edge it shares with the lot.
        Dim edge As IPointCollection = CType(host.Polygons.GetFeature(neighbour).Shape, IPointCollection)
        Assert.Equal(6, edge.PointCount)
        Assert.Equal(15, edge.Point(1).Y, 0)
    End Sub

    ' ---- Offset ----

    <Fact>
    Public Sub OffsetSingleCopiesTheLineToTheDraggedSideOrMovesItWithShift()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50), "NAME", "road")
        Dim tool = host.Ready(New CytaRen.ETOffsetSingle(), host.LineLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.OffDist = 5
                            Drag(tool, 30, 50, 30, 40)
                            Assert.Equal({45.0, 50.0}, Heights(host.Lines))
                            Drag(tool, 30, 45, 30, 42, shift:=1)
                        End Sub)
        Assert.Equal({40.0, 50.0}, Heights(host.Lines))
        Assert.Equal({40.0, 40.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub OffsetDoubleReplacesEachBoxedLineByACopyOnEachSideAtTheAskedDistance()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50), "NAME", "road")
        Dim tool = host.Ready(New CytaRen.ETOffsetDouble(), host.LineLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.OffDist = 1
                            SettingsAccess.Settings.OffParEach = True
                            Host.AnswerNumber("5")
                            host.Map.Display.RecordDrag(Host.Px(20), Host.Py(60), Host.Px(40), Host.Py(40))
                            tool.OnMouseDown(1, 0, Host.Px(20), Host.Py(60))
                            Assert.Equal(5.0, SettingsAccess.Settings.OffDist)
                        End Sub)
        Assert.Equal({45.0, 55.0}, Heights(host.Lines))
    End Sub

    <Fact>
    Public Sub OffsetDoubleKeepsAClosedLineWhoseInnerCopyComesOutEmpty()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(20, 20, 20, 30, 30, 30, 30, 20, 20, 20), "NAME", "ring")
        Dim tool = host.Ready(New CytaRen.ETOffsetDouble(), host.LineLayer)
        Dim shown = MessageBoxes.Watch()
        KeepingSettings(Sub()
                            SettingsAccess.Settings.OffParEach = True
                            Host.AnswerNumber("8")
                            host.Map.Display.RecordDrag(Host.Px(15), Host.Py(35), Host.Px(35), Host.Py(15))
                            tool.OnMouseDown(1, 0, Host.Px(15), Host.Py(35))
                        End Sub)
        Assert.Equal(1, shown())
        Assert.Equal({"ring"}, host.Names(host.Lines))
        Assert.Equal({40.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub OffsetMultiAddsTheAskedNumberOfCopiesToTheDraggedSide()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 50, 50), "NAME", "road")
        Dim tool = host.Ready(New CytaRen.ETOffsetMulti(), host.LineLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.OffDist = 5
                            SettingsAccess.Settings.OffCopies = 0
                            Host.AnswerNumber("3")
                            Drag(tool, 30, 50, 30, 60)
                            Assert.Equal(3S, SettingsAccess.Settings.OffCopies)
                        End Sub)
        Assert.Equal({50.0, 55.0, 60.0, 65.0}, Heights(host.Lines))
    End Sub

    ' ---- Chamfer, fillet, square ----

    <Fact>
    Public Sub ChamferAllCutsEveryCornerOfTheClickedLine()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 30, 10, 10, 30, 10, 30, 30))
        Dim tool = host.Ready(New CytaRen.ETChamferAll(), host.LineLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.Chamfer = 2
                            host.Click(tool, 20, 10)
                        End Sub)
        Assert.Equal({"10 30", "10 12", "12 10", "28 10", "30 12", "30 30"}, Vertices(host.Lines))
    End Sub

    <Fact>
    Public Sub ChamferSingleCutsTheCornerNearestTheClick()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        Dim tool = host.Ready(New CytaRen.ETChamferSingle(), host.PolygonLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.Chamfer = 2
                            host.Click(tool, 29.9, 29.9)
                        End Sub)
        Assert.Equal({"10 10", "10 30", "28 30", "30 28", "30 10", "10 10"}, Vertices(host.Polygons))
    End Sub

    <Fact>
    Public Sub FilletAllRoundsEveryCornerOfTheClickedPolygon()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        Dim tool = host.Ready(New CytaRen.ETFilletAll(), host.PolygonLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.Fillet = 2
                            host.Click(tool, 20, 10)
                        End Sub)
        Assert.Equal(4, Arcs(host.Polygons).Count)
        Assert.Equal(400 - 4 * (4 - Math.PI), CType(Shapes(host.Polygons).Single(), IArea).Area, 6)
    End Sub

    <Fact>
    Public Sub FilletSingleRoundsTheCornerNearestTheClickTangentToBothLegs()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 30, 10, 10, 30, 10, 30, 30))
        Dim tool = host.Ready(New CytaRen.ETFilletSingle(), host.LineLayer)
        KeepingSettings(Sub()
                            SettingsAccess.Settings.Fillet = 2
                            host.Click(tool, 10.1, 10.1)
                        End Sub)
        Dim arc As ICircularArc = Arcs(host.Lines).Single()
        Assert.Equal("12 12", arc.CenterPoint.X & " " & arc.CenterPoint.Y)
        Assert.Equal(56 + Math.PI, CType(Shapes(host.Lines).Single(), IPolyline).Length, 6)
    End Sub

    <Fact>
    Public Sub SquareCornersSquaresTheNearRightAnglesOfTheClickedPolygon()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 31, 30, 30, 10, 10, 10))
        ' Its left leg points just east of north and is squared to just west of it.
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(50, 9, 50.5, 30, 71, 30, 70, 10, 50, 9))
        Dim tool = host.Ready(New CytaRen.ETSquarePgCorners(), host.PolygonLayer)
        host.Click(tool, 20, 10)
        host.Click(tool, 60, 9.5)
        For Each ring As ISegmentCollection In Shapes(host.Polygons)
            For i As Integer = 0 To ring.SegmentCount - 1
                Dim a As ILine = CType(ring.Segment(i), ILine)
                Dim b As ILine = CType(ring.Segment((i + 1) Mod ring.SegmentCount), ILine)
                Assert.Contains(Math.Abs(Math.Round((a.Angle - b.Angle) * 180 / Math.PI, 6)), {90.0, 270.0})
            Next
        Next
    End Sub

    ' ---- Settings the tools ask for ----

    <Fact>
    Public Sub TheSKeyStoresTheTypedSizeOfEachTool()
        KeepingSettings(
            Sub()
                Dim s = SettingsAccess.Settings
                Dim keys As New List(Of Tuple(Of BaseTool, Integer, String, Func(Of Double)))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETOffsetSingle(), Asc("S"), "2.5", Function() s.OffDist))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETOffsetDouble(), Asc("S"), "3.5", Function() s.OffDist))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETOffsetMulti(), Asc("S"), "4.5", Function() s.OffDist))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETOffsetMulti(), Asc("A"), "4", Function() s.OffCopies))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETChamferAll(), Asc("S"), "1.5", Function() s.Chamfer))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETChamferSingle(), Asc("S"), "1.25", Function() s.Chamfer))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETSplitPolygonByArea(), Asc("S"), "0.75", Function() s.Chamfer))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETFilletAll(), Asc("S"), "2.25", Function() s.Fillet))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETFilletSingle(), Asc("S"), "2.75", Function() s.Fillet))
                keys.Add(Tuple.Create(Of BaseTool, Integer, String, Func(Of Double))(New CytaRen.ETSquarePgCorners(), Asc("S"), "30", Function() s.AngleTolerance))
                For Each k In keys
                    Dim tool = host.Ready(k.Item1, host.LineLayer)
                    Host.AnswerNumber(k.Item3)
                    tool.OnKeyUp(k.Item2, 0)
                    tool.Deactivate()
                    Assert.Equal(CDbl(k.Item3), k.Item4.Invoke())
                Next
                ' An angle tolerance past 45 is stored as 15.
                Host.AnswerNumber("60")
                host.Ready(New CytaRen.ETSquarePgCorners(), host.LineLayer).OnKeyUp(Asc("S"), 0)
                Assert.Equal(15.0, s.AngleTolerance)
            End Sub)
    End Sub

    <Fact>
    Public Sub ToolsRefuseWithAMessageWhenTheirSizeOrJoinIsUnset()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 30, 10, 10, 30, 10, 30, 30))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 31, 30, 30, 10, 10, 10))
        Dim shown = MessageBoxes.Watch()
        KeepingSettings(
            Sub()
                Dim s = SettingsAccess.Settings
                s.Chamfer = 0 : s.Fillet = 0 : s.AngleTolerance = 0
                s.OffDist = 5 : s.OffCopies = 2 : s.OffParEach = False
                s.OffMit = False : s.OffBev = False : s.OffRound = False
                host.Click(host.Ready(New CytaRen.ETChamferAll(), host.LineLayer), 20, 10)
                host.Click(host.Ready(New CytaRen.ETChamferSingle(), host.LineLayer), 10, 10)
                host.Click(host.Ready(New CytaRen.ETFilletAll(), host.LineLayer), 20, 10)
                host.Click(host.Ready(New CytaRen.ETFilletSingle(), host.LineLayer), 10, 10)
                Drag(host.Ready(New CytaRen.ETOffsetSingle(), host.LineLayer), 20, 10, 20, 5)
                Drag(host.Ready(New CytaRen.ETOffsetMulti(), host.LineLayer), 20, 10, 20, 5)
                Dim tool = host.Ready(New CytaRen.ETOffsetDouble(), host.LineLayer)
                host.Map.Display.RecordDrag(Host.Px(5), Host.Py(35), Host.Px(35), Host.Py(5))
                tool.OnMouseDown(1, 0, Host.Px(5), Host.Py(35))
                host.Click(host.Ready(New CytaRen.ETSquarePgCorners(), host.PolygonLayer), 20, 10)
            End Sub)
        Assert.Equal(8, shown())
        Assert.Equal({"10 30", "10 10", "30 10", "30 30"}, Vertices(host.Lines))
        Assert.Equal({"10 10", "10 30", "31 30", "30 10", "10 10"}, Vertices(host.Polygons))
    End Sub
End Class
