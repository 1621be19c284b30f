Imports System.Reflection
Imports CogoTools
Imports ESRI.ArcGIS.Carto

''' <summary>The settings dialog and the hosted layer combo.</summary>
Public Class FormsTests
    Private ReadOnly host As New Host()

    <Fact>
    Public Sub SettingsDialogSavesAChangedValueForTheNextStart()
        Dim before As Integer = SettingsAccess.Settings.MaxNodes
        Host.Restoring({"MaxNodes"},
                       Sub()
                           Host.Answer(Of SettingsForm)(Sub(f)
                                                            f.TxtMaxNodes.Text = CStr(before + 7)
                                                            f.CmdOK.PerformClick()
                                                        End Sub)
                           Call New CytaRen.ETOpenSettingsAlternative().OnClick()
                           Assert.Equal(before + 7, SettingsAccess.Settings.MaxNodes)
                           ' The next start reads the file: the changed value, and the default of a setting never changed.
                           SettingsAccess.Settings.Reload()
                           Assert.Equal(before + 7, SettingsAccess.Settings.MaxNodes)
                           Assert.Equal("Center", SettingsAccess.Settings.rectInsertion)
                       End Sub)
    End Sub

    <Fact>
    Public Sub LayerComboListsTheMapsLayersAndFollowsTheMap()
        Dim combo As New CytaRen.ETGRLayerCombo()
        host.HandOver(combo)
        ' What OnCreate does after the licence check: fill the list and hook the map's events.
        For Each stepName As String In {"getLayerName", "setHooks"}
            combo.GetType().GetMethod(stepName, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(combo, Nothing)
        Next
        Dim listed = Function() AppContext.AppSession.cob.Items.Cast(Of Object)().Select(Function(i) CStr(i)).ToArray()
        Assert.Equal({"Points", "Lines", "Polygons"}, listed())
        host.Map.AddLayer(New FeatureLayer(host.Points, "More points"))
        Assert.Contains("More points", listed())
    End Sub
End Class
