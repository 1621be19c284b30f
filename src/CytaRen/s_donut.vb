' Puts a second tool of the same group onto a named ArcMap toolbar in place of whichever group
' tool is there, then activates it. Registration adds the class to the ArcMap commands category,
' and the constructor sets its display text and icon. OnCreate must run before OnClick, because it
' stores the hook in CogoTools.AppContext, which OnClick casts back to IApplication. OnClick
' removes every known tool of the group from the bar and inserts the tool for entry 30469 ahead of
' the anchor item. It then makes that tool current.
#Region "Imports"

#End Region

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports CogoTools

Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.SystemUI

Namespace CytaRen
<ComClass(s_donut.ClassId, s_donut.InterfaceId, s_donut.EventsId), _
 ProgId("CytaRen.s_donut")> _
Public NotInheritable Class s_donut
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These constants are this class's COM identity and are passed to the ComClass attribute. New
    ''' values would register as a different command.
    ''' </summary>
    Public Const ClassId As String = "9b1171da-628c-495e-a034-789c9947157f"
    Public Const InterfaceId As String = "9d908076-174a-4625-aa72-c75c3b420555"
    Public Const EventsId As String = "440ad6f1-ec30-47de-b8d0-267952282603"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' This is called with this class's type during COM registration, and unregistration mirrors it
    ''' below.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key is the class GUID formatted into string entry 1. Register and
        ' unregister derive it identically, so the one they remove matches the one they add.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    ''' <summary>
    ''' The display properties come from the string table. The message and tooltip both use entry
    ''' 29251, and the help topic is 1016.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(30765)
        MyBase.m_message = StringTable.GetString(29251)
        MyBase.m_toolTip = StringTable.GetString(29251)
        MyBase.m_name = StringTable.GetString(30790)
        MyBase.m_helpID = 1016
        MyBase.m_checked = False
        MyBase.m_bitmap = ToolImageResources.circle_donut1
    End Sub

#Region "Einsprung"

    '	FUNCTION: 		OnCreate

    '	Purpose:		Initialize the command:

    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' Initialization must come before the IntTableA lookups in the check below.
        StringTables.Initialize()

        ' A weighted sum of table entries 5, 2, 9 and 8 must equal 28. If it does not, the command
        ' is disabled and the hook is never saved.
        If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then

            m_enabled = False

            Exit Sub
        End If

        If Not hook Is Nothing Then

            ' The shared context is written even when the cast below fails. A null hook skips this
            ' whole block and leaves m_enabled unchanged.
            CogoTools.AppContext.MxApplication = hook

            Dim pMxApplication As ESRI.ArcGIS.ArcMapUI.IMxApplication

            pMxApplication = TryCast(hook, IMxApplication)
            If pMxApplication Is Nothing Then


                m_enabled = False
            Else

                m_enabled = True

            End If

        End If

    End Sub


    Public Overrides Sub OnClick()

        Dim layerNumber As Long
        Dim pDoc As IDocument
        Dim mApp As IApplication

        Dim pCommandBar As ICommandBar

        Dim uID As UID
        uID = New UID

        Try
            ' If OnCreate never stored an application, the failure is caught below.
            mApp = CType(CogoTools.AppContext.MxApplication, IApplication)
            pDoc = mApp.Document
            ' The toolbar is found by the name in entry 28834, and the click ends quietly when it
            ' is absent.
            pCommandBar = pDoc.CommandBars.Find(StringTable.GetString(28834))

            If pCommandBar Is Nothing Then Exit Sub

            Dim pCommandItem As ICommandItem
            Dim pCommandBar_Arch As ICommandBar

            ' Entry 30202 identifies the anchor item. The next eight entries identify the tools
            ' that share the toolbar slot.
            Dim uIDArgchange As UID
            uIDArgchange = New UID
            uIDArgchange.Value = StringTable.GetString(30202)

            Dim uIDETCollpoly As UID
            uIDETCollpoly = New UID
            uIDETCollpoly.Value = StringTable.GetString(30251)

            Dim uIDETCollmult As UID
            uIDETCollmult = New UID
            uIDETCollmult.Value = StringTable.GetString(30308)

            Dim uIDETCollline As UID
            uIDETCollline = New UID
            uIDETCollline.Value = StringTable.GetString(30363)

            Dim uIDETCollC As UID
            uIDETCollC = New UID
            uIDETCollC.Value = StringTable.GetString(30416)

            Dim uIDETCollClust As UID
            uIDETCollClust = New UID
            uIDETCollClust.Value = StringTable.GetString(30469)

            Dim uIDETCollD As UID
            uIDETCollD = New UID
            uIDETCollD.Value = StringTable.GetString(30532)

            Dim uIDETCollP As UID
            uIDETCollP = New UID
            uIDETCollP.Value = StringTable.GetString(30593)

            Dim uIDETCollDonutP As UID
            uIDETCollDonutP = New UID
            uIDETCollDonutP.Value = StringTable.GetString(30662)

            ' Every group tool present is deleted, including the one about to be added. This
            ' leaves at most one of them on the bar after each click.
            pCommandItem = pCommandBar.Find(uIDETCollpoly, False)

            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            pCommandItem = pCommandBar.Find(uIDETCollmult, False)
            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            pCommandItem = pCommandBar.Find(uIDETCollline, False)
            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If


            pCommandItem = pCommandBar.Find(uIDETCollC, False)
            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            pCommandItem = pCommandBar.Find(uIDETCollClust, False)
            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            pCommandItem = pCommandBar.Find(uIDETCollD, False)

            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            pCommandItem = pCommandBar.Find(uIDETCollP, False)
            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            pCommandItem = pCommandBar.Find(uIDETCollDonutP, False)
            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()
            End If

            ' Refreshing after the deletions means the anchor's Index is read from the updated
            ' bar.
            pCommandBar.Refresh()

            pCommandBar_Arch = TryCast(pCommandBar.Find(uIDArgchange, False), ICommandBar)
            Dim pCommand As ICommandItem
            Dim ID As Long

            pCommand = pCommandBar.Find(uIDArgchange, False)
            ' A missing anchor leaves pCommand as Nothing, and reading Index then throws into the
            ' Catch. If the anchor is at index 5, the tool is inserted at 5 and the anchor shifts
            ' right.
            ID = pCommand.Index


            ' This class inserts entry 30469, while its neighbours in the group insert other
            ' entries.
            pCommandBar.Add(uIDETCollClust, ID)

            Dim pCommandItemETCollCircleP As ICommandItem

            pCommandItemETCollCircleP = pCommandBar.Find(uIDETCollClust, False)

            If Not pCommandItemETCollCircleP Is Nothing Then
                ' This sets a separator before the tool and makes it the active tool, then redraws
                ' the bar.
                pCommandItemETCollCircleP.Group = True

                mApp.CurrentTool = pCommandItemETCollCircleP
                pCommandBar.Refresh()
            End If

        Catch ex As Exception

            ' The exception text comes from VB's Err object, set by the Catch. Text entry 29244
            ' and layerNumber are appended to it.
            MsgBox(Err.Description & StringTable.GetString(29244) & CStr(layerNumber))
        End Try
    End Sub

#End Region

End Class
End Namespace
