Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.System
Imports ESRI.ArcGIS.Carto
Imports ETGTCommon
Imports System.Management


Namespace CogoTools
Partial Friend Class SettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts as Nothing, so any use must check it has been assigned first.
    ''' </summary>
    Dim pTargetFClass As IFeatureClass = Nothing
    Dim pTargetRow As Integer
    Dim pTargetCol As Integer
    Dim iPolylineRows As Integer

End Class
End Namespace
