' Refreshes an already open attribute table window for the feature layer; the table window object
' is used only for the lookup, and nothing happens when none is found.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto

Namespace CogoTools
    Module TableWindowHelper

        Public Sub ET_RefreshTable(ByVal pFL As IFeatureLayer)
            Dim pTableWindow As ITableWindow = New TableWindowClass
            Dim pFoundWindow As ITableWindow = pTableWindow.FindViaFeatureLayer(pFL, False)
            If pFoundWindow IsNot Nothing Then
                pFoundWindow.Refresh()
            End If
        End Sub
    End Module
End Namespace
