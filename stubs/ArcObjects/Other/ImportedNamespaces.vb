' Part of the stand-in for ArcObjects, written for this project; not ESRI's code. The project's files import
' these ArcObjects namespaces but use none of their types; each holds one internal marker so that the
' namespace exists and the Imports lines compile without warnings. ESRI.ArcGIS.System (imported by one
' file) is left out on purpose: inside ESRI.ArcGIS.* it would hide the .NET System namespace.
Option Strict Off

Namespace ESRI.ArcGIS.Analyst3D
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto.Extension
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.Catalog
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.CatalogUI
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.Controls
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.DisplayUI
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.GeoDatabaseDistributed
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.GeoDatabaseExtensions
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geoprocessing
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace

Namespace ESRI.ArcGIS.Geoprocessor
    Friend NotInheritable Class NamespaceMarker
    End Class
End Namespace
