' Holds ArcMap application and document references supplied by the caller through write-only
' properties. The form's own code can read the private fields, but callers cannot read them back.
Namespace CogoTools
Partial Friend Class LayerNameForm
    Inherits System.Windows.Forms.Form
    Private pApp As ESRI.ArcGIS.Framework.IApplication
    Private pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument

    Public WriteOnly Property MxDocument() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Set(ByVal value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            pMxDoc = value
        End Set
    End Property

    Public WriteOnly Property Application() As ESRI.ArcGIS.Framework.IApplication
        Set(ByVal value As ESRI.ArcGIS.Framework.IApplication)
            pApp = value
        End Set
    End Property
End Class
End Namespace
