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
''' <summary>
''' Installer class. Register adds the given type to the ArcMap command, tool and extension
''' categories at once, and Unregister removes it from all three.
''' </summary>
Class CytaRen
    Inherits Installer

    <ComRegisterFunction()> _
    <ComVisible(False)> _
      Public Shared Sub Register(ByVal t As Type)
        ' Keyed by assembly-qualified name, unlike the command classes, which use their CLSID key.
        MxCommands.Register(t.AssemblyQualifiedName)
        MxTools.Register(t.AssemblyQualifiedName)
        MxExtensions.Register(t.AssemblyQualifiedName)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub Unregister(ByVal t As Type)
        MxCommands.Unregister(t.AssemblyQualifiedName)
        MxTools.Unregister(t.AssemblyQualifiedName)
        MxExtensions.Unregister(t.AssemblyQualifiedName)
    End Sub

End Class
End Namespace
