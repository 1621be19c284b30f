' Defines an ArcGIS toolbar captioned "ET Geo Cogo" whose constructor adds three commands in
' order. Registering the COM class writes its CLSID key into the command-bars category so the host
' can list the toolbar, and unregistering removes that entry.
Option Explicit On
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display

Namespace CytaRen
<ComClass(ETCogoToolbar.ClassId, ETCogoToolbar.InterfaceId, ETCogoToolbar.EventsId), _
 ProgId("CytaRen.ETCogoToolbar")> _
Public NotInheritable Class ETCogoToolbar
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar

    ''' <summary>
    ''' ComClass uses these three constants as the COM identities; ClassId becomes the CLSID that
    ''' registration writes, so changing it makes the host treat the toolbar as a different one.
    ''' </summary>
    Public Const ClassId As String = "df424117-5722-4ad4-85ff-935eeaf8082a"
    Public Const InterfaceId As String = "7bae56ee-a9f4-4b1c-a2cb-4f07cb0e3f0d"
    Public Const EventsId As String = "9a891ef2-7cd6-4cd0-8eaa-dd480eeb2cc4"


    Public Sub New()
        MyBase.New()
        ' Items appear in the order they are added; the first is referenced by a braced class ID
        ' and the other two by name.
        AddItem("{3ED6B701-8C52-11D5-AB07-00010254E09D}")
        AddItem("CreateNewGeorColQueryET")
        AddItem("MapCoordinateCalculatorET_CT")
    End Sub


    'ET: toolbar is a class not form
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

        ' Doubled braces in the format string produce literal braces, giving a key such as
        ' HKEY_CLASSES_ROOT\CLSID\{df424117-5722-4ad4-85ff-935eeaf8082a}.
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
            Return "ET Geo Cogo"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ETGeoCogoToolbar"
        End Get
    End Property
End Class
End Namespace
