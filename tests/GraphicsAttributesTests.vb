Imports CogoTools
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' The graphics tools (layer and label field from the session panel, graphics in the map's graphics
''' container) and the attribute, copy and move tools.
''' </summary>
Public Class GraphicsAttributesTests
    Private ReadOnly host As New Host()

    ''' <summary>Drags a box from (x1, y1) to (x2, y2) with the button, as the tool tracks it.</summary>
    Private Sub Drag(tool As BaseTool, button As Integer, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
        host.Map.Display.RecordDrag(Host.Px(x1), Host.Py(y1), Host.Px(x2), Host.Py(y2))
        tool.OnMouseDown(button, 0, Host.Px(x1), Host.Py(y1))
    End Sub

    Private Function Graphics() As IList(Of IElement)
        Return host.Map.Elements
    End Function

    Private Shared Function AreaOf(element As IElement) As Double
        Return CType(element.Geometry, IArea).Area
    End Function

    Private Shared Function ElementName(element As IElement) As String
        Return CType(element, IElementProperties).Name
    End Function

    ''' <summary>Adds a graphic of the geometry, named, to the map, and selects it when asked.</summary>
    Private Function AddGraphic(element As IElement, geometry As IGeometry, name As String, selected As Boolean) As IElement
        element.Geometry = geometry
        CType(element, IElementProperties).Name = name
        host.Map.AddElement(element, 0)
        If selected Then host.Map.SelectElement(element)
        Return element
    End Function

    <Fact>
    Public Sub BoundingCircleDrawsOneCircleAFeatureOrOneAroundAllWithTheRightButton()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10), "NAME", "a")
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 20, 40, 20, 40, 10, 30, 10), "NAME", "b")
        AppContext.AppSession.txtLayerName.Text = "Polygons"
        AppContext.AppSession.txtTargetArea.Text = "NAME"
        Dim tool As New CytaRen.ETBoundingCircleGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 45, 5)
        Assert.Equal(2, Graphics().Count)
        Assert.Equal({"a", "b"}, Graphics().Select(Function(g) ElementName(g)).OrderBy(Function(n) n).ToArray())
        Assert.Equal(Math.PI * 50, AreaOf(Graphics()(0)), 0)
        host.Map.DeleteAllElements()
        Drag(tool, 2, 5, 25, 45, 5)
        Assert.Equal(1, Graphics().Count)
        ' The circle around both squares has the diagonal from (10, 10) to (40, 20) as its diameter.
        Assert.Equal(Math.PI * (900 + 100) / 4, AreaOf(Graphics()(0)), 0)
    End Sub

    <Fact>
    Public Sub BoundingRectangleIsTheSmallestRectangleAroundTheShape()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(15, 10, 10, 15, 15, 20, 20, 15, 15, 10))
        AppContext.AppSession.LayerSelector.Text = "Polygons"
        AppContext.AppSession.FieldSelector.Text = ""
        Dim tool As New CytaRen.ETBoundingRectangleGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 25, 5)
        Assert.Equal(1, Graphics().Count)
        Assert.Equal(esriGeometryType.esriGeometryPolygon, Graphics()(0).Geometry.GeometryType)
        Assert.Equal(50, AreaOf(Graphics()(0)), 6)
    End Sub

    <Fact>
    Public Sub BufferDrawsABufferOfTheRadiusTyped()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10))
        AppContext.AppSession.cmb_to.Text = "Lines"
        AppContext.AppSession.cmb_without.Text = ""
        Dim tool As New CytaRen.ETBufferGraphics()
        host.HandOver(tool)
        Host.AnswerNumber("2")
        tool.OnClick()
        Drag(tool, 1, 5, 15, 25, 5)
        Assert.Equal(1, Graphics().Count)
        Assert.Equal(10 * 4 + Math.PI * 4, AreaOf(Graphics()(0)), 1)
    End Sub

    <Fact>
    Public Sub BufferFindsTheLayerTypedWithBlanksAroundItsNameAsEnabledDoes()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10))
        AppContext.AppSession.cmb_to.Text = "Lines "
        AppContext.AppSession.cmb_without.Text = ""
        Dim tool As New CytaRen.ETBufferGraphics()
        host.HandOver(tool)
        Assert.True(tool.Enabled)
        Host.AnswerNumber("2")
        tool.OnClick()
        Drag(tool, 1, 5, 15, 25, 5)
        Assert.Equal(1, Graphics().Count)
    End Sub

    <Fact>
    Public Sub CentroidDrawsAPointAtEachPolygonsCentroid()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 30, 20, 30, 10, 10, 10))
        AppContext.AppSession.txtGeoTable.Text = "Polygons"
        AppContext.AppSession.txtField.Text = ""
        Dim tool As New CytaRen.ETCentroidGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 35, 5)
        Assert.Equal(1, Graphics().Count)
        Dim p As IPoint = CType(Graphics()(0).Geometry, IPoint)
        Assert.Equal(20, p.X, 6)
        Assert.Equal(15, p.Y, 6)
    End Sub

    <Fact>
    Public Sub CentroidFindsTheLayerTypedWithBlanksAroundItsNameAsEnabledDoes()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 30, 20, 30, 10, 10, 10))
        AppContext.AppSession.txtGeoTable.Text = " Polygons "
        AppContext.AppSession.txtField.Text = ""
        Dim tool As New CytaRen.ETCentroidGraphics()
        host.HandOver(tool)
        Assert.True(tool.Enabled)
        Drag(tool, 1, 5, 25, 35, 5)
        Assert.Equal(1, Graphics().Count)
    End Sub

    <Fact>
    Public Sub ConvexHullOfEachLineOrOfAllWithTheRightButton()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10, 15, 12, 20, 20))
        host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 10, 40, 10, 35, 12, 40, 20))
        AppContext.AppSession.cbo_FLayer.Text = "Lines"
        AppContext.AppSession.cmb_Selected_Layer.Text = ""
        Dim tool As New CytaRen.ETConvexGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 45, 5)
        Assert.Equal({50.0, 50.0}, Graphics().Select(Function(g) Math.Round(AreaOf(g), 6)).ToArray())
        host.Map.DeleteAllElements()
        Drag(tool, 2, 5, 25, 45, 5)
        Assert.Equal(1, Graphics().Count)
        ' The hull of both lines runs (10, 10), (40, 10), (40, 20), (20, 20).
        Assert.Equal(250, AreaOf(Graphics()(0)), 6)
    End Sub

    <Fact>
    Public Sub EqualAreaCircleHasThePolygonsArea()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 30, 20, 30, 10, 10, 10))
        AppContext.AppSession.cboLayerSource.Text = "Polygons"
        AppContext.AppSession.cboIDSource.Text = ""
        Dim tool As New CytaRen.ETEACircleGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 35, 5)
        Assert.Equal(1, Graphics().Count)
        Assert.Equal(200, AreaOf(Graphics()(0)), 0)
        Dim centre As IPoint = CType(Graphics()(0).Geometry, IArea).Centroid
        Assert.Equal(20, centre.X, 3)
        Assert.Equal(15, centre.Y, 3)
    End Sub

    <Fact>
    Public Sub EnvelopeDrawsEachShapesEnvelopeOrOneAroundAllWithTheRightButton()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(15, 10, 10, 15, 15, 20, 20, 15, 15, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 20, 40, 20, 30, 10))
        AppContext.AppSession.cboLayerSource.Text = "Polygons"
        AppContext.AppSession.cboIDSource.Text = ""
        Dim tool As New CytaRen.ETEnvelopeGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 45, 5)
        Assert.Equal({100.0, 100.0}, Graphics().Select(Function(g) Math.Round(AreaOf(g), 6)).ToArray())
        host.Map.DeleteAllElements()
        Drag(tool, 2, 5, 25, 45, 5)
        Assert.Equal(1, Graphics().Count)
        Assert.Equal(300, AreaOf(Graphics()(0)), 6)
    End Sub

    <Fact>
    Public Sub FeaturesBecomeGraphicsOfTheirOwnShape()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10, 20, 20))
        AppContext.AppSession.cboLayer.Text = "Lines"
        AppContext.AppSession.cboLayerET.Text = ""
        Dim tool As New CytaRen.ETFeaturesToGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 25, 5)
        Assert.Equal(1, Graphics().Count)
        Assert.Equal(esriGeometryType.esriGeometryPolyline, Graphics()(0).Geometry.GeometryType)
        Assert.Equal(20, CType(Graphics()(0).Geometry, IPolyline).Length, 6)
    End Sub

    <Fact>
    Public Sub PointAtTheTypedDistanceAlongTheClickedLine()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 30, 10))
        AppContext.AppSession.textLayer.Text = "Lines"
        AppContext.AppSession.textDistance.Text = ""
        Dim tool As New CytaRen.ETGraphicPointAtDistance()
        host.HandOver(tool)
        Host.Answer(Of InputDialog)(Sub(f)
                                        f.InputTextBox.Text = "5"
                                        f.OkButton.PerformClick()
                                    End Sub)
        tool.OnMouseDown(1, 0, Host.Px(20), Host.Py(10))
        Assert.Equal(1, Graphics().Count)
        Dim p As IPoint = CType(Graphics()(0).Geometry, IPoint)
        Assert.Equal(15, p.X, 6)
        Assert.Equal(10, p.Y, 6)
    End Sub

    <Fact>
    Public Sub PointAtDistanceIsLabelledWithTheLinesValueOfTheLabelField()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 30, 10), "NAME", "road")
        AppContext.AppSession.textLayer.Text = "Lines"
        AppContext.AppSession.textDistance.Text = "NAME"
        Dim tool As New CytaRen.ETGraphicPointAtDistance()
        host.HandOver(tool)
        Host.Answer(Of InputDialog)(Sub(f)
                                        f.InputTextBox.Text = "5"
                                        f.OkButton.PerformClick()
                                    End Sub)
        tool.OnMouseDown(1, 0, Host.Px(20), Host.Py(10))
        Assert.Equal({"road"}, Graphics().Select(Function(g) ElementName(g)).ToArray())
    End Sub

    <Fact>
    Public Sub PointAtADistanceBeyondTheLinesEndIsRefused()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 30, 10))
        AppContext.AppSession.textLayer.Text = "Lines"
        AppContext.AppSession.textDistance.Text = ""
        Dim tool As New CytaRen.ETGraphicPointAtDistance()
        host.HandOver(tool)
        Host.Answer(Of InputDialog)(Sub(f)
                                        f.InputTextBox.Text = "25"
                                        f.OkButton.PerformClick()
                                    End Sub)
        Dim shown = MessageBoxes.Watch()
        tool.OnMouseDown(1, 0, Host.Px(20), Host.Py(10))
        Assert.Equal(1, shown())
        Assert.Empty(Graphics())
    End Sub

    <Fact>
    Public Sub RandomPointsFallInsideThePolygon()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 30, 30, 10, 10, 10))
        ' A polygon without area gets no points.
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(20, 20, 25, 20, 30, 20, 20, 20))
        AppContext.AppSession.ET_ListeLayers.Text = "Polygons"
        AppContext.AppSession.ET_ListeTypeField.Text = ""
        Dim tool As New CytaRen.ETRandomPntInPgGraphic()
        host.HandOver(tool)
        Host.AnswerNumber("5")
        tool.OnClick()
        Drag(tool, 1, 5, 35, 35, 5)
        Assert.Equal(5, Graphics().Count)
        For Each g As IElement In Graphics()
            Dim p As IPoint = CType(g.Geometry, IPoint)
            Assert.True(p.X >= 10 AndAlso p.Y >= 10 AndAlso p.X + p.Y <= 40, p.X & ", " & p.Y)
        Next
    End Sub

    <Fact>
    Public Sub RandomPointsFallOnTheLine()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 30, 10, 30, 30))
        AppContext.AppSession.txtLayerName.Text = "Lines"
        AppContext.AppSession.txtDiscriminator.Text = ""
        Dim tool As New CytaRen.ETRandomPntOnPlGraphics()
        host.HandOver(tool)
        Host.AnswerNumber("4")
        tool.OnClick()
        Drag(tool, 1, 5, 35, 35, 5)
        Assert.Equal(4, Graphics().Count)
        For Each g As IElement In Graphics()
            Dim p As IPoint = CType(g.Geometry, IPoint)
            Dim onFirstLeg As Boolean = Math.Abs(p.Y - 10) < 0.000001 AndAlso p.X >= 10 AndAlso p.X <= 30
            Dim onSecondLeg As Boolean = Math.Abs(p.X - 30) < 0.000001 AndAlso p.Y >= 10 AndAlso p.Y <= 30
            Assert.True(onFirstLeg OrElse onSecondLeg, p.X & ", " & p.Y)
        Next
    End Sub

    <Fact>
    Public Sub RandomPointsOnTheLineKeepTheCountWhenTheAnswerRoundsToNone()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 30, 10))
        AppContext.AppSession.txtLayerName.Text = "Lines"
        AppContext.AppSession.txtDiscriminator.Text = ""
        Dim tool As New CytaRen.ETRandomPntOnPlGraphics()
        host.HandOver(tool)
        Host.AnswerNumber("3")
        tool.OnClick()
        Host.AnswerNumber("0.4")
        Dim shown = MessageBoxes.Watch()
        tool.OnClick()
        Assert.Equal(1, shown())
        Drag(tool, 1, 5, 35, 35, 5)
        Assert.Equal(3, Graphics().Count)
    End Sub

    <Fact>
    Public Sub EachVertexBecomesAPointGraphic()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10, 20, 20), "NAME", "v")
        AppContext.AppSession.Txt_LayerName.Text = "Lines"
        AppContext.AppSession.Cmb_VertexFieldID.Text = "NAME"
        Dim tool As New CytaRen.ETVerticesToGraphics()
        host.HandOver(tool)
        Drag(tool, 1, 5, 25, 25, 5)
        Assert.Equal(3, Graphics().Count)
        Assert.All(Graphics(), Sub(g) Assert.Equal("v", ElementName(g)))
        Assert.Equal({10.0, 20.0, 20.0}, Graphics().Select(Function(g) CType(g.Geometry, IPoint).X).OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub VerticesToGraphicsFindsTheLayerNamedWithSpacesRoundAsItsEnabledStateDoes()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10), "NAME", "v")
        AppContext.AppSession.Txt_LayerName.Text = " Lines "
        AppContext.AppSession.Cmb_VertexFieldID.Text = "NAME"
        Dim tool As New CytaRen.ETVerticesToGraphics()
        host.HandOver(tool)
        Assert.True(tool.Enabled)
        Drag(tool, 1, 5, 25, 25, 5)
        Assert.Equal(2, Graphics().Count)
    End Sub

    <Fact>
    Public Sub RenameGivesTheSelectedGraphicsTheTypedName()
        Dim chosen As IElement = AddGraphic(New PolygonElementClass(), Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 10, 10), "a", True)
        Dim other As IElement = AddGraphic(New LineElementClass(), Host.Shape(Of Polyline)(30, 10, 40, 10), "b", False)
        Dim command As New CytaRen.ETRenameGraphicsCommand()
        host.HandOver(command)
        Host.Answer(Of ModalInputForm)(Sub(f)
                                           f.InputTextBox.Text = "parcel"
                                           f.OkButton.PerformClick()
                                       End Sub)
        command.OnClick()
        Assert.Equal("parcel", ElementName(chosen))
        Assert.Equal("b", ElementName(other))
    End Sub

    <Fact>
    Public Sub GraphicsDialogSelectsGroupsAndDeletesTheGraphicsOfTheChosenNameAndKind()
        Dim kept As IElement = AddGraphic(New PolygonElementClass(), Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 10, 10), "a", True)
        Dim lines As IElement() = {AddGraphic(New LineElementClass(), Host.Shape(Of Polyline)(30, 10, 40, 10), "b", False),
                                   AddGraphic(New LineElementClass(), Host.Shape(Of Polyline)(30, 20, 40, 20), "b", False)}
        AddGraphic(New PolygonElementClass(), Host.Shape(Of Polygon)(50, 10, 50, 20, 60, 20, 50, 10), "b", False)
        Dim command As New CytaRen.ETSelGraphicsCommand()
        host.HandOver(command)
        command.OnClick()
        Dim dialog As ElementGroupingForm = Application.OpenForms.OfType(Of ElementGroupingForm)().Single()
        Try
            Assert.Equal({"a", "b"}, dialog.NamesComboBox.Items.Cast(Of String)().ToArray())
            Assert.Equal(2, dialog.TypesComboBox.Items.Count)
            Assert.Equal("1", dialog.SelectedLabel.Text)
            dialog.NamesComboBox.SelectedItem = "b"
            dialog.TypesComboBox.SelectedItem = esriGeometryType.esriGeometryPolyline.ToString()
            dialog.SelectButton.PerformClick()
            Assert.Equal("2", dialog.SelectedLabel.Text)
            Assert.All(lines, Sub(g) Assert.True(host.Map.ElementSelected(g)))
            dialog.GroupElementsButton.PerformClick()
            Dim group As IGroupElement = Graphics().OfType(Of IGroupElement)().Single()
            Assert.Equal(lines, {group.Element(0), group.Element(1)})
            Assert.Equal(3, Graphics().Count)
            dialog.DeleteButton.PerformClick()
            Assert.Equal(2, Graphics().Count)
            Assert.Contains(kept, Graphics())
            Assert.Equal("0", dialog.SelectedLabel.Text)
            dialog.CloseButton.PerformClick()
            Assert.False(dialog.Visible)
        Finally
            dialog.Close()
        End Try
    End Sub

    <Fact>
    Public Sub GraphicsToShapesDialogCountsTheGraphicsAndOffersThePolygonLayersOptions()
        AddGraphic(New PolygonElementClass(), Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 10, 10), "", True)
        AddGraphic(New PolygonElementClass(), Host.Shape(Of Polygon)(30, 10, 30, 20, 40, 20, 30, 10), "", False)
        AddGraphic(New LineElementClass(), Host.Shape(Of Polyline)(30, 10, 40, 10), "", True)
        AddGraphic(New MarkerElementClass(), Host.Pt(50, 50), "", False)
        host.StartEditing(host.PolygonLayer)
        Dim command As New CytaRen.ETGraphicsToShapes()
        host.HandOver(command)
        Dim shown As PolygonOptionsForm = Nothing
        Dim counts As String = Nothing
        Host.Answer(Of PolygonOptionsForm)(Sub(f)
                                               shown = f
                                               counts = String.Join(" ", f.PgAllLabel.Text, f.PlAllLabel.Text, f.PntAllLabel.Text, f.PgSelLabel.Text, f.PlSelLabel.Text, f.PntSelLabel.Text)
                                               f.Close()
                                           End Sub)
        command.OnClick()
        Assert.Equal("2 1 1 1 1 0", counts)
        Assert.Equal("Polygons", shown.LayerLabel.Text)
        ' A polygon layer takes graphic polygons and lines, not points.
        Assert.False(shown.PointsGroup.Enabled)
        Assert.True(shown.AddPriorityCombo.Enabled)
        Assert.False(shown.PolygonActionCombo.Enabled)
    End Sub

    <Fact>
    Public Sub GraphicsToShapesConvertStoresThePolygonAndClosedLineGraphicsAsPolygonsAndDeletesThem()
        AddGraphic(New PolygonElementClass(), Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10), "", False)
        AddGraphic(New LineElementClass(), Host.Shape(Of Polyline)(30, 10, 40, 10, 40, 20, 30, 10), "", False)
        host.StartEditing(host.PolygonLayer)
        Dim command As New CytaRen.ETGraphicsToShapes()
        host.HandOver(command)
        ' The kinds are told apart by hidden (empty) names, so each group's pass takes every graphic;
        ' with Delete ticked the first pass removes what it stored and the next finds nothing.
        Host.Answer(Of PolygonOptionsForm)(Sub(f)
                                               f.DeleteCheckBox.Checked = True
                                               f.ConvertButton.PerformClick()
                                           End Sub)
        command.OnClick()
        Dim shapes As List(Of IFeature) = Host.Features(host.Polygons)
        Assert.All(shapes, Sub(f) Assert.Equal(esriGeometryType.esriGeometryPolygon, f.Shape.GeometryType))
        Assert.Equal({50.0, 100.0}, shapes.Select(Function(f) Math.Round(Math.Abs(CType(f.Shape, IArea).Area), 6)).OrderBy(Function(a) a).ToArray())
        Assert.Empty(Graphics())
        Assert.Equal(1, host.Editor.Operations.Count)
    End Sub

    <Fact>
    Public Sub CopyAttributesLoadsTheClickedSourceValuesAndPastesThemOnTheClickedTarget()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10), "NAME", "park")
        Dim target As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 10, 50, 10), "NAME", "road")
        Dim tool = host.Ready(New CytaRen.ETCopyAttributes(), host.LineLayer)
        Dim form As AttributeEditorForm = AppContext.ModuleHost
        Try
            ' The form lists the map's feature layers and, once both are chosen, the target's fields.
            Assert.Equal({"Points", "Lines", "Polygons"}, form._cmbSource.Items.Cast(Of String)().ToArray())
            form._cmbSource.SelectedItem = "Polygons"
            form._cmbTarget.SelectedItem = "Lines"
            Dim row As DataGridViewRow = form._pFlexGridAtt.Rows.Cast(Of DataGridViewRow)().Single()
            Assert.Equal({"NAME", "NAME"}, {row.Cells(0).Value, row.Cells(1).Value})
            row.Cells(2).Value = True
            tool.OnMouseDown(2, 0, Host.Px(15), Host.Py(15))
            Assert.Equal("park", form._pFlexGridAtt.Rows(0).Cells(3).Value)
            tool.OnMouseDown(1, 0, Host.Px(40), Host.Py(10))
            Assert.Equal("park", host.Lines.GetFeature(target).Value(host.Lines.FindField("NAME")))
            Assert.Equal(1, host.Editor.Operations.Count)
        Finally
            form.Close()
            AppContext.ModuleHost = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub CopyFromLayerAddsTheSelectedFeaturesOfTheChosenSourceToTheTarget()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10), "NAME", "park")
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 20, 40, 20, 40, 10, 30, 10), "NAME", "lake")
        CType(host.PolygonLayer, IFeatureSelection).SelectionSet.Add(1)
        host.StartEditing(host.LineLayer)
        Dim command As New CytaRen.ETCopyFromLayerCommand()
        host.HandOver(command)
        Host.Restoring({"Source_Layer"},
                       Sub()
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Polygons"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           command.OnClick()
                           Assert.Equal("Polygons", SettingsAccess.Settings.Source_Layer)
                       End Sub)
        Assert.Equal({"park"}, host.Names(host.Lines))
        Assert.Equal(40, CType(host.Lines.GetFeature(1).Shape, IPolyline).Length, 6)
    End Sub

    <Fact>
    Public Sub SelectAndCopyCopiesTheSourceFeaturesInTheBoxChosenWithTheSKey()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 20, 20, 20, 20, 10, 10, 10), "NAME", "park")
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(60, 10, 60, 20, 70, 20, 70, 10, 60, 10), "NAME", "lake")
        host.StartEditing(host.LineLayer)
        Dim tool As New CytaRen.ETSelectAndCopy()
        host.HandOver(tool)
        Host.Restoring({"Source_Layer"},
                       Sub()
                           tool.OnClick()
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Polygons"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           tool.OnKeyUp(Asc("S"), 0)
                           Assert.Equal("Polygons", SettingsAccess.Settings.Source_Layer)
                           Drag(tool, 1, 5, 25, 25, 5)
                       End Sub)
        Assert.Equal({"park"}, host.Names(host.Lines))
        Assert.Equal(40, CType(host.Lines.GetFeature(1).Shape, IPolyline).Length, 6)
    End Sub

    ''' <summary>Drags the tool from map point (x1, y1) to (x2, y2) as the mouse moves.</summary>
    Private Shared Sub MouseDrag(tool As BaseTool, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
        tool.OnMouseMove(0, 0, Host.Px(x1), Host.Py(y1))
        tool.OnMouseDown(1, 0, Host.Px(x1), Host.Py(y1))
        tool.OnMouseMove(1, 0, Host.Px(x2), Host.Py(y2))
        tool.OnMouseUp(1, 0, Host.Px(x2), Host.Py(y2))
    End Sub

    <Fact>
    Public Sub CopyShapesAddsACopyOfTheSelectionDisplacedByTheDrag()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10), "NAME", "road")
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 30, 20, 30), "NAME", "lane")
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(1)
        Dim tool = host.Ready(New CytaRen.ETCopyShapes(), host.LineLayer)
        MouseDrag(tool, 15, 10, 25, 15)
        Assert.Equal({"lane", "road", "road"}, host.Names(host.Lines))
        Assert.Equal(10, CType(host.Lines.GetFeature(1).Shape, IPolyline).FromPoint.X, 6)
        Dim copy As IPolyline = CType(host.Lines.GetFeature(3).Shape, IPolyline)
        Assert.Equal(20, copy.FromPoint.X, 6)
        Assert.Equal(15, copy.FromPoint.Y, 6)
    End Sub

    <Fact>
    Public Sub MoveShapesMovesTheSelectionByTheDrag()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10), "NAME", "road")
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 30, 20, 30), "NAME", "lane")
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(1)
        Dim tool = host.Ready(New CytaRen.ETMoveShapes(), host.LineLayer)
        MouseDrag(tool, 15, 10, 25, 15)
        Assert.Equal(2, host.Lines.FeatureCount(Nothing))
        Dim moved As IPolyline = CType(host.Lines.GetFeature(1).Shape, IPolyline)
        Assert.Equal(20, moved.FromPoint.X, 6)
        Assert.Equal(15, moved.FromPoint.Y, 6)
        Assert.Equal(30, CType(host.Lines.GetFeature(2).Shape, IPolyline).FromPoint.Y, 6)
    End Sub

    <Fact>
    Public Sub RectangularArrayCopiesTheSelectedFeatureIntoEachCellOfTheGrid()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 15, 20, 15, 20, 10, 10, 10), "NAME", "lot")
        CType(host.PolygonLayer, IFeatureSelection).SelectionSet.Add(1)
        host.StartEditing(host.PolygonLayer)
        Dim command As New CytaRen.ETRectangularArray()
        host.HandOver(command)
        Dim offsets As String = Nothing
        Host.Answer(Of GridSizeDialog)(Sub(f)
                                           offsets = f.TxtRowOffset.Text & " " & f.TxtColOffset.Text
                                           f.TxtRows.Text = "2"
                                           f.TxtCols.Text = "3"
                                           f.CmdOK.PerformClick()
                                       End Sub)
        command.OnClick()
        ' The offsets offered are the feature's height and width.
        Assert.Equal("5 10", offsets)
        Assert.Equal(6, host.Polygons.FeatureCount(Nothing))
        Dim corners As New List(Of String)
        For oid As Integer = 1 To 6
            Dim box As IEnvelope = host.Polygons.GetFeature(oid).Shape.Envelope
            corners.Add(box.XMin & "," & box.YMin)
        Next
        corners.Sort()
        Assert.Equal({"10,10", "10,15", "20,10", "20,15", "30,10", "30,15"}, corners.ToArray())
        Assert.All(host.Names(host.Polygons), Sub(n) Assert.Equal("lot", n))
    End Sub

    <Fact>
    Public Sub PasteOutsideAnEditSessionIsStoredAndTheTextNullClearsAField()
        Dim target As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(30, 10, 50, 10), "NAME", "road")
        Dim tool As New CytaRen.ETCopyAttributes()
        host.HandOver(tool)
        tool.OnClick()
        Dim form As AttributeEditorForm = AppContext.ModuleHost
        Try
            form._cmbSource.Text = "Polygons"
            form._cmbTarget.Text = "Lines"
            form._pFlexGridAtt.Rows(0).Cells(2).Value = True
            form._pFlexGridAtt.Rows(0).Cells(3).Value = "null"
            tool.OnMouseDown(1, 0, Host.Px(40), Host.Py(10))
            Assert.True(IsDBNull(host.Lines.GetFeature(target).Value(host.Lines.FindField("NAME"))))
            Assert.Equal(0, host.Editor.Operations.Count)
        Finally
            form.Close()
            AppContext.ModuleHost = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub CopyFromLayerRefusesTheTargetAsItsOwnSource()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 10, 20, 10), "NAME", "road")
        CType(host.LineLayer, IFeatureSelection).SelectionSet.Add(1)
        host.StartEditing(host.LineLayer)
        Dim command As New CytaRen.ETCopyFromLayerCommand()
        host.HandOver(command)
        Host.Restoring({"Source_Layer"},
                       Sub()
                           Host.Answer(Of ComboPromptWithFlagsForm)(Sub(f)
                                                                        f.ChoiceCombo.Text = "Lines"
                                                                        f.OkButton.PerformClick()
                                                                    End Sub)
                           Dim shown = MessageBoxes.Watch()
                           command.OnClick()
                           Assert.Equal(1, shown())
                       End Sub)
        Assert.Equal(1, host.Lines.FeatureCount(Nothing))
        Assert.Equal(0, host.Editor.Operations.Count)
    End Sub

    <Fact>
    Public Sub RectangularArrayNeedsExactlyOneSelectedFeature()
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 15, 20, 15, 20, 10, 10, 10))
        host.Polygons.AddFeature(Host.Shape(Of Polygon)(30, 10, 30, 15, 40, 15, 40, 10, 30, 10))
        CType(host.PolygonLayer, IFeatureSelection).SelectionSet.Add(1)
        CType(host.PolygonLayer, IFeatureSelection).SelectionSet.Add(2)
        host.StartEditing(host.PolygonLayer)
        Dim command As New CytaRen.ETRectangularArray()
        host.HandOver(command)
        Dim shown = MessageBoxes.Watch()
        command.OnClick()
        Assert.Equal(1, shown())
        Assert.Equal(2, host.Polygons.FeatureCount(Nothing))
    End Sub

    ''' <summary>
    ''' The copy commands follow the editor as their handlers compute it: on once editing has started and a
    ''' feature of the target is selected; clearing the selection turns off copy shapes, which needs one, while
    ''' the others only ask for an editable target, so stopping the session turns off those that answer it.
    ''' </summary>
    <Fact>
    Public Sub CopyCommandsTurnEnabledWithTheEditSessionAndTheSelection()
        Dim oid As Integer = host.Polygons.AddFeature(Host.Shape(Of Polygon)(10, 10, 10, 15, 20, 15, 20, 10, 10, 10))
        Dim copyShapes As New CytaRen.ETCopyShapes(), array As New CytaRen.ETRectangularArray()
        Dim selectAndCopy As New CytaRen.ETSelectAndCopy(), fromLayer As New CytaRen.ETCopyFromLayerCommand()
        Dim commands As BaseCommand() = {copyShapes, array, selectAndCopy, fromLayer}
        For Each command As BaseCommand In commands
            host.HandOver(command)
        Next
        Assert.All(commands, Sub(c) Assert.False(c.Enabled))
        host.StartEditing(host.PolygonLayer)
        Dim selection As IFeatureSelection = host.PolygonLayer
        selection.SelectionSet.Add(oid)
        selection.SelectionChanged()
        Assert.All(commands, Sub(c) Assert.True(c.Enabled))
        host.Map.ClearSelection()
        Assert.Equal({False, True, True, True}, commands.Select(Function(c) c.Enabled))
        host.Editor.StopEditing(True)
        Assert.False(array.Enabled)
        Assert.False(selectAndCopy.Enabled)
    End Sub
End Class
