' Defines an ArcMap toolbar whose four items, caption and name are all identified by StringTable
' entries. The constructor adds the items in order. The shared registration methods place the
' class in the ArcMap command-bar category when the assembly is COM-registered, and remove it when
' unregistered.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports CogoTools

Namespace CytaRen
<ComClass(ETAttributesToolbar.ClassId, ETAttributesToolbar.InterfaceId, ETAttributesToolbar.EventsId), ProgId("CytaRen.ETAttributesToolbar")> Public NotInheritable Class ETAttributesToolbar
    Inherits BaseToolbar

#Region "GUIDs"
    Public Const ClassId As String = "53389274-f4c7-4594-8500-38c734589f89"
    Public Const InterfaceId As String = "aa0477d6-c735-48ca-943d-7445773e1a08"
    Public Const EventsId As String = "3cad8131-b1a8-4078-9a9c-fc00a557bd53"
#End Region

    ''' <summary>
    ''' Items appear on the bar in the order added. Each argument is the string-table entry that
    ''' identifies the command placed there.
    ''' </summary>
    Public Sub New()
        AddItem(StringTable.GetString(71108))
        AddItem(StringTable.GetString(71169))
        AddItem(StringTable.GetString(71222))
        AddItem(StringTable.GetString(71281))
    End Sub

#Region "COM Registration Function(s)"
    <ComVisible(False), ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Uses the same key scheme as the commands, but registers under MxCommandBars so ArcMap
        ' lists the class as a toolbar.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommandBars.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommandBars.Unregister(regKey)
    End Sub
#End Region

    Public Overrides ReadOnly Property Caption() As String
        Get
            Return StringTable.GetString(71038)
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            ' Assigning to Name sets the returned value, just as Return does in Caption.
            Name = StringTable.GetString(71069)
        End Get
    End Property

End Class
End Namespace
