Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor

Imports CytaRen
Imports CogoTools

Namespace CytaRen

''' <summary>
''' Drop-down menu listing the three offset commands. Each command finds this menu on the
''' cross-section toolbar by ProgID and inserts its own tool at the menu's position.
''' </summary>
<ComClass(OffMenu.ClassId, OffMenu.InterfaceId, OffMenu.EventsId), ProgId("CytaRen.OffMenu")> _
Public NotInheritable Class OffMenu
    Inherits BaseMenu

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "db3dab7d-81a1-49dc-8a22-c61053e917e8"
    Public Const InterfaceId As String = "8f2e1df8-b89d-4722-97dd-c6f382239181"
    Public Const EventsId As String = "ffd20e5f-0ea0-4096-89a1-bb684c88dc08"
#End Region

    ''' <summary> 
    ''' Required method for ArcGIS Component Category registration - 
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary> 
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' This registers under the MxCommandBars category, so ArcMap lists it as a menu rather than as
    ''' a command. The three commands register under MxCommands.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(key)
    End Sub

    Public Sub New()
        ' The order of these calls is the order of the menu entries. Each trailing GUID is the
        ' ClassId declared in that command's class and must stay in step with it.
        MyBase.AddItem("CytaRen.OffSingle")  'fcfc4d28-04ec-49be-8f68-83f564890661
        MyBase.AddItem("CytaRen.OffDouble")  '4f483770-aea8-4f29-a6c7-193e6811a728
        MyBase.AddItem("CytaRen.OffMulti") '50124e64-151d-4a42-8c69-68075a3f7008

        ' Refer to the ArcObjects Customization and ArcObjects Library Reference help documentation 
        ' for specific information about how to customize the Desktop environment.
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' An empty caption means the menu shows no text of its own.
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' This is the menu's name. The commands look it up by its ProgID instead.
            Return "OffMenu"
        End Get
    End Property
End Class
End Namespace
