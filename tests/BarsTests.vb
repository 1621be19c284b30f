Imports ESRI.ArcGIS.ADF.BaseClasses

''' <summary>The start: what a command, a toolbar and a menu give the host.</summary>
Public Class BarsTests

    <Fact>
    Public Sub OnCreateWithTheLicenceRefusedLeavesTheCommandDisabledAndStoresNoHook()
        Dim host As New Host()
        CogoTools.AppContext.MxApplication = Nothing
        Dim command As New CytaRen.s_circle()
        command.OnCreate(host.App)
        Assert.False(command.Enabled)
        Assert.Null(CogoTools.AppContext.MxApplication)
    End Sub

    <Fact>
    Public Sub AToolbarGivesItsItemsInOrderWithTheirGroups()
        Dim items = New CytaRen.ETGTMainToolbar().Items
        Assert.Equal(36, items.Count)
        Assert.Equal({"CytaRen.ETGTTestCmd", "CytaRen.ETGTHelpCmd", "ET_GeoTools110_B.ZoomInCmd1"}, items.Take(3).Select(Function(i) i.ProgId))
        Dim groupStarts = Enumerable.Range(0, items.Count).Where(Function(i) items(i).BeginGroup)
        Assert.Equal({2, 4, 8, 16, 18, 20, 22, 24, 25, 31}, groupStarts)
    End Sub

    <Fact>
    Public Sub AMenuGivesItsItemsInOrderWithTheirGroups()
        Dim items = New CytaRen.ETCommands().Items
        Assert.Equal(16, items.Count)
        Assert.Equal("esriArcMapUI.AddDataCommand", items(0).ProgId)
        Assert.Equal("esriArcMapUI.PrintCommand", items(15).ProgId)
        Assert.Equal({1, 3, 5, 15}, Enumerable.Range(0, items.Count).Where(Function(i) items(i).BeginGroup))
    End Sub

    <Fact>
    Public Sub TheHostCreatesTheMenuItemsThePlugInHoldsInOrder()
        Dim host As New Host()
        Dim bar = host.App.MxDocument.Bars.AddBar(New CytaRen.SplitMenu())
        Assert.Equal({"CytaRen.splitMiddle", "CytaRen.splitVertex", "CytaRen.splitPoint"}, bar.Items.Select(Function(i) i.Name))
        Assert.All(bar.Items, Sub(i) Assert.False(CType(i.Command, BaseCommand).Enabled))
    End Sub
End Class
