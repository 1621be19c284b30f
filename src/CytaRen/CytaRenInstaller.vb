' Registers and unregisters a COM class in ArcMap's command, tool and extension component
' categories, using a registry key built from the type's CLSID.
Option Explicit On

Imports ETGTCommonApp.ETCommon
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports System.Configuration.Install

Namespace CytaRen
Class CytaRen
    Inherits Installer

    <ComRegisterFunction()> _
    <ComVisible(False)> _
      Public Shared Sub Register(ByVal t As Type)
        ' Keyed by the CLSID key, like the command classes.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", t.GUID)
        ' All three category registrations use the same key, so the same CLSID is entered in each
        ' category.
        MxCommands.Register(regKey)
        MxTools.Register(regKey)
        MxExtensions.Register(regKey)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub Unregister(ByVal t As Type)
        ' Builds the same key as Register, so unregistration removes the entries Register added,
        ' in the same category order.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", t.GUID)
        MxCommands.Unregister(regKey)
        MxTools.Unregister(regKey)
        MxExtensions.Unregister(regKey)
    End Sub

End Class
End Namespace
