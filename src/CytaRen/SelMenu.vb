' Defines an ArcMap menu whose four items are identified by strings read from StringTable,
' registered under the command-bar category instead of the command category. COM registration and
' unregistration build the same key from a format string and the type's GUID, so both act on one
' entry. The constructor adds the items in display order. Caption is empty and Name also comes
' from StringTable.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The ClassId, InterfaceId and EventsId constants fix the COM identities this attribute exposes.
''' Changing them breaks existing registrations.
''' </summary>
<ComClass(SelMenu.ClassId, SelMenu.InterfaceId, SelMenu.EventsId), _
 ProgId("CytaRen.SelMenu")> _
Public NotInheritable Class SelMenu
    Inherits BaseMenu

    'class id
    Public Const ClassId As String = "e6b78a19-d400-4759-9d17-9155aa2de6af"
    Public Const InterfaceId As String = "9418941f-52df-4d78-a3f2-e97d71f3bb2f"
    Public Const EventsId As String = "4ffbaf00-4f69-4781-b488-ad359b9b8614"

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
        ' StringTable entry 1 acts as a format string. The type's GUID is substituted into it to
        ' form the registry key.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID) 'base commands bar!
        MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Unregistration must produce the same key as registration so that it removes the entry
        ' added there.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID) 'base commands bar! 
        MxCommandBars.Unregister(regKey)
    End Sub

#End Region

    Public Sub New()
        With Me
            ' AddItem appends, so the menu shows the items in the order of these calls.
            .AddItem(StringTable.GetString(31515))
            .AddItem(StringTable.GetString(31556))
            .AddItem(StringTable.GetString(31607))
            .AddItem(StringTable.GetString(31656))
        End With
    End Sub

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return StringTable.GetString(31500)
        End Get
    End Property

End Class
End Namespace
