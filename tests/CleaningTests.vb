Imports CogoTools
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The cleaning tools and commands: noding, dangles, pseudo nodes, redundant vertices, duplicates, polygon
''' topology, overlaps and gaps, building polygons, validating edits, and the overlays that mark what is to clean.
''' </summary>
Public Class CleaningTests
    Private ReadOnly host As New Host()

    ''' <summary>Drags a box from map point (x1, y1) to (x2, y2) with the tool; returns the message boxes shown.</summary>
    Private Function Drag(tool As ESRI.ArcGIS.ADF.BaseClasses.BaseTool, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Integer
        host.HandOver(tool)
        tool.OnClick()
        host.Map.Display.RecordDrag(Host.Px(x1), Host.Py(y1), Host.Px(x2), Host.Py(y2))
        Dim shown = MessageBoxes.Watch()
        tool.OnMouseDown(1, 0, Host.Px(x1), Host.Py(y1))
        Return shown()
    End Function

    ''' <summary>
    ''' Hands the toggle command over, starts editing the layer, clicks it on and lets the map draw; returns
    ''' the places ("x y") of what the overlay drew on the screen display.
    ''' </summary>
    Private Function Overlay(command As ESRI.ArcGIS.ADF.BaseClasses.BaseCommand, target As FeatureLayer) As String()
        host.HandOver(command)
        host.StartEditing(target)
        Dim shown = MessageBoxes.Watch()
        command.OnClick()
        host.Map.RaiseAfterDraw(esriViewDrawPhase.esriViewGeography)
        Assert.Equal(0, shown())
        Return host.Map.Display.Drawn.Select(Function(record) Place(record.Geometry)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>A point as "x y", a line or polygon as "x y, x y, ...", rounded to 4 places.</summary>
    Private Shared Function Place(g As IGeometry) As String
        Dim pc As IPointCollection = TryCast(g, IPointCollection)
        If pc Is Nothing Then
            Dim p As IPoint = CType(g, IPoint)
            Return Math.Round(p.X, 4) & " " & Math.Round(p.Y, 4)
        End If
        Return String.Join(", ", Enumerable.Range(0, pc.PointCount).Select(Function(i) Math.Round(pc.Point(i).X, 4) & " " & Math.Round(pc.Point(i).Y, 4)))
    End Function

    ''' <summary>The shapes of the features of the class, as "x y, x y, ..." each, sorted.</summary>
    Private Shared Function Shapes(fc As IFeatureClass) As String()
        Return Host.Features(fc).Select(Function(f) Place(f.Shape)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>The areas of the features of the class, smallest first.</summary>
    Private Shared Function Areas(fc As IFeatureClass) As Double()
        Return Host.Features(fc).Select(Function(f) Math.Round(CType(f.Shape, IArea).Area, 6)).OrderBy(Function(a) a).ToArray()
    End Function

    ''' <summary>The areas of the polygon graphics in the focus map, smallest first.</summary>
    Private Function GraphicAreas() As Double()
        Dim all As New List(Of Double)
        For Each e As IElement In CType(host.Map, Map).Elements
            all.Add(Math.Round(CType(e.Geometry, IArea).Area, 6))
        Next
        all.Sort()
        Return all.ToArray()
    End Function

    ''' <summary>Two overlapping squares: (10, 10)-(30, 30) first, (20, 20)-(40, 40) second.</summary>
    Private Sub TwoOverlappingSquares()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(20, 20, 20, 40, 40, 40, 40, 20, 20, 20))
        host.StartEditing(host.PolygonLayer)
    End Sub

    ''' <summary>Four polygons round a 10 x 10 gap at (20, 20)-(30, 30).</summary>
    Private Sub FourPolygonsRoundAGap()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 40, 20, 40, 10, 10, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 30, 10, 40, 40, 40, 40, 30, 10, 30))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 20, 10, 30, 20, 30, 20, 20, 10, 20))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 20, 30, 30, 40, 30, 40, 20, 30, 20))
        host.StartEditing(host.PolygonLayer)
    End Sub

    <Fact>
    Public Sub SelectAndIntersectSplitsCrossingLinesAtTheCrossingKeepingTheirAttributes()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 90, 50), "NAME", "h")
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 40, 30, 70), "NAME", "v")
        host.StartEditing(host.LineLayer)
        Assert.Equal(0, Drag(New CytaRen.ETSelectAndIntersect(), 5, 95, 95, 5))
        Assert.Equal({10.0, 20.0, 20.0, 60.0}, host.Lengths(host.Lines))
        Assert.Equal({"h", "h", "v", "v"}, host.Names(host.Lines))
    End Sub

    <Fact>
    Public Sub SelectAndIntersectSplitsALineAtWhereItCrossesItself()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10, 30, 30, 30, 0))
        host.StartEditing(host.LineLayer)
        Assert.Equal(0, Drag(New CytaRen.ETSelectAndIntersect(), 5, 95, 95, 5))
        Assert.Equal({10.0, 20.0, Math.Round(40 + Math.Sqrt(800), 6)}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub CleanDanglesNodesTheLinesAndDeletesDanglesShorterThanTheTolerance()
        Host.Restoring({"DangleTol"},
                       Sub()
                           SettingsAccess.Settings.DangleTol = 5
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 90, 50))
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 48, 30, 53))
                           host.StartEditing(host.LineLayer)
                           Assert.Equal(0, Drag(New CytaRen.ETCleanDangles(), 5, 95, 95, 5))
                           Assert.Equal({20.0, 60.0}, host.Lengths(host.Lines))
                       End Sub)
    End Sub

    <Fact>
    Public Sub CleanPseudoMergesLinesMeetingTwoAtANodeWhenTheirFieldValuesAgree()
        Host.Restoring({"PseudoField"},
                       Sub()
                           SettingsAccess.Settings.PseudoField = "NAME"
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 30, 50), "NAME", "a")
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 50, 60, 50), "NAME", "a")
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 50, 60, 80), "NAME", "b")
                           host.StartEditing(host.LineLayer)
                           Assert.Equal(0, Drag(New CytaRen.ETCleanPseudo(), 5, 95, 95, 5))
                           Assert.Equal({"10 50, 30 50, 60 50", "60 50, 60 80"}, Shapes(host.Lines))
                       End Sub)
    End Sub

    <Fact>
    Public Sub CleanPseudoMergesTwoLinesClosingARingIntoOneClosedLine()
        Host.Restoring({"PseudoField"},
                       Sub()
                           SettingsAccess.Settings.PseudoField = "None"
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10, 50, 50))
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(50, 50, 10, 50, 10, 10))
                           host.StartEditing(host.LineLayer)
                           Assert.Equal(0, Drag(New CytaRen.ETCleanPseudo(), 5, 95, 95, 5))
                           Assert.Equal({160.0}, host.Lengths(host.Lines))
                           Assert.True(CType(host.Lines.GetFeature(1).Shape, IPolyline).IsClosed)
                       End Sub)
    End Sub

    <Fact>
    Public Sub RemoveRedundantJoinsTheLineEndsInTheBoxAtOneNodeAndDeletesLinesInside()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 49, 50))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(51, 50, 90, 50))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(50, 90, 50, 53))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(49.5, 49, 50.5, 49))
        host.StartEditing(host.LineLayer)
        Assert.Equal(0, Drag(New CytaRen.ETRemoveRedundant(), 47, 55, 53, 47))
        Assert.Equal({"10 50, 50 51", "50 51, 90 50", "50 90, 50 51"}, Shapes(host.Lines))
    End Sub

    <Fact>
    Public Sub SettingKeysStoreWhatTheUserAnswersANegativeDangleToleranceAsZero()
        Host.Restoring({"DangleTol", "PseudoField", "Gaps_Method"},
                       Sub()
                           Dim dangles As New CytaRen.ETCleanDangles()
                           host.HandOver(dangles)
                           dangles.OnClick()
                           dangles.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
                           Host.AnswerNumber("-3")
                           dangles.OnKeyUp(Asc("A"), 0)
                           Assert.Equal(0.0, SettingsAccess.Settings.DangleTol)

                           Dim cleanPseudo As New CytaRen.ETCleanPseudo()
                           host.HandOver(cleanPseudo)
                           cleanPseudo.OnClick()
                           Host.Answer(Of ComboPromptForm)(Sub(f)
                                                               f.ChoiceCombo.Text = "NAME"
                                                               f.OkButton.PerformClick()
                                                           End Sub)
                           cleanPseudo.OnKeyUp(Asc("S"), 0)
                           Assert.Equal("NAME", SettingsAccess.Settings.PseudoField)

                           Dim fill As New CytaRen.ETFillGaps()
                           host.HandOver(fill)
                           fill.OnClick()
                           Host.Answer(Of ComboPromptOptionsForm)(Sub(f)
                                                                      f.ChoiceCombo.Text = "Merge"
                                                                      f.OkButton.PerformClick()
                                                                  End Sub)
                           fill.OnKeyUp(Asc("A"), 0)
                           Assert.Equal("Merge", SettingsAccess.Settings.Gaps_Method)
                       End Sub)
    End Sub

    <Fact>
    Public Sub RemoveDupPointsDeletesAllButTheFirstPointAtAPlace()
        host.Points.AddFeature(Host.Pt(20, 20))
        host.Points.AddFeature(Host.Pt(20, 20))
        host.Points.AddFeature(Host.Pt(30, 30))
        host.Points.AddFeature(Host.Pt(20, 20))
        host.StartEditing(host.PointLayer)
        Assert.Equal(0, Drag(New CytaRen.ETRemoveDupPoints(), 5, 95, 95, 5))
        Assert.Equal({"20 20", "30 30"}, Shapes(host.Points))
    End Sub

    <Fact>
    Public Sub RemoveDupPolylinesDeletesACopyAndAReversedCopyOfALine()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10, 50, 50))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10, 50, 50))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(50, 50, 50, 10, 10, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 50))
        host.StartEditing(host.LineLayer)
        Assert.Equal(0, Drag(New CytaRen.ETRemoveDupPolylines(), 5, 95, 95, 5))
        Assert.Equal({"10 10, 50 10, 50 50", "10 10, 50 50"}, Shapes(host.Lines))
    End Sub

    <Fact>
    Public Sub RemoveSelectedDupPolylinesDeletesDuplicatesAmongTheSelectedLines()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(50, 10, 10, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10))
        host.StartEditing(host.LineLayer)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(1)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(2)
        Assert.Equal(0, host.Click(New CytaRen.ETRemoveSelectedDupPolylines()))
        Assert.Equal({"10 10, 50 10", "10 10, 50 10"}, Shapes(host.Lines))
    End Sub

    <Fact>
    Public Sub IntersectSelectedSplitsOnlyTheSelectedLinesAtTheirCrossing()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 90, 50))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 40, 30, 70))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(60, 40, 60, 70))
        host.StartEditing(host.LineLayer)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(1)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(2)
        Assert.Equal(0, host.Click(New CytaRen.ETIntersectSelectedCommand()))
        Assert.Equal({10.0, 20.0, 20.0, 30.0, 60.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub IntersectSelectedSplitsTwoLinesThatCrossElevenTimes()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(0, 50, 120, 50))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(5, 40, 15, 60, 25, 40, 35, 60, 45, 40, 55, 60, 65, 40, 75, 60, 85, 40, 95, 60, 105, 40, 115, 60))
        host.StartEditing(host.LineLayer)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(1)
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(2)
        Assert.Equal(0, host.Click(New CytaRen.ETIntersectSelectedCommand()))
        Assert.Equal(24, host.Lines.FeatureCount(Nothing))
        Assert.Equal(120.0 + 11 * Math.Sqrt(500), host.Lengths(host.Lines).Sum(), 4)
    End Sub

    <Fact>
    Public Sub CleanPolylinesCommandNodesTheWholeLayerAtItsCrossings()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 50, 90, 50), "NAME", "h")
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 40, 30, 70), "NAME", "v")
        host.StartEditing(host.LineLayer)
        Assert.Equal(0, host.Click(New CytaRen.ETCleanPolylinesCommand()))
        Assert.Equal({10.0, 20.0, 20.0, 60.0}, host.Lengths(host.Lines))
        Assert.Equal({"h", "h", "v", "v"}, host.Names(host.Lines))
    End Sub

    <Fact>
    Public Sub CleanPolygonsCommandSplitsOverlappingPolygonsIntoFacesCoveringTheirUnionOnce()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(60, 60, 60, 70, 70, 70, 70, 60, 60, 60))
        TwoOverlappingSquares()
        Assert.Equal(0, host.Click(New CytaRen.ETCleanPolygonsCommand()))
        Assert.Equal({100.0, 100.0, 300.0, 300.0}, Areas(host.Polygons))
        Dim union As IGeometry = New Polygon()
        For Each f As IFeature In Host.Features(host.Polygons)
            union = CType(union, ITopologicalOperator).Union(f.Shape)
        Next
        Assert.Equal(800.0, CType(union, IArea).Area, 6)
    End Sub

    <Fact>
    Public Sub CleanPolygonsCommandLeavesAnIslandInsideAPolygonToTheIslandAlone()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 50, 50, 50, 50, 10, 10, 10), "NAME", "lot")
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(20, 20, 20, 30, 30, 30, 30, 20, 20, 20), "NAME", "island")
        host.StartEditing(host.PolygonLayer)
        Assert.Equal(0, host.Click(New CytaRen.ETCleanPolygonsCommand()))
        Assert.Equal({100.0, 1500.0}, Areas(host.Polygons))
        Assert.Equal({"island", "lot"}, host.Names(host.Polygons))
    End Sub

    <Fact>
    Public Sub CleanOverlapsCutsTheSharedAreaFromTheLaterPolygonInTheBox()
        TwoOverlappingSquares()
        Assert.Equal(0, Drag(New CytaRen.ETCleanOverlaps(), 5, 95, 95, 5))
        Assert.Equal({300.0, 400.0}, Areas(host.Polygons))
    End Sub

    <Fact>
    Public Sub CleanOverlapsCommandCutsTheSharedAreaFromTheLaterPolygonInTheLayer()
        TwoOverlappingSquares()
        Assert.Equal(0, host.Click(New CytaRen.ETCleanOverlapsCommand()))
        Assert.Equal({300.0, 400.0}, Areas(host.Polygons))
    End Sub

    <Fact>
    Public Sub FillGapsAddsAPolygonForTheGapInTheBox()
        FourPolygonsRoundAGap()
        Assert.Equal(0, Drag(New CytaRen.ETFillGaps(), 5, 95, 95, 5))
        Assert.Equal({100.0, 100.0, 100.0, 300.0, 300.0}, Areas(host.Polygons))
    End Sub

    <Fact>
    Public Sub DrawGapsDrawsTheGapInTheBoxAsAGraphic()
        FourPolygonsRoundAGap()
        Assert.Equal(0, Drag(New CytaRen.ETDrawGaps(), 5, 95, 95, 5))
        Assert.Equal({100.0}, GraphicAreas())
        Assert.Equal(4, host.Polygons.FeatureCount(Nothing))
    End Sub

    <Fact>
    Public Sub DrawOverlapsDrawsTheSharedAreaAsAGraphic()
        TwoOverlappingSquares()
        Assert.Equal(0, Drag(New CytaRen.ETDrawOverlaps(), 5, 95, 95, 5))
        Assert.Equal({100.0}, GraphicAreas())
        Assert.Equal({400.0, 400.0}, Areas(host.Polygons))
    End Sub

    <Fact>
    Public Sub BuildPolygonsMakesAPolygonFromTheSelectedLinesOfTheChosenLayer()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 10, 30))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 30, 30, 30))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 30, 30, 10, 10, 10))
        host.StartEditing(host.PolygonLayer)
        For oid As Integer = 1 To 3
            CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(oid)
        Next
        Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                     f.ChoiceCombo.Text = "Lines"
                                                     f.OkButton.PerformClick()
                                                 End Sub)
        Assert.Equal(0, host.Click(New CytaRen.ETBuildPolygons()))
        Assert.Equal({400.0}, Areas(host.Polygons))
    End Sub

    <Fact>
    Public Sub ValidateEditsSnapsShapesStoredWithoutASpatialReferenceToTheResolutionOfTheirClass()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10.00004, 10, 20.00006, 10))
        host.StartEditing(host.LineLayer)
        Assert.Equal(0, host.Click(New CytaRen.ETValidateEdits()))
        Dim snapped As IPointCollection = CType(host.Lines.GetFeature(1).Shape, IPointCollection)
        Assert.Equal(10.0, snapped.Point(0).X, 9)
        Assert.Equal(20.0001, snapped.Point(1).X, 9)
    End Sub

    ''' <summary>
    ''' The node analysis ETDrawNodes draws from. The node kinds the overlay asks for are hidden strings, so its
    ''' own drawing keeps no node; the analysis is tested with the kind that keeps every node.
    ''' </summary>
    <Fact>
    Public Sub NodeAnalysisCountsTheLineEndsAtEachNode()
        AppContext.MxApplication = host.App
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 30, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 10, 50, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 10, 30, 30))
        Dim sr As ISpatialReference = CType(host.Lines, IGeoDataset).SpatialReference
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Dim shown = MessageBoxes.Watch()
        For Each name In {"en-US", "de-DE"}
            Dim nodes As IPointCollection
            Try
                ' A culture with a decimal comma finds the same nodes.
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
                nodes = GeometryChecks.ET_AnalyseNodes(host.Map, host.LineLayer, sr, StringTable.GetString(17033), "All", False, 1000, True)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
            Dim found = Enumerable.Range(0, nodes.PointCount).Select(Function(i) nodes.Point(i).X & " " & nodes.Point(i).Y & " " & nodes.Point(i).ID).OrderBy(Function(s) s, StringComparer.Ordinal)
            Assert.Equal({"10 10 0", "30 10 2", "30 30 0", "50 10 0"}, found)
        Next
        Assert.Equal(0, shown())
    End Sub

    <Fact>
    Public Sub DrawDupPointsMarksEachPointLyingOnAnEarlierOne()
        host.Points.AddFeature(Host.Pt(20, 20))
        host.Points.AddFeature(Host.Pt(20, 20))
        host.Points.AddFeature(Host.Pt(30, 30))
        Assert.Equal({"20 20"}, Overlay(New CytaRen.ETDrawDupPoints(), host.PointLayer))
    End Sub

    ''' <summary>
    ''' The overlay draws in the running program: its click refreshes the view, which redraws once the call has
    ''' returned and the host's message loop runs; the test raises no AfterDraw.
    ''' </summary>
    <Fact>
    Public Sub DrawDupPointsDrawsItsMarkersWhenTheViewRedrawsAfterItsRefresh()
        host.Points.AddFeature(Host.Pt(20, 20))
        host.Points.AddFeature(Host.Pt(20, 20))
        Dim command As New CytaRen.ETDrawDupPoints()
        host.HandOver(command)
        host.StartEditing(host.PointLayer)
        command.OnClick()
        Assert.Empty(host.Map.Display.Drawn)
        Application.DoEvents()
        Assert.Equal(1, host.Map.Display.Drawn.Count)
        Assert.Equal(20.0, CType(host.Map.Display.Drawn(0).Geometry, IPoint).X, 6)
    End Sub

    <Fact>
    Public Sub DrawDupPolylinesDrawsEachLineDuplicatingAnEarlierOne()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(50, 10, 10, 10))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 20, 50, 20))
        Assert.Equal({"50 10, 10 10"}, Overlay(New CytaRen.ETDrawDupPolylines(), host.LineLayer))
    End Sub

    <Fact>
    Public Sub DrawArrowsMarksTheMiddleOfEachLinesLastSegmentInItsDirection()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10, 50, 50))
        Assert.Equal({"50 30"}, Overlay(New CytaRen.ETDrawArrows(), host.LineLayer))
        Assert.Equal(90.0, CType(host.Map.Display.Drawn(0).Symbol, IMarkerSymbol).Angle, 6)
    End Sub

    <Fact>
    Public Sub DrawVerticesAsksForTheLayerAndMarksItsVertices()
        Host.Restoring({"VerticesLayer"},
                       Sub()
                           SettingsAccess.Settings.VerticesLayer = "No such layer"
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10, 50, 50))
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Lines"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           Assert.Equal({"10 10", "50 10", "50 50"}, Overlay(New CytaRen.ETDrawVertices(), host.PolygonLayer))
                           Assert.Equal("Lines", SettingsAccess.Settings.VerticesLayer)
                       End Sub)
    End Sub

    <Fact>
    Public Sub DrawVerticesKeepsTheMarkerSizeWhenZoomedOutFromTheReferenceScale()
        Host.Restoring({"VerticesLayer", "VertexSize"},
                       Sub()
                           SettingsAccess.Settings.VerticesLayer = "Lines"
                           SettingsAccess.Settings.VertexSize = 2
                           host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 50, 10))
                           host.Map.ReferenceScale = 5000
                           host.Map.MapScale = 10000
                           Assert.Equal({"10 10", "50 10"}, Overlay(New CytaRen.ETDrawVertices(), host.LineLayer))
                           Assert.Equal(2.0, CType(host.Map.Display.Drawn(0).Symbol, IMarkerSymbol).Size, 6)
                       End Sub)
    End Sub

    <Fact>
    Public Sub JaldeDorMarksTheVerticesWithoutZ()
        Dim linesZ As FeatureClass = host.Workspace.CreateFeatureClass("LinesZ", esriGeometryType.esriGeometryPolyline, True, False, CType(host.Lines, IGeoDataset).SpatialReference)
        Dim layer As New FeatureLayer(linesZ, "LinesZ")
        host.Map.AddLayer(layer)
        Dim line As Polyline = Host.Shape(Of Polyline)(10, 10, 50, 10, 50, 50)
        CType(line, IZAware).ZAware = True
        For i As Integer = 0 To 2
            Dim p As IPoint = line.Point(i)
            p.Z = If(i = 1, Double.NaN, 5)
            line.UpdatePoint(i, p)
        Next
        linesZ.AddFeature(line)
        Assert.Equal({"50 10"}, Overlay(New CytaRen.JaldeDor(), layer))
    End Sub
End Class
