' Implements an ArcMap command that places the multi offset entry on a cross-section toolbar.
' OnCreate runs a check on values from StringTables, and when it passes it stores the hook in the
' shared AppContext.MxApplication. OnClick reads that shared value, locates the toolbar by caption
' and clears out the single, double and multi offset commands it finds. It then adds the multi
' command where the OffMenu item sits and activates it. The sibling offSingle and offDouble
' commands follow the identical sequence with their own UID.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor

Imports CytaRen
Imports CogoTools

Namespace CytaRen

<ComClass(offMulti.ClassId, offMulti.InterfaceId, offMulti.EventsId), ProgId("CytaRen.offMulti")> _
Public NotInheritable Class offMulti
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "50124e64-151d-4a42-8c69-68075a3f7008"
    Public Const InterfaceId As String = "04fec3b3-dccd-4f9c-b5e9-df493647e14c"
    Public Const EventsId As String = "c4d0dec4-a576-4414-8447-a8075494bea0"
#End Region

    ''' <summary> 
    ''' Required method for ArcGIS Component Category registration - 
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary> 
    ''' Required method for ArcGIS Component Category unregistration -
    ''' Do not modify the contents of this method with the code editor.
    ''' </summary>
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Because the braces are doubled, they come out literally. The GUID
        ' 50124e64-151d-4a42-8c69-68075a3f7008 becomes
        ' HKEY_CLASSES_ROOT\CLSID\{50124e64-151d-4a42-8c69-68075a3f7008}, and MxCommands registers
        ' that key.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Uses the same key format as registration, so the entry MxCommands added is the one
        ' removed.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(key)
    End Sub

    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text 
        MyBase.m_caption = "CytaRen.offMulti"   'localizable text 
        MyBase.m_message = "Double Side Cross Section by Off Setting Input Road"    'localizable text 
        MyBase.m_toolTip = "Double Side Cross Section by Off Setting Input Road" 'localizable text 
        MyBase.m_name = "CytaRen.offMulti"  'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        m_helpID = 1120
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.offset_multi
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        StringTables.Initialize()
        ' IntTableA is read only after Initialize. If this weighted sum of four entries is not 28,
        ' the command is disabled and the hook is never stored.
        If Not (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) = 10 + 18) Then
            m_enabled = False
            Exit Sub
        End If

        ' A missing hook ends the method with m_enabled untouched and AppContext unchanged.
        If hook Is Nothing Then Exit Sub

        ' The hook is stored in shared state before being tested. Any later OnClick, here or in a
        ' sibling command, uses the most recently stored hook.
        AppContext.MxApplication = hook
        Dim pMxApp As IMxApplication
        ' TryCast yields Nothing instead of throwing when the hook is not an ArcMap application,
        ' and that Nothing leaves the command disabled.
        pMxApp = TryCast(hook, IMxApplication)
        If Not pMxApp Is Nothing Then
            Me.m_enabled = True
        Else
            Me.m_enabled = False
        End If
    End Sub


    Public Overrides Sub OnClick()
        Dim StepNo As Long
        Dim pSDocument As ICommandBar
        Dim pDocument As IDocument
        Dim pUID As New UID
        Dim pCommandItem As ICommandItem
        Dim pCommandBar As ICommandBar
        Dim lIdx As Long
        Dim pTempCommandItem As ICommandItem
        Dim pMxApp As IApplication
        Try
            StepNo = 1
            ' Relies on a hook stored by some OnCreate. Without one, the Document access fails and
            ' is caught below.
            pMxApp = AppContext.MxApplication

            pDocument = pMxApp.Document

            ' The toolbar is identified by its caption. When no bar has that caption, the click
            ' has no effect.
            pSDocument = pDocument.CommandBars.Find("中山市横断面", False, False)
            If pSDocument Is Nothing Then
                Exit Sub
            End If

            'add toolbar

            Dim pTCUID As New UID
            Dim pPCUID As New UID
            Dim pPSUID As New UID
            Dim pPMUID As New UID
            Dim pNewCommandItem As ICommandItem
            ' pPSUID holds the OffMulti ProgID, and that is the UID inserted further down.
            pPMUID.Value = "CytaRen.OffMenu"
            pPCUID.Value = "CytaRen.OffSingle"
            pTCUID.Value = "CytaRen.OffDouble"
            pPSUID.Value = "CytaRen.OffMulti"

            ' Each of the three offset commands is deleted if found, so re-clicking any of them
            ' does not pile up duplicates.
            pCommandItem = pSDocument.Find(pPCUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pCommandItem = pSDocument.Find(pTCUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pCommandItem = pSDocument.Find(pPSUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pSDocument.Refresh()

            pCommandBar = TryCast(pSDocument.Find(pPMUID, False), ICommandBar) 'find submenu.
            ' The OffMenu item marks the slot to fill. If it is absent, Index is read from Nothing
            ' and the resulting exception ends in the message box.
            pTempCommandItem = pSDocument.Find(pPMUID, False)
            lIdx = pTempCommandItem.Index

            ' Adds the multi offset command at the index taken from the menu item.
            pSDocument.Add(pPSUID, lIdx)
            ' Looking the item up again gives its ICommandItem. Group set to True makes it begin a
            ' group.
            pNewCommandItem = pSDocument.Find(pPSUID, False)
            If pNewCommandItem Is Nothing Then Exit Sub
            pNewCommandItem.Group = True

            ' Activates the newly added item as the current tool.
            pMxApp.CurrentTool = pNewCommandItem

            pSDocument.Refresh()
        Catch ex As Exception
            ' The MsgBox result is not used. Because StepNo is only ever 1, every failure reads
            ' Step 1.
            MsgBox(Err.Description & "     Step " & StepNo, 0)
        End Try
    End Sub

End Class
End Namespace
