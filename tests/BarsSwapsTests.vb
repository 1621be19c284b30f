Imports System.Reflection
Imports System.Runtime.InteropServices
Imports CogoTools
Imports ESRI.ArcGIS.Framework

''' <summary>
''' The swap commands (on their command bar they delete a set of tools, add one next to an anchor and make it the
''' current tool), the hosted name combo and the settings panel.
''' </summary>
Public Class BarsSwapsTests
    Private ReadOnly host As New Host()

    ''' <summary>Tools of other products that the swap commands place, as the host has them registered.</summary>
    <ProgId("Zendevan_s_polygon")> Private Class ZendevanPolygonTool
    End Class

    <ProgId("ETEditorTools_CreateBuild.ET_StraightSegSpline")> Private Class StraightSegSplineTool
    End Class

    <ProgId("ETEditorTools_CreateBuild.SelectBox")> Private Class SelectBoxTool
    End Class

    ''' <summary>Registers a command bar by name, holding items known by name only.</summary>
    Private Function Bar(name As String, ParamArray items As String()) As CommandBar
        Dim created As CommandBar = host.App.MxDocument.Bars.Create(name)
        For Each item As String In items
            created.InsertItem(New CommandItem(item, Nothing))
        Next
        Return created
    End Function

    ''' <summary>The item at index: it starts a group and is the current tool.</summary>
    Private Sub AssertPlacedAndCurrent(onBar As CommandBar, index As Integer)
        Assert.True(onBar.Items(index).Group)
        Assert.Same(onBar.Items(index), host.App.CurrentTool)
    End Sub

    <Fact>
    Public Sub ASwapCommandWhoseBarIsNamedByAHiddenStringChangesNothing()
        Dim sketch = Bar("Sketch", "CytaRen.ETDrawPolygon", "CytaRen.ETDrawCircle")
        Assert.Equal(0, host.Click(New CytaRen.s_circle()))
        Assert.Equal({"CytaRen.ETDrawPolygon", "CytaRen.ETDrawCircle"}, sketch.Items.Select(Function(i) i.Name))
        Assert.Null(host.App.CurrentTool)
    End Sub

    <Fact>
    Public Sub ZendevanDrawCommandReplacesTheOtherDrawToolsBeforeTheMarkerMenu()
        Dim edit = Bar("Zendevan.Menu.Edit", "Zendevan_Open", "Zendevan_s_polyline", "Zendevan_HagmarkerMenu", "Zendevan_DatadexPanels")
        Assert.Equal(0, host.Click(New CytaRen.s_polygon()))
        Assert.Equal({"Zendevan_Open", "Zendevan_s_polygon", "Zendevan_HagmarkerMenu"}, edit.Items.Select(Function(i) i.Name))
        AssertPlacedAndCurrent(edit, 1)
    End Sub

    <Fact>
    Public Sub SplitCommandPlacesItsEditorToolBeforeTheSplitVertexTool()
        Dim editor = Bar("ETEditorToolBar", "ETEditorTools_CreateBuild.ET_ExtendLineX", "ETEditorTools_CreateBuild.splitVertex", "ETEditorTools_CreateBuild.ET_SplitArrow")
        Assert.Equal(0, host.Click(New CytaRen.splitMiddle()))
        Assert.Equal({"ETEditorTools_CreateBuild.ET_StraightSegSpline", "ETEditorTools_CreateBuild.splitVertex"}, editor.Items.Select(Function(i) i.Name))
        AssertPlacedAndCurrent(editor, 0)
    End Sub

    <Fact>
    Public Sub CustomMenuCommandPlacesItsToolBeforeTheSelectionFeedback()
        Dim custom = Bar("ETEditorTools_CreateBuild.CustomMenu", "ETEditorTools_CreateBuild.SelectCircle", "ETEditorTools_CreateBuild.HorizonalSelectionFeedback")
        Assert.Equal(0, host.Click(New CytaRen.selBox()))
        Assert.Equal({"ETEditorTools_CreateBuild.SelectBox", "ETEditorTools_CreateBuild.HorizonalSelectionFeedback"}, custom.Items.Select(Function(i) i.Name))
        AssertPlacedAndCurrent(custom, 0)
    End Sub

    <Fact>
    Public Sub OffsetCommandPutsItselfBeforeTheOffsetMenuInPlaceOfTheLastOne()
        Dim cross = host.App.MxDocument.Bars.Create("中山市横断面")
        cross.Add("CytaRen.offDouble")
        cross.Add("CytaRen.OffMenu")
        Assert.Equal(0, host.Click(New CytaRen.offSingle()))
        Assert.Equal({"CytaRen.OffSingle", "CytaRen.OffMenu"}, cross.Items.Select(Function(i) i.Name))
        Assert.IsType(Of CytaRen.offSingle)(cross.Items(0).Command)
        AssertPlacedAndCurrent(cross, 0)
        ' The menu keeps the three offset commands it offers.
        Assert.Equal(3, CType(cross.Items(1), CommandBar).Count)
    End Sub

    <Fact>
    Public Sub ASwapWhoseAnchorIsGoneReportsItAndPlacesNothing()
        Dim editor = Bar("ETEditorToolBar", "ETEditorTools_CreateBuild.ET_ExtendLineX", "ETEditorTools_CreateBuild.ET_Other")
        Assert.Equal(1, host.Click(New CytaRen.splitMiddle()))
        Assert.Equal({"ETEditorTools_CreateBuild.ET_Other"}, editor.Items.Select(Function(i) i.Name))
        Assert.Null(host.App.CurrentTool)
    End Sub

    <Fact>
    Public Sub NameComboOnItsToolbarGivesTheHostTheSessionNameCombo()
        Dim toolbar = host.App.MxDocument.Bars.AddBar(New CytaRen.ETGRToolbar())
        Dim combo = CType(toolbar.Find("CytaRen.ETGRNameCombo").Command, ESRI.ArcGIS.SystemUI.IToolControl)
        Assert.Same(AppContext.AppSession.ETG_cbGRName, Control.FromHandle(New IntPtr(combo.hWnd)))
    End Sub

    <Fact>
    Public Sub SettingsPanelOpensTheSettingsOnTheSavedTabAndIsNotHostedWhileTheCheckRefuses()
        Assert.Equal(0, New CytaRen.ETOpenSettingsDialog().hWnd)
        Dim shownTab As Integer = -1
        Host.Restoring({"CurTab"},
                       Sub()
                           SettingsAccess.Settings.CurTab = 2
                           Host.Answer(Of SettingsForm)(Sub(f)
                                                            shownTab = f.TabSettings.SelectedIndex
                                                            f.CmdCancel.PerformClick()
                                                        End Sub)
                           Dim runPanel As Control = AppContext.CommandForm.ToolPanel.Controls(0)
                           GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(runPanel, {EventArgs.Empty})
                           Assert.Equal(2, shownTab)
                       End Sub)
    End Sub
End Class
