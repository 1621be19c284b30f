' Defines a COM-visible ArcMap menu that gathers the split commands under one entry. The COM
' registration functions run when the assembly is registered or unregistered. They add or remove
' the class's CLSID key in the ArcMap command-bar category, so ArcMap can list the class as a
' menu. The constructor fills the menu by ProgId, so an item resolves only when a command with
' that exact ProgId is registered.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem

Namespace CytaRen
<ComClass(SplitMenu.ClassId, SplitMenu.InterfaceId, SplitMenu.EventsId) _
   , ProgId("CytaRen.SplitMenu")> _
Public NotInheritable Class SplitMenu
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseMenu

#Region "COM GUIDs"
    ''' <summary>
    ''' ClassId becomes the class GUID that the registration helpers read back through
    ''' registerType.GUID when they build the registry key.
    ''' </summary>
    Public Const ClassId As String = "cfe52532-b807-45c5-b6db-93612ebbd797"
    Public Const InterfaceId As String = "a2a5ec4a-45e8-47b4-adca-bd91faf51519"
    Public Const EventsId As String = "9b17ee53-a286-4c1b-854d-10e429ef6983"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escapes, so the key comes out as HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ' The key goes in the command-bar category rather than the commands category, because this
        ' class is a menu.
        ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(sKey)
    End Sub

#End Region
#Region "Menu Overrides"
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Split Tools"
        End Get
    End Property

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return ""
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Items appear in this order. Each string must equal a command's ProgId, such as
    ''' CytaRen.splitMiddle.
    ''' </summary>
    Public Sub New()
        MyBase.AddItem("CytaRen.splitMiddle")
        MyBase.AddItem("CytaRen.LineSplitTool")
        MyBase.AddItem("CytaRen.splitVertex")
        MyBase.AddItem("CytaRen.PolygonSplitTool")
        MyBase.AddItem("CytaRen.splitPoint")
    End Sub
End Class
End Namespace
