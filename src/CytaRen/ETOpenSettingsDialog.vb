' Provides an ArcMap toolbar control that embeds the tool panel of the shared command form held by
' AppContext. OnCreate first checks a sum over StringTables entries. For an ArcMap hook, it then
' stores the application globally and gives the document and application to the command form. The
' hWnd property later gives ArcMap the panel's window handle behind a second table check. The
' control can be dropped only onto toolbars, and clicking it does nothing.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices
Imports CogoTools

Namespace CytaRen
<ComClass(ETOpenSettingsDialog.ClassId, ETOpenSettingsDialog.InterfaceId, ETOpenSettingsDialog.EventsId), ProgId("CytaRen.ETOpenSettingsDialog")>
Public NotInheritable Class ETOpenSettingsDialog
    Inherits BaseCommand
    Implements IToolControl

    ''' <summary>
    ''' Fixed GUIDs used by the ComClass attribute; changing any of them registers the control as a
    ''' different COM class.
    ''' </summary>
    Public Const ClassId As String = "1d4931a1-0c17-4474-8e55-36ec4ef3dc3d"
    Public Const InterfaceId As String = "5c93c66b-e4c4-4acd-85de-de38a7393d96"
    Public Const EventsId As String = "444bedc9-5f02-4203-8de9-f8853d1f4a68"

    Private m_pMxDoc As IMxDocument
    Private m_pMap As IMap

    Sub New()
        MyBase.New()

        Me.m_category = "Special Tools"
        Me.m_caption = "Settings..."
        Me.m_message = "Open the settings dialog"
        Me.m_toolTip = "Open the settings dialog"
        Me.m_name = "ETGeoWorks_OpenSettingsDialog"

        'HelpFile
        Me.m_helpID = 1000
        Me.m_helpFile = AppContext.HelpFilePath
    End Sub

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
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registers only in the command category, unlike the installer class, which also adds the
        ' tool and extension categories.
        MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' The tables must be initialized before the entries below are read.
            StringTables.Initialize()
            ' When 2·A(5) + A(2) + A(9) + 2·A(8) differs from 28, the command is disabled and the
            ' hook is never wired, so AppContext.CommandForm gets no document.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' A Nothing hook leaves m_enabled unchanged; a hook that is not ArcMap disables the
            ' command.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pMxDoc = CType(CType(hook, IApplication).Document, IMxDocument)
                    ' The command form gets its document and application only here, so it has
                    ' neither if OnCreate exited early or failed.
                    AppContext.CommandForm.Doc = m_pMxDoc
                    AppContext.CommandForm.Application = CType(hook, IApplication)
                    MyBase.m_enabled = True
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Err.Description is filled from the caught exception, so the message shows that
            ' exception's text.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Settings")
        End Try
    End Sub

    Public ReadOnly Property hWnd() As Integer Implements IToolControl.hWnd
        Get
            StringTables.Initialize()
            ' If the weighted sum over IntTableB is not 10, the property returns 0, and ArcMap
            ' gets no window handle to embed.
            If 2 * StringTables.IntTableB(5) + StringTables.IntTableB(2) + StringTables.IntTableB(9) = 10 Then
                Dim formHandle As Integer = AppContext.CommandForm.Handle.ToInt32()
                hWnd = AppContext.CommandForm.ToolPanel.Handle.ToInt32()
            End If
        End Get
    End Property

    Public Function OnDrop(ByVal barType As esriCmdBarType) As Boolean Implements IToolControl.OnDrop
        ' Any other bar type leaves the default False, which refuses the drop.
        If barType = esriCmdBarType.esriCmdBarTypeToolbar Then
            OnDrop = True
        End If
    End Function

    Public Sub OnFocus(ByVal complete As ICompletionNotify) Implements IToolControl.OnFocus
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Reports enabled unconditionally; the m_enabled values set in OnCreate are not read
            ' here.
            Return True
        End Get
    End Property

    Public Overrides Sub OnClick()
    End Sub
End Class
End Namespace
