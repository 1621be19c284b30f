Imports CogoTools
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>Rules of the modules that the tools rest on, through the modules' own functions.</summary>
Public Class ModuleTests
    Private ReadOnly host As New Host()

    Public Sub New()
        AppContext.MxApplication = host.App
    End Sub

    ''' <summary>Chamfers the corner at (10, 10) by 2, on the cursor the chamfer tools search there.</summary>
    Private Function Chamfer() As Boolean
        Dim box As IEnvelope = Host.Pt(10, 10).Envelope
        box.Expand(0.5, 0.5, False)
        Dim cursor As IFeatureCursor = LayerUtilities.ET_SearchByGeometry(box, host.Lines, host.Map.SpatialReference, "", "")
        Return ChamferTools.ET_ChamferSingleRun(cursor, host.Lines, cursor.NextFeature(), Host.Pt(10, 10), New InvalidArea(), 2, False, host.App)
    End Function

    <Fact>
    Public Sub ChamferCutsARightAngleCornerAtTheSetSize()
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 20, 10, 10, 20, 10))
        Assert.True(Chamfer())
        Dim corner As IPointCollection = CType(host.Lines.GetFeature(oid).Shape, IPointCollection)
        Assert.Equal(4, corner.PointCount)
        Assert.Equal(12, corner.Point(1).Y, 6)
        Assert.Equal(12, corner.Point(2).X, 6)
        Assert.Equal(16 + 2 * Math.Sqrt(2), CType(corner, IPolyline).Length, 6)
    End Sub

    <Fact>
    Public Sub RegularLicenceRefusesToEditAClassOf100Features()
        For i As Integer = 1 To 99
            host.Lines.AddFeature(Host.Shape(Of Polyline)(50, i, 60, i))
        Next
        Dim oid As Integer = host.Lines.AddFeature(Host.Shape(Of Polyline)(10, 20, 10, 10, 20, 10))
        Dim shown = MessageBoxes.Watch()
        Assert.False(Chamfer())
        Assert.Equal(1, shown())
        Assert.Equal(3, CType(host.Lines.GetFeature(oid).Shape, IPointCollection).PointCount)
    End Sub

    <Fact>
    Public Sub SplittingALineInTwoKeepsItsLengthAndAttributes()
        host.Lines.AddFeature(Host.Shape(Of Polyline)(0, 0, 10, 0), "NAME", "road")
        Dim cursor As IFeatureCursor = host.Lines.Search(Nothing, False)
        Dim sr As ISpatialReference = host.Map.SpatialReference
        Assert.True(PolylineSplitter.ET_SplitInPoint2(host.LineLayer, cursor, Host.Pt(4, 0), New InvalidArea(), StringTable.GetString(15527), 0.001, sr, sr, Nothing, host.App, False, 4))
        Dim lengths As New List(Of Double)
        Dim all As IFeatureCursor = host.Lines.Search(Nothing, False)
        Dim piece As IFeature = all.NextFeature()
        While piece IsNot Nothing
            lengths.Add(CType(piece.Shape, IPolyline).Length)
            Assert.Equal("road", piece.Value(piece.Fields.FindField("NAME")))
            piece = all.NextFeature()
        End While
        lengths.Sort()
        Assert.Equal(2, lengths.Count)
        Assert.Equal(4, lengths(0), 6)
        Assert.Equal(6, lengths(1), 6)
    End Sub

    <Fact>
    Public Sub ReorderingByTheLongestSegmentKeepsEveryRing()
        Dim rings As IGeometryCollection = Host.Shape(Of Polygon)(0, 0, 0, 10, 20, 10, 20, 0, 0, 0)
        rings.AddGeometry(CType(Host.Shape(Of Polygon)(40, 0, 40, 10, 50, 10, 50, 0, 40, 0), IGeometryCollection).Geometry(0))
        Dim result As IPolygon = ChamferTools.ET_ReorderSegmentsLongest(CType(rings, IPolygon))
        Assert.Equal(2, CType(result, IGeometryCollection).GeometryCount)
        Assert.Equal(300, CType(result, IArea).Area, 6)
    End Sub

    <Fact>
    Public Sub OnlyAPointInAnInnerRingIsInAHole()
        Dim rings As IGeometryCollection = Host.Shape(Of Polygon)(0, 0, 0, 30, 30, 30, 30, 0, 0, 0)
        rings.AddGeometry(CType(Host.Shape(Of Polygon)(10, 10, 20, 10, 20, 20, 10, 20, 10, 10), IGeometryCollection).Geometry(0))
        Assert.False(GeometryTools.ET_PointInHole(Host.Pt(5, 5), CType(rings, IPolygon2)))
        Assert.True(GeometryTools.ET_PointInHole(Host.Pt(15, 15), CType(rings, IPolygon2)))
    End Sub

    <Fact>
    Public Sub MsAreInterpolatedAlongEachPathOnItsOwn()
        Dim line As New Polyline()
        CType(line, IMAware).MAware = True
        For Each path In {({0.0, 0, 10, 0, 20, 0}), ({0.0, 10, 10, 10, 20, 10})}
            Dim part As IPointCollection = New ESRI.ArcGIS.Geometry.Path()
            For i As Integer = 0 To 4 Step 2
                Dim p = Host.Pt(path(i), path(i + 1))
                p.M = If(i = 4, 100, 0)
                part.AddPoint(p)
            Next
            CType(line, IGeometryCollection).AddGeometry(CType(part, IGeometry))
        Next
        Dim result As IGeometryCollection = CType(GeometryTools.ET_InterpolateMs(line), IGeometryCollection)
        Assert.Equal(50, CType(result.Geometry(1), IPointCollection).Point(1).M, 6)
    End Sub

    <Fact>
    Public Sub FlashingAPointRepaintsAroundItsMarker()
        GraphicsDrawing.ETFlashGeometry(host.Map.Display, Host.Pt(50, 50), 1)
        Assert.True(host.Map.Display.LastInvalidated.Width > 0)
    End Sub

    <Fact>
    Public Sub CommandsRegisterUnderTheirClassKey()
        For Each commandType As Type In {GetType(CytaRen.ETRemoveDupPolylines), GetType(CytaRen.ETFilletSingle), GetType(CytaRen.s_polyline), GetType(CytaRen.s_polygon),
                             GetType(CytaRen.s_rectangle), GetType(CytaRen.ETOpenSettingsAlternative), GetType(CytaRen.ETOffsetSingle)}
            commandType.GetMethod("RegisterFunction").Invoke(Nothing, {commandType})
            Assert.True(ESRI.ArcGIS.ADF.CATIDs.CategoryRegistry.IsRegistered("MxCommands", "HKEY_CLASSES_ROOT\CLSID\{" & commandType.GUID.ToString() & "}"), commandType.Name)
        Next
    End Sub
End Class
