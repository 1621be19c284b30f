' Implements an ArcMap button that edits a command bar located by name. It deletes up to four
' selection-related items if present, then re-inserts one of them at the position of another item,
' marks it as starting a group and makes it the current tool. OnCreate enables the command only
' when a weighted sum over StringTables.IntTableA equals 28 and the hook is an ArcMap application.
' OnCreate also stores the hook in AppContext.MxApplication, which OnClick reads to reach the
' document's command bars. OnClick therefore depends on OnCreate having stored a hook. Exceptions
' in OnClick end in a message box.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports Microsoft.Win32
Imports CogoTools

Namespace CytaRen
<ComClass(selPolygon.ClassId, selPolygon.InterfaceId, selPolygon.EventsId), _
 ProgId("CytaRen.selPolygon")> _
Public NotInheritable Class selPolygon
    Inherits BaseCommand

    'class id...
    Public Const ClassId As String = "5db5ba64-790f-48dd-88fc-ac33b8207450"
    Public Const InterfaceId As String = "c4bf9580-dac9-4229-b480-7523833dcaca"
    Public Const EventsId As String = "4fb60372-f0b1-41e2-9012-05426bc1e0f0"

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
        ' Commands register under the command category, whereas the menus use the command-bar
        ' category. The key is the format string from entry 1 with the GUID substituted in.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        ' Display texts come from StringTable. The message and tooltip share one entry.
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(31703)
        MyBase.m_message = StringTable.GetString(31405)
        MyBase.m_toolTip = StringTable.GetString(31405)
        MyBase.m_name = StringTable.GetString(31738) 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        MyBase.m_helpID = 1026
        m_checked = False
        m_bitmap = ToolImageResources.select_by_polygon
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Loads the tables so that IntTableA can be read on the next line.
        StringTables.Initialize()
        ' The total 2*A(5)+A(2)+A(9)+2*A(8) must be exactly 28. Any other value disables the
        ' command and returns before the hook is stored.
        If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then
            m_enabled = False
            Exit Sub
        End If
        ' A null hook returns without touching m_enabled or AppContext.
        If hook Is Nothing Then
            Exit Sub
        End If
        ' The hook is stored before the type test, so a hook that is not an ArcMap application
        ' still replaces the shared application that OnClick reads.
        AppContext.MxApplication = hook
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub
    Public Overrides Sub OnClick()
        ' i only feeds the error message and stays 1.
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
            ' If no bar matches the name, the method returns and the bar stays as it was.
            barCommand = CType(doc.CommandBars.Find(StringTable.GetString(28834)), ICommandBar)
            If barCommand Is Nothing Then Exit Sub

            ' Each UID value is a string from StringTable. SelectByAttribute is not deleted and
            ' serves as the anchor for the insertion position.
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

            ' Every listed item found on the bar is deleted, including the one re-added below, so
            ' repeated clicks do not pile up copies. Items that are absent are skipped.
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
            ' Index is read after the deletions, so it reflects the shortened bar. If the anchor
            ' is missing, posCommand is Nothing, reading Index throws, and the catch block reports
            ' the error.
            posCommand = barCommand.Find(SelectByAttribute)
            Index = posCommand.Index
            ' The item is inserted at the anchor's index, so it takes that slot and the anchor
            ' shifts one place later.
            barCommand.Add(SelectedFeaturesTmp, Index)
            ' The item is looked up again to get its command item. If it is not there, the method
            ' stops before setting a tool.
            posCommand = barCommand.Find(SelectedFeaturesTmp)
            If posCommand Is Nothing Then Exit Sub

            ' Marking the item as the start of a group places a separator before it.
            posCommand.Group = True

            ' Makes the inserted item the application's active tool.
            app.CurrentTool = posCommand

            CType(barCommand, ICommandItem).Refresh()

        Catch ex As Exception
            ' The text joins the error description, a StringTable string and i. OkOnly allows only
            ' OK, and both branches exit the same way.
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
