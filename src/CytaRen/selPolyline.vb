' Implements an ArcMap button that rebuilds part of a command bar found by name. It deletes up to
' four selection-related items that are present, then puts the clear-selection item back at the
' position of the select-by-attribute item, starts a group with it and makes it the current tool.
' OnCreate enables the command only when a weighted sum of four IntTableA entries equals 28 and
' the hook is an ArcMap application. OnCreate also stores the hook in AppContext.MxApplication for
' OnClick to use. OnClick depends on that stored application, and any exception there is reported
' in a message box instead of being raised.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports Microsoft.Win32
Imports CogoTools

Namespace CytaRen
<ComClass(selPolyline.ClassId, selPolyline.InterfaceId, selPolyline.EventsId), _
 ProgId("CytaRen.selPolyline")> _
Public NotInheritable Class selPolyline
    Inherits BaseCommand

    'class id...
    Public Const ClassId As String = "0024f68c-deff-405f-9ab4-ec1f56ca0479"
    Public Const InterfaceId As String = "78bcc630-ed81-401b-bfdd-368c3c29170a"
    Public Const EventsId As String = "bab4b26f-2f0d-4866-8f16-430e8e0266d6"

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
        ' The registry key is StringTable entry 1 used as a format string with the GUID inserted.
        ' MxCommands puts this button in the command category.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' The message and tooltip share one StringTable entry. The caption, name and bitmap
    ''' distinguish this button from the polygon one.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71) 'localizable text 
        MyBase.m_caption = StringTable.GetString(31759)
        MyBase.m_message = StringTable.GetString(31405)
        MyBase.m_toolTip = StringTable.GetString(31405)
        MyBase.m_name = StringTable.GetString(31796) 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        MyBase.m_helpID = 1026
        m_checked = False
        m_bitmap = ToolImageResources.select_by_line
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The tables must be initialised before IntTableA is read below.
        StringTables.Initialize()
        ' Example: the weighted total is 2*A(5)+A(2)+A(9)+2*A(8).
        Dim count As Integer = (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8))
        Select Case count
            ' Case 28 has no body, so only a total of 28 falls through to the hook checks. Any
            ' other value disables the command and skips storing the hook.
            Case 28
            Case Else : m_enabled = False
                Exit Sub
        End Select
        ' With a null hook, OnCreate returns and neither the enabled flag nor AppContext changes.
        If hook Is Nothing Then
            Exit Sub
        End If
        ' The hook is stored before the type check, so any non-null hook becomes the application
        ' that OnClick reads.
        AppContext.MxApplication = hook
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub
    Public Overrides Sub OnClick()
        ' i appears only in the error text and is always 1 there.
        Dim i As Long = 1

        Try

            Dim app As IApplication
            Dim doc As IDocument
            Dim UID As IUID = New UIDClass
            Dim posCommand As ICommandItem
            Dim barCommand As ICommandBar
            Dim Index As Long

            app = AppContext.MxApplication
            doc = app.Document
            ' If the bar named by this string is missing, the method returns without any change.
            barCommand = CType(doc.CommandBars.Find(StringTable.GetString(28834)), ICommandBar)
            If barCommand Is Nothing Then Exit Sub

            ' UIDs are built from StringTable strings. Only SelectByAttribute is left on the bar,
            ' and it is the anchor.
            Dim SelectByAttribute As IUID = New UIDClass
            SelectByAttribute.Value = StringTable.GetString(31091)
            Dim SelectByLocation As IUID = New UIDClass
            SelectByLocation.Value = StringTable.GetString(31134)
            Dim SelectByGraphics As IUID = New UIDClass
            SelectByGraphics.Value = StringTable.GetString(31195)
            Dim ClearSelectedFeatures As IUID = New UIDClass
            ClearSelectedFeatures.Value = StringTable.GetString(31250)
            Dim SelectedFeaturesTmp As IUID = New UIDClass
            SelectedFeaturesTmp.Value = StringTable.GetString(31315)

            ' Present items are deleted one by one, including ClearSelectedFeatures, which is
            ' re-added below. This keeps a second click from adding a duplicate.
            posCommand = barCommand.Find(SelectByLocation)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(SelectByGraphics)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(ClearSelectedFeatures)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(SelectedFeaturesTmp)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            CType(barCommand, ICommandItem).Refresh()
            Dim ExdSelection As ICommandBar = TryCast(barCommand.Find(SelectByAttribute), ICommandBar)
            ' The anchor's index is taken after the deletions. A missing anchor leaves posCommand
            ' as Nothing, reading Index throws, and the catch block handles it.
            posCommand = barCommand.Find(SelectByAttribute)
            Index = posCommand.Index
            ' Inserting at the anchor's index places ClearSelectedFeatures in that slot and pushes
            ' the anchor one place later.
            barCommand.Add(ClearSelectedFeatures, Index)
            ' The inserted item is found again because the handle is needed to set its properties.
            ' If it is absent, the method stops.
            posCommand = barCommand.Find(ClearSelectedFeatures)
            If posCommand Is Nothing Then Exit Sub
            ' Group = True makes this item begin a group, which draws a separator before it.
            posCommand.Group = True
            ' The inserted item becomes the active tool.
            app.CurrentTool = posCommand
            CType(barCommand, ICommandItem).Refresh()

        Catch ex As Exception
            ' The text is the error description, a StringTable string and i. Since OkOnly returns
            ' only OK, either branch just exits.
            Select Case MsgBox(Err.Description & StringTable.GetString(29244) & i, MsgBoxStyle.OkOnly, (Nothing))
                Case MsgBoxResult.Cancel
                    Exit Sub
                Case MsgBoxResult.Ok
                    Exit Sub
            End Select

        End Try

    End Sub

End Class
End Namespace
