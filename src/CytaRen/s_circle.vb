' Builds the ArcMap command that swaps one drawing tool into a named toolbar and makes it active.
' COM registration files the class into the ArcMap commands category, and the constructor sets its
' caption, tooltip and icon from the string table. OnCreate runs first: it checks a sum of table
' entries, saves the hook in the shared CogoTools.AppContext and enables the command only for an
' ArcMap host. OnClick then reads that saved application, deletes every tool of the group from the
' toolbar, and inserts this command's tool just before an anchor item. It then selects the new
' tool.
#Region "Imports"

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

#End Region

Namespace CytaRen
<ComClass(s_circle.ClassId, s_circle.InterfaceId, s_circle.EventsId), _
 ProgId("CytaRen.s_circle")> _
Public NotInheritable Class s_circle
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs are this command's COM identity for the ComClass attribute, and ArcMap finds the
    ''' command by them. Changing them creates a new identity, and registrations made with the old
    ''' values no longer match.
    ''' </summary>
    Public Const ClassId As String = "9c1aff5c-0a66-45b7-a144-47c184676375"
    Public Const InterfaceId As String = "f77b0fbc-2459-4611-9a1f-9d2e489d5fda"
    Public Const EventsId As String = "60243422-280d-439a-aa48-5555e14097aa"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and receives this class's type.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is built by formatting the class GUID into string entry 1. Unregistration builds
        ' it the same way, so both must keep using the same entry for the pair to match.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    ''' <summary>
    ''' Fills the BaseCommand display fields from the string table, before OnCreate runs. The
    ''' status-bar message and the tooltip share entry 29251.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(30721)
        MyBase.m_message = StringTable.GetString(29251)
        MyBase.m_toolTip = StringTable.GetString(29251)
        MyBase.m_name = StringTable.GetString(30748)
        MyBase.m_helpID = 1015
        MyBase.m_checked = False
        MyBase.m_bitmap = ToolImageResources.circle_poly1
    End Sub

#Region "Einsprung"

    '	FUNCTION: 		OnCreate

    '	Purpose:		Initialize the command:

    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' The tables must be initialised before IntTableA is read on the next line.
        StringTables.Initialize()

        ' If the weighted sum of four table entries is not 28, the command stays disabled. It
        ' returns before the hook is stored, so this instance never sets AppContext.
        If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then

            m_enabled = False


            Exit Sub
        End If

        If Not hook Is Nothing Then

            ' The hook is stored before its type is checked, so a non-ArcMap host is still written
            ' to the shared context that OnClick reads. With a null hook, nothing is stored and
            ' m_enabled is left as it was.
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

    'FUNCTION:      OnClick()
    'Beschreibung:  "Kreisinstrument" hinzufügen

    Public Overrides Sub OnClick()

        Dim layerNumber As Long
        Dim pDoc As IDocument
        Dim mApp As IApplication

        Dim uID As UID
        uID = New UID

        Dim pCommandBar As ICommandBar

        Try
            ' This depends on OnCreate having filled AppContext.MxApplication earlier.
            mApp = CogoTools.AppContext.MxApplication
            pDoc = mApp.Document
            ' The target toolbar is looked up by the name in entry 28834. If that bar is not
            ' present, the click does nothing.
            pCommandBar = pDoc.CommandBars.Find(StringTable.GetString(28834))

            If pCommandBar Is Nothing Then Exit Sub

            Dim pCommandItem As ICommandItem

            ' This is the anchor item, and the new tool is inserted in front of it. The UIDs that
            ' follow identify the tools of the group.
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

            Dim uIDETCollCircleP As UID
            uIDETCollCircleP = New UID
            uIDETCollCircleP.Value = StringTable.GetString(30662)

            ' Each tool of the group is removed if present, so afterwards the bar holds only the
            ' one added below. That includes this command's own tool, so repeated clicks do not
            ' stack copies.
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

            pCommandItem = pCommandBar.Find(uIDETCollCircleP, False)

            If Not pCommandItem Is Nothing Then
                pCommandItem.Delete()

            End If
            ' The refresh comes before the anchor's Index is read, so that position reflects the
            ' deletions just made.
            pCommandBar.Refresh()

            Dim pCommandBar_Arch As ICommandBar
            Dim pCommand As ICommandItem
            Dim ID As Long

            pCommandBar_Arch = TryCast(pCommandBar.Find(uIDArgchange, False), ICommandBar)
            pCommand = pCommandBar.Find(uIDArgchange, False)
            ' If the anchor is not on the bar, pCommand is Nothing and this line throws, which
            ' lands in the Catch. If the anchor sits at index 3, the new tool is added at 3 and
            ' the anchor moves to 4.
            ID = pCommand.Index

            ' Entry 30416 is the tool this command places; all of the group's other UIDs were only
            ' deleted.
            pCommandBar.Add(uIDETCollC, ID)


            Dim pCommandItemETCollCircleP As ICommandItem
            pCommandItemETCollCircleP = pCommandBar.Find(uIDETCollC, False)

            If Not pCommandItemETCollCircleP Is Nothing Then
                ' Group = True draws a separator before the item. Making it CurrentTool activates
                ' it straight away, so the user can draw without a second click.
                pCommandItemETCollCircleP.Group = True

                mApp.CurrentTool = pCommandItemETCollCircleP
                pCommandBar.Refresh()
            End If

        Catch ex As Exception

            Dim errx As MsgBoxResult
            ' Err.Description is filled in by VB from the caught exception. It is shown with text
            ' entry 29244 and layerNumber.
            errx = MsgBox(Err.Description & StringTable.GetString(29244) & CStr(layerNumber))
        End Try
    End Sub

#End Region

End Class
End Namespace
