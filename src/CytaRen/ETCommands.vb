' Defines a menu captioned "ET Geo Cogo", with E as its access key, that gathers built-in ArcMap
' UI and editor commands for adding data, starting edits, clearing and zooming to the selection,
' navigating, previewing and printing. Registration writes its CLSID key into the command-bars
' category so the host can offer the menu, and unregistration removes it again.
Option Explicit On
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework

Namespace CytaRen
<ComClass(ETCommands.ClassId, ETCommands.InterfaceId, ETCommands.EventsId), _
 ProgId("CytaRen.ETCommands")> _
Public NotInheritable Class ETCommands
    Inherits BaseMenu

    ''' <summary>
    ''' The ComClass attribute reads these constants; ClassId is the CLSID that the registration
    ''' functions below write and remove.
    ''' </summary>
    Public Const ClassId As String = "4423d351-f771-40c8-a64e-94c1660827fa"
    Public Const InterfaceId As String = "a2b0d9ae-c9db-4124-8a59-e0c171a31d7b"
    Public Const EventsId As String = "0bda5f5f-072f-4bb3-9cb9-75edb83a10ae"

    Public Sub New()
        MyBase.New()

        AddItem("esriArcMapUI.AddDataCommand")
        ' BeginGroup makes the next added item start a new group, splitting the menu into five
        ' groups: add data, editor menus, selection, navigation with print preview, and print on
        ' its own.
        BeginGroup()
        AddItem("esriEditorExt.EditorMenu")
        AddItem("esriEditorExt.StartEditingMenu")
        BeginGroup()
        AddItem("esriArcMapUI.ClearSelectionCommand")
        AddItem("esriArcMapUI.ZoomToSelectedCommand")
        BeginGroup()
        AddItem("esriArcMapUI.ZoomInCommand")
        AddItem("esriArcMapUI.ZoomOutCommand")
        AddItem("esriArcMapUI.ZoomInFixedCommand")
        AddItem("esriArcMapUI.ZoomOutFixedCommand")
        AddItem("esriArcMapUI.ZoomToLastExtentBackCommand")
        AddItem("esriArcMapUI.ZoomToLastExtentForwardCommand")
        AddItem("esriArcMapUI.PanCommand")
        AddItem("esriArcMapUI.FullExtentCommand")
        AddItem("esriArcMapUI.PageZoomCommand")
        AddItem("esriArcMapUI.PrintPreviewCommand")
        BeginGroup()
        AddItem("esriArcMapUI.PrintCommand")
    End Sub


    'ET: menu is a class not form
#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The GUID is wrapped in literal braces under HKEY_CLASSES_ROOT\CLSID, the same key that
        ' unregistration removes.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommandBars.Unregister(sKey)
    End Sub

#End Region

    Public Overrides ReadOnly Property Caption() As String
        Get
            ' The ampersand marks E as the menu's keyboard access letter; Name below carries no
            ' ampersand.
            Return "&ET Geo Cogo"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ET Geo Cogo"
        End Get
    End Property
End Class
End Namespace
