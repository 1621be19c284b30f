' Defines an ArcMap menu whose six entries are command identifiers read from StringTable, together
' with the COM hooks that add it to or remove it from ArcMap's command bar category. These hooks
' run when the assembly is registered or unregistered for COM, for instance through the
' RegisterAssembly call in the installer.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports CogoTools

Namespace CytaRen
<ComClass(GDSMenu.ClassId, GDSMenu.InterfaceId, GDSMenu.EventsId), ProgId("CytaRen.GDSMenu")> _
Public NotInheritable Class GDSMenu
Inherits BaseMenu

#Region "Class definitions"
  Public Const ClassId As String = "2888ede8-b687-403f-b8ca-763c0e175ffb"
  Public Const InterfaceId As String = "ba5a869e-bdd9-413c-8754-78266041823d"
  Public Const EventsId As String = "35e6a8df-2174-40cc-98a0-02772a938773"

#End Region

#Region "Component Category Registration"

  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub RegisterFunction(ByVal registerType As Type)
    ArcGISCategoryRegistration(registerType)
  End Sub
  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub UnregisterFunction(ByVal registerType As Type)
    ArcGISCategoryUnregistration(registerType)
  End Sub

  ''' <summary>
  ''' Builds the category key by formatting a table template with this type's GUID, so registration
  ''' and unregistration always target the same key.
  ''' </summary>
  Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
    Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommandBars.Register(regKey)
  End Sub

  Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
    Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
    MxCommandBars.Unregister(regKey)
  End Sub

#End Region

  Public Sub New()
    MyBase.New()

    ' Entries appear in the menu in the order they are added here; each argument is a command
    ' identifier taken from the string table.
    MyBase.AddItem(StringTable.GetString(29362))
    MyBase.AddItem(StringTable.GetString(29411))
    MyBase.AddItem(StringTable.GetString(29454))
    MyBase.AddItem(StringTable.GetString(29507))
    MyBase.AddItem(StringTable.GetString(29558))
    MyBase.AddItem(StringTable.GetString(29601))

  End Sub

  Public Overrides ReadOnly Property Caption() As String
    Get
      Return ""
    End Get
  End Property

  Public Overrides ReadOnly Property Name() As String
    Get
      Return StringTable.GetString(29347)
    End Get
  End Property
End Class
End Namespace
