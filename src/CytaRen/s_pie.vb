' Replaces whatever group drawing tool sits on a named ArcMap toolbar with the tool for entry
' 30532, and selects it. COM registration puts the class in the ArcMap commands category, and the
' constructor gives it its caption, tooltip, help topic and icon. OnCreate checks a table sum,
' saves the hook into the shared CogoTools.AppContext and enables the command for ArcMap hosts.
' OnClick later reads that context. It deletes each group tool, inserts the new one before the
' anchor item and makes it current.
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
<ComClass(s_pie.ClassId, s_pie.InterfaceId, s_pie.EventsId), _
 ProgId("CytaRen.s_pie")> _
Public NotInheritable Class s_pie
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs identify the class to COM through the ComClass attribute. Changing any of them
    ''' breaks the link to earlier registrations.
    ''' </summary>
    Public Const ClassId As String = "5bcc3fc1-6ed6-40dc-a5b0-9c982ecfcab6"
    Public Const InterfaceId As String = "6734a199-4a89-4ecc-8c7f-25b5386b0890"
    Public Const EventsId As String = "252decf2-deb8-429d-8bd1-95206c25e30c"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Registration and unregistration both hand the class type to helpers that add it to, or
    ''' remove it from, the ArcMap commands category.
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
        ' The class GUID is formatted into string entry 1 to build the category key. The
        ' unregister helper must produce the same string for removal to work.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    ''' <summary>
    ''' Only the caption, name, help ID 1090 and bitmap differ from the other commands of the group.
    ''' Category, message and tooltip reuse the same table entries.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(30805)
        MyBase.m_message = StringTable.GetString(29251)
        MyBase.m_toolTip = StringTable.GetString(29251)
        MyBase.m_name = StringTable.GetString(30826)
        MyBase.m_helpID = 1090
        MyBase.m_checked = False
        MyBase.m_bitmap = ToolImageResources.circ_segment
    End Sub

#Region "Einsprung"

    '	FUNCTION: 		OnCreate

    '	Purpose:		Initialize the command:

    Public Overrides Sub OnCreate(ByVal hook As Object)

        ' String tables are initialised here, before the integer table is read.
        StringTables.Initialize()


        ' The command is disabled when 2*A(5) + A(2) + A(9) + 2*A(8) differs from 28. The method
        ' exits before the hook is saved.
        If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then

            m_enabled = False

            Exit Sub
        End If

        If Not hook Is Nothing Then

            ' The hook is saved to the shared context before its type is tested. OnClick uses this
            ' value, so OnCreate has to have run first.
            CogoTools.AppContext.MxApplication = hook

            Dim pMxApplication As ESRI.ArcGIS.ArcMapUI.IMxApplication

            pMxApplication = TryCast(hook, IMxApplication)
            ' Only an IMxApplication hook enables the command. A null hook bypasses this block
            ' entirely.
            If pMxApplication Is Nothing Then


                m_enabled = False
            Else

                m_enabled = True

            End If

        End If

    End Sub

    'FUNCTION:      OnClick()
    '
    'Beschreibung:  "Kreisinstrument" hinzufügen

    Public Overrides Sub OnClick()

        Dim layerNumber As Long
        Dim pDoc As IDocument
        Dim mApp As IApplication

        Dim pCommandBar As ICommandBar

        Dim uID As UID
        uID = New UID

        Try
            ' An empty or incompatible context throws here and is handled by the Catch.
            mApp = CType(CogoTools.AppContext.MxApplication, IApplication)
            pDoc = mApp.Document
            ' The toolbar name comes from entry 28834. With no such bar, OnClick returns and
            ' changes nothing.
            pCommandBar = pDoc.CommandBars.Find(StringTable.GetString(28834))

            If pCommandBar Is Nothing Then Exit Sub

            Dim pCommandItem As ICommandItem
            Dim pCommandBar_Arch As ICommandBar
            Dim ID As Long
            Dim pCommand As ICommandItem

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

            Dim uIDETCollCircP As UID
            uIDETCollCircP = New UID
            uIDETCollCircP.Value = StringTable.GetString(30662)

            ' Each group tool is looked up and deleted in turn, the added tool included. The bar
            ' then ends with exactly one group tool, never a duplicate.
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

            pCommandItem = pCommandBar.Find(uIDETCollCircP, False)


            If Not pCommandItem Is Nothing Then

                pCommandItem.Delete()

            End If

            ' The bar is refreshed before the anchor is located, so its Index accounts for the
            ' removed items.
            pCommandBar.Refresh()

            pCommandBar_Arch = TryCast(pCommandBar.Find(uIDArgchange, False), ICommandBar)
            pCommand = pCommandBar.Find(uIDArgchange, False)
            ' If the anchor is not found, pCommand is Nothing and this throws into the Catch. An
            ' anchor at index 2 puts the new tool at 2 and moves the anchor to 3.
            ID = pCommand.Index


            ' Entry 30532 is inserted here; the returned item is then found again by UID below.
            pCommandItem = pCommandBar.Add(uIDETCollD, ID)

            Dim pCommandItemETCollCircleP As ICommandItem
            pCommandItemETCollCircleP = pCommandBar.Find(uIDETCollD, False)

            If Not pCommandItemETCollCircleP Is Nothing Then

                ' The tool gets a separator in front of it and becomes the current tool, so it is
                ' ready to draw once the bar redraws.
                pCommandItemETCollCircleP.Group = True

                mApp.CurrentTool = pCommandItemETCollCircleP
                pCommandBar.Refresh()

            End If

        Catch ex As Exception

            ' This shows the caught error's description with text entry 29244 and layerNumber in a
            ' message box.
            MsgBox(Err.Description & StringTable.GetString(29244) & CStr(layerNumber))
        End Try
    End Sub

#End Region

End Class
End Namespace
