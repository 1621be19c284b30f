Imports CogoTools
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The drawing tools: drawn with the mouse as ArcMap passes it, the feature appears in the edit
''' target layer; the key prompts save the tool's settings.
''' </summary>
Public Class DrawingTests
    Private ReadOnly host As New Host()

    ''' <summary>The attribute window the *A tools open, with the field ticked and given the value.</summary>
    Private Shared Sub SetAttribute(field As String, value As String)
        For Each row As DataGridViewRow In AppContext.ToolHost.AttributeGrid.Rows
            If CStr(row.Cells(0).Value) = field Then
                row.Cells(1).Value = True
                row.Cells(2).Value = value
            End If
        Next
    End Sub

    ''' <summary>The attribute window's size as it was before the test: the window saves its size.</summary>
    Private ReadOnly windowSize As Integer() = {SettingsAccess.Settings.formSATTWidth, SettingsAccess.Settings.formSATTHeight}

    ''' <summary>Closes the attribute window and puts its saved size back.</summary>
    Private Sub CloseAttributeWindow()
        If AppContext.ToolHost IsNot Nothing Then AppContext.ToolHost.Close()
        SettingsAccess.Settings.formSATTWidth = windowSize(0)
        SettingsAccess.Settings.formSATTHeight = windowSize(1)
        SettingsAccess.Settings.Save()
    End Sub

    ''' <summary>
    ''' With the layer as target, right-clicks (x, y) with the tool and returns the NAME value the
    ''' attribute window then shows (NAME ticked, empty before).
    ''' </summary>
    Private Function NameReadAt(tool As BaseTool, layer As FeatureLayer, x As Double, y As Double) As Object
        Try
            host.Editor.CurrentLayer = layer
            host.HandOver(tool)
            tool.OnClick()
            SetAttribute("NAME", "")
            host.Click(tool, x, y, 2)
            Return AppContext.ToolHost.AttributeGrid.Rows(0).Cells(2).Value
        Finally
            CloseAttributeWindow()
        End Try
    End Function

    Private Shared Function Area(fc As FeatureClass, oid As Integer) As Double
        Return CType(fc.GetFeature(oid).Shape, IArea).Area
    End Function

    <Fact>
    Public Sub CircleDraggedFromTheCentreBecomesAPolygon()
        Dim tool = host.Ready(New CytaRen.ETDrawCircle(), host.PolygonLayer)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseDown(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(60), Host.Py(50))
        tool.OnMouseUp(1, 0, Host.Px(60), Host.Py(50))
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Assert.Equal(Math.PI * 100, Area(host.Polygons, 1), 0)
    End Sub

    <Fact>
    Public Sub CircleOfTheRadiusTypedAfterRIsDrawnOnAClick()
        Dim tool = host.Ready(New CytaRen.ETDrawCircle(), host.PolygonLayer)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        Host.AnswerNumber("5")
        tool.OnKeyUp(Asc("R"), 0)
        host.Click(tool, 30, 30)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim circle As IPolygon = CType(host.Polygons.GetFeature(1).Shape, IPolygon)
        Assert.Equal(Math.PI * 25, CType(circle, IArea).Area, 0)
        Assert.Equal(30, CType(circle, IArea).Centroid.X, 3)
    End Sub

    <Fact>
    Public Sub CircleOnALineLayerCutsOutTheLinesInsideIt()
        ' The stored polygon action ("Add") is none of the hidden names the tool compares it with:
        ' the circle is not stored, the lines it crosses are split and the pieces inside deleted.
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 50, 70, 50))
        Dim tool = host.Ready(New CytaRen.ETDrawCircle(), host.LineLayer)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseDown(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(60), Host.Py(50))
        tool.OnMouseUp(1, 0, Host.Px(60), Host.Py(50))
        Assert.Equal({10.0, 10.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub DonutIsARingOfTheWidthSetWithW()
        Dim tool = host.Ready(New CytaRen.ETDrawCircleDonut(), host.PolygonLayer)
        Host.AnswerNumber("3")
        tool.OnKeyUp(Asc("W"), 0)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseDown(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(60), Host.Py(50))
        tool.OnMouseUp(1, 0, Host.Px(60), Host.Py(50))
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim ring As IPolygon = CType(host.Polygons.GetFeature(1).Shape, IPolygon)
        Assert.Equal(2, CType(ring, IGeometryCollection).GeometryCount)
        Assert.Equal(Math.PI * (100 - 49), CType(ring, IArea).Area, 0)
    End Sub

    <Fact>
    Public Sub DonutSKeySavesTheDensifyTolerances()
        Host.Restoring({"DenTol1", "DenTol2"},
                       Sub()
                           Dim tool = host.Ready(New CytaRen.ETDrawCircleDonut(), host.PolygonLayer)
                           Host.AnswerTwo("3", "0.5")
                           tool.OnKeyUp(Asc("S"), 0)
                           Assert.Equal(3.0, SettingsAccess.Settings.DenTol1)
                           Assert.Equal(0.5, SettingsAccess.Settings.DenTol2)
                       End Sub)
    End Sub

    <Fact>
    Public Sub DonutAtATypedCentreIsDrawnOnceTheRadiusIsTyped()
        Dim tool = host.Ready(New CytaRen.ETDrawCircleDonut(), host.PolygonLayer)
        Host.AnswerNumber("3")
        tool.OnKeyUp(Asc("W"), 0)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        Host.AnswerTwo("20", "30")
        tool.OnKeyUp(Asc("C"), 0)
        Assert.Equal(0, host.Polygons.FeatureCount(Nothing))
        Host.AnswerNumber("10")
        tool.OnKeyUp(Asc("R"), 0)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim ring As IGeometry = host.Polygons.GetFeature(1).Shape
        Assert.Equal(Math.PI * (100 - 49), CType(ring, IArea).Area, 0)
        Assert.Equal({10.0, 20.0, 30.0, 40.0}, {ring.Envelope.XMin, ring.Envelope.YMin, ring.Envelope.XMax, ring.Envelope.YMax})
    End Sub

    <Fact>
    Public Sub DonutClickedAfterATypedCentreWasDrawnIsPlacedAtTheClick()
        Dim tool = host.Ready(New CytaRen.ETDrawCircleDonut(), host.PolygonLayer)
        Host.AnswerNumber("3")
        tool.OnKeyUp(Asc("W"), 0)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        Host.AnswerTwo("20", "30")
        tool.OnKeyUp(Asc("C"), 0)
        Host.AnswerNumber("10")
        tool.OnKeyUp(Asc("R"), 0)
        host.Click(tool, 70, 60)
        Assert.Equal(2, host.Polygons.FeatureCount(Nothing))
        Dim ring As IEnvelope = host.Polygons.GetFeature(2).Shape.Envelope
        Assert.Equal({60.0, 50.0, 80.0, 70.0}, {ring.XMin, ring.YMin, ring.XMax, ring.YMax})
    End Sub

    <Fact>
    Public Sub PieSegmentOfTheSetRadiusAngleAndDirectionIsPlacedAtTheClick()
        Host.Restoring({"PieRadius", "PieAngle", "PieDir"},
                       Sub()
                           SettingsAccess.Settings.PieRadius = 10
                           SettingsAccess.Settings.PieAngle = 90
                           SettingsAccess.Settings.PieDir = 45
                           Dim tool = host.Ready(New CytaRen.ETDrawPieSegment(), host.PolygonLayer)
                           host.Click(tool, 50, 50)
                           Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                           Dim pie As IPolygon = CType(host.Polygons.GetFeature(1).Shape, IPolygon)
                           Assert.Equal(Math.PI * 25, CType(pie, IArea).Area, 0)
                           Assert.True(CType(pie, IRelationalOperator).Contains(Host.Pt(55, 55)))
                           Assert.False(CType(pie, IRelationalOperator).Contains(Host.Pt(45, 55)))
                       End Sub)
    End Sub

    <Fact>
    Public Sub PolygonThroughTheClickedPointsIsAddedOnDoubleClick()
        Dim tool = host.Ready(New CytaRen.ETDrawPolygon(), host.PolygonLayer)
        host.Sketch(tool, 10, 10, 10, 30, 30, 30, 30, 10)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Assert.Equal(400, Area(host.Polygons, 1), 6)
    End Sub

    <Fact>
    Public Sub PolygonAKeySavesThePriority()
        Host.Restoring({"Priority"},
                       Sub()
                           Dim tool = host.Ready(New CytaRen.ETDrawPolygon(), host.PolygonLayer)
                           Host.Answer(Of ComboPromptOptionsForm)(Sub(f)
                                                                      f.ChoiceCombo.Text = "1"
                                                                      f.OkButton.PerformClick()
                                                                  End Sub)
                           tool.OnKeyUp(Asc("A"), 0)
                           Assert.Equal(CShort(1), SettingsAccess.Settings.Priority)
                       End Sub)
    End Sub

    <Fact>
    Public Sub PolygonWithAttributesTakesTheValuesOfTheAttributeWindow()
        Try
            Dim tool = host.Ready(New CytaRen.ETDrawPolygonA(), host.PolygonLayer)
            SetAttribute("NAME", "lot 7")
            host.Sketch(tool, 10, 10, 10, 30, 30, 30, 30, 10)
            Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
            Dim f As IFeature = host.Polygons.GetFeature(1)
            Assert.Equal(400, CType(f.Shape, IArea).Area, 6)
            Assert.Equal("lot 7", f.Value(f.Fields.FindField("NAME")))
        Finally
            CloseAttributeWindow()
        End Try
    End Sub

    <Fact>
    Public Sub PolylineThroughTheClickedPointsIsAddedOnDoubleClick()
        Host.Restoring({"Pl_PolylineAction"},
                       Sub()
                           ' The add action, by the name the tool compares the setting with.
                           SettingsAccess.Settings.Pl_PolylineAction = StringTable.GetString(2122)
                           Dim tool = host.Ready(New CytaRen.ETDrawPolyline(), host.LineLayer)
                           host.Sketch(tool, 10, 10, 10, 30, 30, 30)
                           Assert.Equal(1, host.Lines.FeatureCount(Nothing))
                           Assert.Equal(40, CType(host.Lines.GetFeature(1).Shape, IPolyline).Length, 6)
                       End Sub)
    End Sub

    <Fact>
    Public Sub PolylineWithTheStoredActionSplitsTheLinesItCrosses()
        ' The stored action ("Add") is none of the hidden names the tool compares it with, so the
        ' line is not stored; it splits the lines it crosses.
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 20, 50, 20))
        Dim tool = host.Ready(New CytaRen.ETDrawPolyline(), host.LineLayer)
        host.Sketch(tool, 30, 10, 30, 30)
        Assert.Equal({20.0, 20.0}, host.Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub PolylineOnAPolygonLayerClosesTheAreaAgainstThePolygonsItMeets()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        Dim tool = host.Ready(New CytaRen.ETDrawPolyline(), host.PolygonLayer)
        host.Sketch(tool, 30, 15, 40, 15, 40, 25, 30, 25)
        Assert.Equal(2, host.Polygons.FeatureCount(Nothing))
        Assert.Equal(100, Area(host.Polygons, 2), 6)
    End Sub

    <Fact>
    Public Sub PolylineBufferedOnAPolygonLayerSavesTheTypedDistance()
        Host.Restoring({"Polyline_To_Polygon", "Buffer_Distance"},
                       Sub()
                           ' The buffer action, by the name the tool compares the setting with.
                           SettingsAccess.Settings.Polyline_To_Polygon = StringTable.GetString(9038)
                           Dim tool = host.Ready(New CytaRen.ETDrawPolyline(), host.PolygonLayer)
                           Host.AnswerNumber("2")
                           host.Sketch(tool, 10, 50, 30, 50)
                           Assert.Equal(2.0, SettingsAccess.Settings.Buffer_Distance)
                           Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                           Assert.Equal(20 * 4 + Math.PI * 4, Area(host.Polygons, 1), 0)
                       End Sub)
    End Sub

    <Fact>
    Public Sub PolylineWithAttributesTakesTheValuesOfTheAttributeWindow()
        Host.Restoring({"Pl_PolylineAction"},
                       Sub()
                           Try
                               SettingsAccess.Settings.Pl_PolylineAction = StringTable.GetString(2122)
                               Dim tool = host.Ready(New CytaRen.ETDrawPolylineA(), host.LineLayer)
                               SetAttribute("NAME", "road 2")
                               host.Sketch(tool, 10, 10, 10, 30, 30, 30)
                               Assert.Equal(1, host.Lines.FeatureCount(Nothing))
                               Dim f As IFeature = host.Lines.GetFeature(1)
                               Assert.Equal(40, CType(f.Shape, IPolyline).Length, 6)
                               Assert.Equal("road 2", f.Value(f.Fields.FindField("NAME")))
                           Finally
                               CloseAttributeWindow()
                           End Try
                       End Sub)
    End Sub

    <Fact>
    Public Sub ToolsWithAttributesAreOffWhileNoEditSessionRuns()
        For Each tool In {Tuple.Create(Of BaseTool, FeatureLayer)(New CytaRen.ETDrawPolylineA(), host.LineLayer),
                          Tuple.Create(Of BaseTool, FeatureLayer)(New CytaRen.ETDrawPointA(), host.PointLayer),
                          Tuple.Create(Of BaseTool, FeatureLayer)(New CytaRen.ETDrawPolygonA(), host.PolygonLayer)}
            host.HandOver(tool.Item1)
            host.StartEditing(tool.Item2)
            Assert.True(tool.Item1.Enabled)
            host.Editor.StopEditing(True)
            Assert.False(tool.Item1.Enabled)
            host.StartEditing(tool.Item2)
            Assert.True(tool.Item1.Enabled)
            host.Editor.StopEditing(True)
        Next
    End Sub

    <Fact>
    Public Sub PointWithAttributesIsAddedAtTheClick()
        Try
            Dim tool = host.Ready(New CytaRen.ETDrawPointA(), host.PointLayer)
            SetAttribute("NAME", "well")
            host.Click(tool, 20, 40)
            Assert.Equal(1, host.Points.FeatureCount(Nothing))
            Dim f As IFeature = host.Points.GetFeature(1)
            Assert.Equal(20, CType(f.Shape, IPoint).X, 6)
            Assert.Equal(40, CType(f.Shape, IPoint).Y, 6)
            Assert.Equal("well", f.Value(f.Fields.FindField("NAME")))
        Finally
            CloseAttributeWindow()
        End Try
    End Sub

    <Fact>
    Public Sub OtherButtonReadsTheClickedFeaturesValuesIntoTheAttributeWindow()
        host.Points.AddFeature(Host.Pt(20, 40), "NAME", "well")
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 60, 30, 60), "NAME", "road")
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(60, 10, 60, 30, 80, 30, 80, 10, 60, 10), "NAME", "lot")
        host.StartEditing(host.PointLayer)
        Assert.Equal("well", NameReadAt(New CytaRen.ETDrawPointA(), host.PointLayer, 20, 40))
        Assert.Equal("road", NameReadAt(New CytaRen.ETDrawPolylineA(), host.LineLayer, 20, 60))
        Assert.Equal("lot", NameReadAt(New CytaRen.ETDrawPolygonA(), host.PolygonLayer, 70, 20))
        Assert.Equal(1, host.Points.FeatureCount(Nothing))
        Assert.Equal(1, host.Lines.FeatureCount(Nothing))
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
    End Sub

    <Fact>
    Public Sub RectangleOfTheSetSizeIsCentredOnTheClick()
        Host.Restoring({"rectWidth", "rectHeight", "rectAngle"},
                       Sub()
                           SettingsAccess.Settings.rectWidth = 20
                           SettingsAccess.Settings.rectHeight = 10
                           SettingsAccess.Settings.rectAngle = 0
                           Dim tool = host.Ready(New CytaRen.ETDrawRectangle(), host.PolygonLayer)
                           host.Click(tool, 50, 50)
                           Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                           Dim box As IEnvelope = host.Polygons.GetFeature(1).Shape.Envelope
                           Assert.Equal({40.0, 45.0, 60.0, 55.0}, {box.XMin, box.YMin, box.XMax, box.YMax})
                       End Sub)
    End Sub

    <Fact>
    Public Sub RegularPolygonOfTheSetSidesAndSizeIsCentredOnTheClick()
        Host.Restoring({"regPgSides", "regPgSize", "regPgAngle"},
                       Sub()
                           SettingsAccess.Settings.regPgSides = 4
                           SettingsAccess.Settings.regPgSize = 10
                           SettingsAccess.Settings.regPgAngle = 45
                           Dim tool = host.Ready(New CytaRen.ETDrawRegularPolygon(), host.PolygonLayer)
                           host.Click(tool, 50, 50)
                           Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                           Dim shape As IGeometry = host.Polygons.GetFeature(1).Shape
                           Assert.Equal(5, CType(shape, IPointCollection).PointCount)
                           Assert.Equal(200, CType(shape, IArea).Area, 6)
                           Assert.Equal(50 - 10 / Math.Sqrt(2), shape.Envelope.XMin, 6)
                       End Sub)
    End Sub

    <Fact>
    Public Sub SplineThroughTheClickedPointsIsAddedOnDoubleClick()
        Dim tool = host.Ready(New CytaRen.ETDrawSpline(), host.LineLayer)
        host.Sketch(tool, 10, 10, 20, 30, 30, 10, 40, 30)
        Assert.Equal(1, host.Lines.FeatureCount(Nothing))
        Dim curve As IPolyline = CType(host.Lines.GetFeature(1).Shape, IPolyline)
        Assert.Equal(10, curve.FromPoint.X, 6)
        Assert.Equal(40, curve.ToPoint.X, 6)
        Assert.True(CType(curve, IPointCollection).PointCount > 4)
        Assert.Equal(0, CType(curve, IProximityOperator).ReturnDistance(Host.Pt(20, 30)), 3)
        Assert.Equal(0, CType(curve, IProximityOperator).ReturnDistance(Host.Pt(30, 10)), 3)
        Assert.True(curve.Length > 3 * Math.Sqrt(500))
    End Sub

    <Fact>
    Public Sub SplineOnAPolygonLayerIsClosedIntoAPolygon()
        Dim tool = host.Ready(New CytaRen.ETDrawSpline(), host.PolygonLayer)
        host.Sketch(tool, 10, 10, 20, 30, 30, 10)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim shape As IGeometry = host.Polygons.GetFeature(1).Shape
        Assert.Equal(0, CType(shape, IProximityOperator).ReturnDistance(Host.Pt(20, 30)), 3)
        Assert.True(CType(shape, IArea).Area > 200)
    End Sub
End Class
