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

    ''' <summary>A click as ArcMap passes it: the move that brings the cursor there, press and release.</summary>
    Private Shared Sub Click(tool As BaseTool, x As Double, y As Double, Optional button As Integer = 1)
        tool.OnMouseMove(0, 0, Host.Px(x), Host.Py(y))
        tool.OnMouseDown(button, 0, Host.Px(x), Host.Py(y))
        tool.OnMouseUp(button, 0, Host.Px(x), Host.Py(y))
    End Sub

    ''' <summary>Clicks each point, the last one as the first half of a double-click.</summary>
    Private Shared Sub Sketch(tool As BaseTool, ParamArray xy As Double())
        For i As Integer = 0 To xy.Length - 1 Step 2
            Click(tool, xy(i), xy(i + 1))
        Next
        tool.OnDblClick()
    End Sub

    ''' <summary>Runs the body and then puts the named settings back as they were.</summary>
    Private Shared Sub Restoring(names As String(), body As Action)
        Dim saved As Object() = names.Select(Function(n) SettingsAccess.Settings(n)).ToArray()
        Try
            body()
        Finally
            For i As Integer = 0 To names.Length - 1
                SettingsAccess.Settings(names(i)) = saved(i)
            Next
            SettingsAccess.Settings.Save()
        End Try
    End Sub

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
            Click(tool, x, y, 2)
            Return AppContext.ToolHost.AttributeGrid.Rows(0).Cells(2).Value
        Finally
            CloseAttributeWindow()
        End Try
    End Function

    ''' <summary>The lengths of the class's lines, rounded to 3 places, shortest first.</summary>
    Private Shared Function Lengths(fc As FeatureClass) As Double()
        Dim found As New List(Of Double)
        Dim cursor As IFeatureCursor = fc.Search(Nothing, False)
        Dim f As IFeature = cursor.NextFeature()
        Do Until f Is Nothing
            found.Add(Math.Round(CType(f.Shape, IPolyline).Length, 3))
            f = cursor.NextFeature()
        Loop
        found.Sort()
        Return found.ToArray()
    End Function

    Private Shared Function Area(fc As FeatureClass, oid As Integer) As Double
        Return CType(fc.GetFeature(oid).Shape, IArea).Area
    End Function

    <Fact>
    Public Sub CircleDraggedFromTheCentreBecomesAPolygon()
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawCircle()
        host.HandOver(tool)
        tool.OnClick()
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseDown(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(60), Host.Py(50))
        tool.OnMouseUp(1, 0, Host.Px(60), Host.Py(50))
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Assert.Equal(Math.PI * 100, Area(host.Polygons, 1), 0)
    End Sub

    <Fact>
    Public Sub CircleOfTheRadiusTypedAfterRIsDrawnOnAClick()
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawCircle()
        host.HandOver(tool)
        tool.OnClick()
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        Host.Answer(Of NumericPromptForm)(Sub(f)
                                              f.InputTextBox.Text = "5"
                                              f.OkButton.PerformClick()
                                          End Sub)
        tool.OnKeyUp(Asc("R"), 0)
        Click(tool, 30, 30)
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
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETDrawCircle()
        host.HandOver(tool)
        tool.OnClick()
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseDown(1, 0, Host.Px(50), Host.Py(50))
        tool.OnMouseMove(1, 0, Host.Px(60), Host.Py(50))
        tool.OnMouseUp(1, 0, Host.Px(60), Host.Py(50))
        Assert.Equal({10.0, 10.0}, Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub DonutIsARingOfTheWidthSetWithW()
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawCircleDonut()
        host.HandOver(tool)
        tool.OnClick()
        Host.Answer(Of NumericPromptForm)(Sub(f)
                                              f.InputTextBox.Text = "3"
                                              f.OkButton.PerformClick()
                                          End Sub)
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
        Restoring({"DenTol1", "DenTol2"},
                  Sub()
                      host.StartEditing(host.PolygonLayer)
                      Dim tool As New CytaRen.ETDrawCircleDonut()
                      host.HandOver(tool)
                      tool.OnClick()
                      Host.Answer(Of InputDialog2)(Sub(f)
                                                       f.FirstInput.Text = "3"
                                                       f.SecondInput.Text = "0.5"
                                                       f.OkButton.PerformClick()
                                                   End Sub)
                      tool.OnKeyUp(Asc("S"), 0)
                      Assert.Equal(3.0, SettingsAccess.Settings.DenTol1)
                      Assert.Equal(0.5, SettingsAccess.Settings.DenTol2)
                  End Sub)
    End Sub

    <Fact>
    Public Sub DonutAtATypedCentreIsDrawnOnceTheRadiusIsTyped()
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawCircleDonut()
        host.HandOver(tool)
        tool.OnClick()
        Host.Answer(Of NumericPromptForm)(Sub(f)
                                              f.InputTextBox.Text = "3"
                                              f.OkButton.PerformClick()
                                          End Sub)
        tool.OnKeyUp(Asc("W"), 0)
        tool.OnMouseMove(0, 0, Host.Px(50), Host.Py(50))
        Host.Answer(Of InputDialog2)(Sub(f)
                                         f.FirstInput.Text = "20"
                                         f.SecondInput.Text = "30"
                                         f.OkButton.PerformClick()
                                     End Sub)
        tool.OnKeyUp(Asc("C"), 0)
        Assert.Equal(0, host.Polygons.FeatureCount(Nothing))
        Host.Answer(Of NumericPromptForm)(Sub(f)
                                              f.InputTextBox.Text = "10"
                                              f.OkButton.PerformClick()
                                          End Sub)
        tool.OnKeyUp(Asc("R"), 0)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim ring As IGeometry = host.Polygons.GetFeature(1).Shape
        Assert.Equal(Math.PI * (100 - 49), CType(ring, IArea).Area, 0)
        Assert.Equal({10.0, 20.0, 30.0, 40.0}, {ring.Envelope.XMin, ring.Envelope.YMin, ring.Envelope.XMax, ring.Envelope.YMax})
    End Sub

    <Fact>
    Public Sub PieSegmentOfTheSetRadiusAngleAndDirectionIsPlacedAtTheClick()
        Restoring({"PieRadius", "PieAngle", "PieDir"},
                  Sub()
                      SettingsAccess.Settings.PieRadius = 10
                      SettingsAccess.Settings.PieAngle = 90
                      SettingsAccess.Settings.PieDir = 45
                      host.StartEditing(host.PolygonLayer)
                      Dim tool As New CytaRen.ETDrawPieSegment()
                      host.HandOver(tool)
                      tool.OnClick()
                      Click(tool, 50, 50)
                      Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                      Dim pie As IPolygon = CType(host.Polygons.GetFeature(1).Shape, IPolygon)
                      Assert.Equal(Math.PI * 25, CType(pie, IArea).Area, 0)
                      Assert.True(CType(pie, IRelationalOperator).Contains(Host.Pt(55, 55)))
                      Assert.False(CType(pie, IRelationalOperator).Contains(Host.Pt(45, 55)))
                  End Sub)
    End Sub

    <Fact>
    Public Sub PolygonThroughTheClickedPointsIsAddedOnDoubleClick()
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawPolygon()
        host.HandOver(tool)
        tool.OnClick()
        Sketch(tool, 10, 10, 10, 30, 30, 30, 30, 10)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Assert.Equal(400, Area(host.Polygons, 1), 6)
    End Sub

    <Fact>
    Public Sub PolygonAKeySavesThePriority()
        Restoring({"Priority"},
                  Sub()
                      host.StartEditing(host.PolygonLayer)
                      Dim tool As New CytaRen.ETDrawPolygon()
                      host.HandOver(tool)
                      tool.OnClick()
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
            host.StartEditing(host.PolygonLayer)
            Dim tool As New CytaRen.ETDrawPolygonA()
            host.HandOver(tool)
            tool.OnClick()
            SetAttribute("NAME", "lot 7")
            Sketch(tool, 10, 10, 10, 30, 30, 30, 30, 10)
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
        Restoring({"Pl_PolylineAction"},
                  Sub()
                      ' The add action, by the name the tool compares the setting with.
                      SettingsAccess.Settings.Pl_PolylineAction = StringTable.GetString(2122)
                      host.StartEditing(host.LineLayer)
                      Dim tool As New CytaRen.ETDrawPolyline()
                      host.HandOver(tool)
                      tool.OnClick()
                      Sketch(tool, 10, 10, 10, 30, 30, 30)
                      Assert.Equal(1, host.Lines.FeatureCount(Nothing))
                      Assert.Equal(40, CType(host.Lines.GetFeature(1).Shape, IPolyline).Length, 6)
                  End Sub)
    End Sub

    <Fact>
    Public Sub PolylineWithTheStoredActionSplitsTheLinesItCrosses()
        ' The stored action ("Add") is none of the hidden names the tool compares it with, so the
        ' line is not stored; it splits the lines it crosses.
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 20, 50, 20))
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETDrawPolyline()
        host.HandOver(tool)
        tool.OnClick()
        Sketch(tool, 30, 10, 30, 30)
        Assert.Equal({20.0, 20.0}, Lengths(host.Lines))
    End Sub

    <Fact>
    Public Sub PolylineOnAPolygonLayerClosesTheAreaAgainstThePolygonsItMeets()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 30, 30, 10, 10, 10))
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawPolyline()
        host.HandOver(tool)
        tool.OnClick()
        Sketch(tool, 30, 15, 40, 15, 40, 25, 30, 25)
        Assert.Equal(2, host.Polygons.FeatureCount(Nothing))
        Assert.Equal(100, Area(host.Polygons, 2), 6)
    End Sub

    <Fact>
    Public Sub PolylineBufferedOnAPolygonLayerSavesTheTypedDistance()
        Restoring({"Polyline_To_Polygon", "Buffer_Distance"},
                  Sub()
                      ' The buffer action, by the name the tool compares the setting with.
                      SettingsAccess.Settings.Polyline_To_Polygon = StringTable.GetString(9038)
                      host.StartEditing(host.PolygonLayer)
                      Dim tool As New CytaRen.ETDrawPolyline()
                      host.HandOver(tool)
                      tool.OnClick()
                      Host.Answer(Of NumericPromptForm)(Sub(f)
                                                            f.InputTextBox.Text = "2"
                                                            f.OkButton.PerformClick()
                                                        End Sub)
                      Sketch(tool, 10, 50, 30, 50)
                      Assert.Equal(2.0, SettingsAccess.Settings.Buffer_Distance)
                      Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                      Assert.Equal(20 * 4 + Math.PI * 4, Area(host.Polygons, 1), 0)
                  End Sub)
    End Sub

    <Fact>
    Public Sub PolylineWithAttributesTakesTheValuesOfTheAttributeWindow()
        Restoring({"Pl_PolylineAction"},
                  Sub()
                      Try
                          SettingsAccess.Settings.Pl_PolylineAction = StringTable.GetString(2122)
                          host.StartEditing(host.LineLayer)
                          Dim tool As New CytaRen.ETDrawPolylineA()
                          host.HandOver(tool)
                          tool.OnClick()
                          SetAttribute("NAME", "road 2")
                          Sketch(tool, 10, 10, 10, 30, 30, 30)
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
    Public Sub PointWithAttributesIsAddedAtTheClick()
        Try
            host.StartEditing(host.PointLayer)
            Dim tool As New CytaRen.ETDrawPointA()
            host.HandOver(tool)
            tool.OnClick()
            SetAttribute("NAME", "well")
            Click(tool, 20, 40)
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
        Restoring({"rectWidth", "rectHeight", "rectAngle"},
                  Sub()
                      SettingsAccess.Settings.rectWidth = 20
                      SettingsAccess.Settings.rectHeight = 10
                      SettingsAccess.Settings.rectAngle = 0
                      host.StartEditing(host.PolygonLayer)
                      Dim tool As New CytaRen.ETDrawRectangle()
                      host.HandOver(tool)
                      tool.OnClick()
                      Click(tool, 50, 50)
                      Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                      Dim box As IEnvelope = host.Polygons.GetFeature(1).Shape.Envelope
                      Assert.Equal({40.0, 45.0, 60.0, 55.0}, {box.XMin, box.YMin, box.XMax, box.YMax})
                  End Sub)
    End Sub

    <Fact>
    Public Sub RegularPolygonOfTheSetSidesAndSizeIsCentredOnTheClick()
        Restoring({"regPgSides", "regPgSize", "regPgAngle"},
                  Sub()
                      SettingsAccess.Settings.regPgSides = 4
                      SettingsAccess.Settings.regPgSize = 10
                      SettingsAccess.Settings.regPgAngle = 45
                      host.StartEditing(host.PolygonLayer)
                      Dim tool As New CytaRen.ETDrawRegularPolygon()
                      host.HandOver(tool)
                      tool.OnClick()
                      Click(tool, 50, 50)
                      Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
                      Dim shape As IGeometry = host.Polygons.GetFeature(1).Shape
                      Assert.Equal(5, CType(shape, IPointCollection).PointCount)
                      Assert.Equal(200, CType(shape, IArea).Area, 6)
                      Assert.Equal(50 - 10 / Math.Sqrt(2), shape.Envelope.XMin, 6)
                  End Sub)
    End Sub

    <Fact>
    Public Sub SplineThroughTheClickedPointsIsAddedOnDoubleClick()
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETDrawSpline()
        host.HandOver(tool)
        tool.OnClick()
        Sketch(tool, 10, 10, 20, 30, 30, 10, 40, 30)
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
        host.StartEditing(host.PolygonLayer)
        Dim tool As New CytaRen.ETDrawSpline()
        host.HandOver(tool)
        tool.OnClick()
        Sketch(tool, 10, 10, 20, 30, 30, 10)
        Assert.Equal(1, host.Polygons.FeatureCount(Nothing))
        Dim shape As IGeometry = host.Polygons.GetFeature(1).Shape
        Assert.Equal(0, CType(shape, IProximityOperator).ReturnDistance(Host.Pt(20, 30)), 3)
        Assert.True(CType(shape, IArea).Area > 200)
    End Sub
End Class
