' Implements an ArcMap button that reorganises smoothing tools on a command bar found by name. It
' removes any of six curve-tool items present, inserts one of them again at the position of a
' trigger item, starts a group with it and makes it the current tool. OnCreate enables the command
' only if a weighted sum over StringTables.IntTableA is 28 and the hook is an ArcMap application.
' OnCreate also stores the hook in AppContext.MxApplication. OnClick later reads that application
' to reach the document's command bars, and it reports any exception in a message box.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports Microsoft.Win32
Imports CogoTools

Namespace CytaRen
<ComClass(smootBezier.ClassId, smootBezier.InterfaceId, smootBezier.EventsId), _
 ProgId("CytaRen.smootBezier")> _
Public NotInheritable Class smootBezier
    Inherits BaseCommand

    'class id...
    Public Const ClassId As String = "0c85c2dc-6b72-4121-b8c4-02646df33f75"
    Public Const InterfaceId As String = "20bf3e6a-3ae2-4705-ba89-427fc5876f80"
    Public Const EventsId As String = "e5508be1-f150-4db5-b182-936c9a327097"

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
        ' The GUID is substituted into StringTable entry 1 to form the key. MxCommands registers
        ' the button in the command category.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' The caption, message/tooltip, name, help ID and bitmap differ from the selection buttons,
    ''' but the category string is the same entry.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71) 'localizable text 
        MyBase.m_caption = StringTable.GetString(28164)
        MyBase.m_message = StringTable.GetString(29251)
        MyBase.m_toolTip = StringTable.GetString(29251)
        MyBase.m_name = StringTable.GetString(32206) 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        MyBase.m_helpID = 1011
        m_checked = False
        m_bitmap = ToolImageResources.bezier7
    End Sub
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The tables are loaded first because IntTableA is read on the next line.
        StringTables.Initialize()
        ' Sums 2*A(5)+A(2)+A(9)+2*A(8). Only a result of exactly 28 continues.
        Dim count As Integer = (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8))
        Select Case count
            ' The empty Case 28 lets execution continue. Any other total disables the command and
            ' exits before the hook is stored.
            Case 28
            Case Else : m_enabled = False
                Exit Sub
        End Select
        ' A null hook leaves the enabled state and AppContext unchanged.
        If hook Is Nothing Then
            Exit Sub
        End If
        ' The hook is stored before its type is tested, so even a hook that is not an ArcMap
        ' application replaces the shared application.
        AppContext.MxApplication = hook
        If TypeOf hook Is IMxApplication Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub
    Public Overrides Sub OnClick()
        ' i is never assigned, so the error message always ends in 0.
        Dim i As Long

        Try

            Dim app As IApplication
            Dim doc As IDocument
            Dim UID As IUID = New UIDClass
            Dim posCommand As ICommandItem
            Dim barCommand As ICommandBar
            Dim Index As Long

            app = AppContext.MxApplication
            doc = app.Document
            ' If no bar matches this name, OnClick returns without changes.
            barCommand = CType(doc.CommandBars.Find(StringTable.GetString(28834)), ICommandBar)
            If barCommand Is Nothing Then Exit Sub

            ' TriggerCommand is only located, never deleted, and its position decides where
            ' bezier6 goes. The other six UIDs are the items cleared from the bar.
            Dim TriggerCommand As IUID = New UIDClass
            TriggerCommand.Value = StringTable.GetString(28865)
            Dim bezier3 As IUID = New UIDClass
            bezier3.Value = StringTable.GetString(28908)
            Dim bezier4 As IUID = New UIDClass
            bezier4.Value = StringTable.GetString(28961)
            Dim bezier5 As IUID = New UIDClass
            bezier5.Value = StringTable.GetString(29008)
            Dim bezier6 As IUID = New UIDClass
            bezier6.Value = StringTable.GetString(29069)
            Dim bezier7 As IUID = New UIDClass
            bezier7.Value = StringTable.GetString(29126)
            Dim spline1 As IUID = New UIDClass
            spline1.Value = StringTable.GetString(29185)

            ' Each of the six items is deleted only if found, bezier6 included, so the bar ends
            ' with a single copy of it after every click.
            posCommand = barCommand.Find(bezier3)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(bezier4)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(bezier5)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(bezier6)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(bezier7)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            posCommand = barCommand.Find(spline1)
            If Not posCommand Is Nothing Then
                posCommand.Delete()
            End If
            CType(barCommand, ICommandItem).Refresh()
            Dim ExdTrigger As ICommandBar = TryCast(barCommand.Find(TriggerCommand), ICommandBar)

            ' The index is read after all deletions. If TriggerCommand is absent, reading Index on
            ' Nothing throws and the catch block shows the message.
            posCommand = barCommand.Find(TriggerCommand)
            Index = posCommand.Index
            ' Of the six deleted items, only bezier6 is re-added. It is placed at the trigger's
            ' slot, and the trigger moves one position later.
            barCommand.Add(bezier6, Index)
            ' The inserted item is found again to get a handle to it. If it is not found, no tool
            ' is set.
            posCommand = barCommand.Find(bezier6)
            If posCommand Is Nothing Then Exit Sub
            ' Starting a group at bezier6 separates it from the items before it.
            posCommand.Group = True
            ' bezier6 becomes the application's active tool.
            app.CurrentTool = posCommand
            CType(barCommand, ICommandItem).Refresh()
        Catch ex As Exception
            ' The text combines the error description, a StringTable string and i. With OkOnly,
            ' both branches simply exit.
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
