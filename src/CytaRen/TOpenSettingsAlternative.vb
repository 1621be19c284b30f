' Provides an ArcMap command that opens the settings dialog on the tab last stored in the
' settings. It shares the tools' table-sum gate and hook check but does not need an edit session
' to be enabled.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports CogoTools

Namespace CytaRen

<ComClass(ETOpenSettingsAlternative.ClassId, ETOpenSettingsAlternative.InterfaceId, ETOpenSettingsAlternative.EventsId)> <ProgId("CytaRen2.ETOpenSettingsAlternative")> Public NotInheritable Class ETOpenSettingsAlternative
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' COM clients find the command by this ID, which ComClass above makes the class's GUID.
    ''' </summary>
    Public Const ClassId As String = "1654db8e-aed2-4342-8881-786bd4825944"
    ''' <summary>
    ''' Interface and events GUIDs that ComClass assigns to the generated COM interfaces.
    ''' </summary>
    Public Const InterfaceId As String = "9b15beec-7100-44b2-a8ec-fcf8217f7387"
    Public Const EventsId As String = "4a03a6ea-8f51-4887-a44b-706ff41c3cf4"
#End Region

#Region "Class locale  Variable als private speichern"

    Private mMxDoc As IMxDocument
    Private mMap As IMap

#End Region

#Region "Class Constructors"

    Public Sub New()
        MyBase.m_category = "ET-GeoTools"
        MyBase.m_caption = "Options"
        MyBase.m_message = "Open the settings form"
        MyBase.m_toolTip = "Open the settings form"
        MyBase.m_name = "Settings"
        MyBase.m_helpID = 1000
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.etgt_settings
    End Sub

#End Region

#Region "Class Implementation"

#Region "COM Registration Function(s)"

    <ComRegisterFunctionAttribute()> <ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> <ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' Writes the CLSID key with the GUID in literal braces and hands it to MxCommands for ArcMap's
    ''' command category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Unlike the editing tools, this command is enabled whenever the gate passes and the hook is
    ''' an ArcMap application.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            ' Call the License manager to turn off all addins
            Call StringTables.Initialize()
            ' Call the License manager to turn "On" specific addins
            Dim extensionsSumme As Integer
            ' Same weighted sum as the tools; only a total of 28 continues, otherwise the command
            ' stays disabled.
            extensionsSumme = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            Select Case extensionsSumme
                Case 28
                    ' Important must also work with Grid
                Case Else
                    MyBase.m_enabled = False
                    Exit Sub
            End Select

            ' A Nothing hook skips both branches, so the enabled flag is left unchanged.
            If Not hook Is Nothing Then
                Dim app As IMxApplication = TryCast(hook, IMxApplication)
                If Not app Is Nothing Then
                    AppContext.MxApplication = hook
                    MyBase.m_enabled = True
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(Err.Description, , "ET-GeoTools")
        End Try

    End Sub

    Public Overrides Sub OnClick()

        Try
            Dim OpenSettingsForm As New SettingsForm
            ' The dialog opens on the tab index kept in the settings.
            OpenSettingsForm.TabSettings.SelectedIndex = SettingsAccess.Settings.CurTab

            OpenSettingsForm.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is released
            ' explicitly here.
            OpenSettingsForm.Dispose()
        Catch ex As Exception
            Dim msg As MsgBoxResult = MsgBox(Err.Description)
        End Try

    End Sub
End Class
End Namespace
