Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
''' -------------------------------------------------------------------------------
''' <summary>
''' Class module that represents the "ET Misc" toolbar custom toolbar.
''' <para>Module     : ETMiscToolbar.vb </para>
''' <para>Description: Class module that represents the "ET Misc" toolbar custom toolbar. </para>
''' </summary>
''' -------------------------------------------------------------------------------
<ComClass(ETMiscToolbar.ClassId, ETMiscToolbar.InterfaceId, ETMiscToolbar.EventsId), _
ProgId("CytaRen.ETMiscToolbar")> _
Public NotInheritable Class ETMiscToolbar
    Inherits BaseToolbar

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "98d45f8b-0a33-4a15-b11f-840f93de865f"
    Public Const InterfaceId As String = "aaee17a4-7a32-40a6-8de4-962ee27e69d0"
    Public Const EventsId As String = "81ab4b5b-fb97-4d2f-8e5b-2fe0e310ee6f"
#End Region

#Region "Class factory create & unregister function"
    ' Automatically register and unregister this class with the Toolbars Component Category when this
    ' class is (un)registered as a COM component.
    <ComRegisterFunction(), ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Same key format as the tools, but registered in the command bars category, so the
        ' application lists this class as a toolbar.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommandBars.Unregister(regKey)
    End Sub
#End Region

    ' Constructor - Add all the commands to this custom toolbar 
    Public Sub New()
        ' Items appear in the order they are added. Each entry must resolve to a registered
        ' command, or that slot cannot be created.
        MyBase.AddItem(StringTable.GetString(75567))
        MyBase.AddItem(StringTable.GetString(75626))
        MyBase.AddItem(StringTable.GetString(75689))
        ' BeginGroup puts a separator before the next item. This gives groups of three, three,
        ' four and two commands.
        MyBase.BeginGroup()
        MyBase.AddItem(StringTable.GetString(75738))
        MyBase.AddItem(StringTable.GetString(75791))
        MyBase.AddItem(StringTable.GetString(75844))
        MyBase.BeginGroup()
        MyBase.AddItem(StringTable.GetString(75909))
        MyBase.AddItem(StringTable.GetString(75968))
        MyBase.AddItem(StringTable.GetString(76021))
        MyBase.AddItem(StringTable.GetString(76078))
        MyBase.BeginGroup()
        MyBase.AddItem(StringTable.GetString(76129))
        MyBase.AddItem(StringTable.GetString(76198))
    End Sub

    ' This function returns the display name of the toolbar
    Public Overrides ReadOnly Property Caption() As String
        Get
            ' Caption is only the display text. The toolbar is identified by Name, so Name must
            ' not change between releases.
            Return StringTable.GetString(75503)
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        ' unique identifier of the toolbar  must be unique across application
        Get
            Return StringTable.GetString(75540)
        End Get
    End Property

End Class
End Namespace
