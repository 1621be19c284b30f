' Defines an ArcMap menu with eight items, each identified by a string taken from StringTable. It
' is registered in the command-bar category through a key built from a format string and the class
' GUID, and unregistered with the same key. The constructor populates the menu in display order.
' Caption returns an empty string and Name is read from StringTable.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
''' <summary>
''' These three GUID constants give COM the class, interface and events identity. Existing
''' registrations depend on them staying unchanged.
''' </summary>
<ComClass(SketchMenu.ClassId, SketchMenu.InterfaceId, SketchMenu.EventsId), _
 ProgId("CytaRen.SketchMenu")> _
Public NotInheritable Class SketchMenu
    Inherits BaseMenu

    'class id
    Public Const ClassId As String = "2a36de5d-4428-4a89-8cf9-16d3bf60dc02"
    Public Const InterfaceId As String = "b38a6ac3-006d-4303-a3bd-3864e95522da"
    Public Const EventsId As String = "982f4824-5f87-4ccd-a66e-fd92e7bd6ea9"

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' String.Format substitutes the type's GUID into StringTable entry 1. MxCommandBars puts
        ' the menu in the command-bar category, not the command one.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID) 'base commands bar!
        MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' The key is built exactly as in registration so that unregistering removes the same
        ' entry.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID) 'base commands bar! 
        MxCommandBars.Unregister(regKey)
    End Sub

#End Region

    Public Sub New()
        With Me
            ' Each AddItem appends an item, so these eight calls set the menu's top-to-bottom
            ' order.
            .AddItem(StringTable.GetString(31840))
            .AddItem(StringTable.GetString(31889))
            .AddItem(StringTable.GetString(31936))
            .AddItem(StringTable.GetString(31981))
            .AddItem(StringTable.GetString(32026))
            .AddItem(StringTable.GetString(32069))
            .AddItem(StringTable.GetString(32108))
            .AddItem(StringTable.GetString(32155))
        End With
    End Sub

    ''' <summary>
    ''' An empty caption leaves the menu without its own label text.
    ''' </summary>
    Public Overrides ReadOnly Property Caption() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return StringTable.GetString(31819)
        End Get
    End Property

End Class
End Namespace
