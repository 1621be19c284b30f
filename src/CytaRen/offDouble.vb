' Implements an ArcMap command that puts the double-side offset entry into a fixed slot on a
' cross-section toolbar. OnCreate checks values from StringTables, and when that check passes it
' stores the hook in AppContext.MxApplication. OnClick later reads that shared value to reach the
' document. OnClick finds the toolbar by its caption and deletes any of the three offset commands
' it finds there. It then inserts this command at the position of the OffMenu item and makes it
' the current tool. offSingle and offMulti run the same steps, each inserting its own UID instead.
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

<ComClass(offDouble.ClassId, offDouble.InterfaceId, offDouble.EventsId), _
ProgId("CytaRen.offDouble")> _
Public NotInheritable Class offDouble
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4f483770-aea8-4f29-a6c7-193e6811a728"
    Public Const InterfaceId As String = "ad299cc6-e396-42e8-bcfb-dc4f1446ec81"
    Public Const EventsId As String = "93bf445c-a1cd-4d3d-82ea-c85680337299"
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
        ' The doubled braces in the format string produce literal braces, so the class GUID
        ' 4f483770-aea8-4f29-a6c7-193e6811a728 gives
        ' HKEY_CLASSES_ROOT\CLSID\{4f483770-aea8-4f29-a6c7-193e6811a728}, which is the key
        ' MxCommands registers.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key as registration, so unregistering removes exactly the entry that was
        ' added.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(key)
    End Sub

    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text 
        MyBase.m_caption = "CytaRen.offDouble"   'localizable text 
        MyBase.m_message = "Double Side Cross Section by Off Setting Input Road"    'localizable text 
        MyBase.m_toolTip = "Double Side Cross Section by Off Setting Input Road" 'localizable text 
        MyBase.m_name = "CytaRen.offDouble"  'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        m_helpID = 1032
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.offset_multi1
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        StringTables.Initialize()
        ' StringTables.Initialize runs before the table is read. The command stays disabled unless
        ' this weighted sum of IntTableA entries equals 28. On a mismatch the method returns
        ' before the hook is stored.
        If Not (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) = 10 + 18) Then
            m_enabled = False
            Exit Sub
        End If

        ' With no hook, the method returns without changing m_enabled or storing anything.
        If hook Is Nothing Then Exit Sub

        ' The hook goes into shared AppContext before the type test. OnClick here and in the
        ' sibling commands reads whichever hook was stored last.
        AppContext.MxApplication = hook

        ' Enables the command only when the hook implements IMxApplication, as the ArcMap
        ' application object does.
        If TypeOf hook Is IMxApplication Then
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
            ' Depends on OnCreate having stored the application. If nothing was stored, reading
            ' Document throws and the Catch reports it.
            pMxApp = AppContext.MxApplication

            pDocument = pMxApp.Document
            ' Finds the target bar by its caption. If that bar is not open, the click does
            ' nothing.
            pSDocument = pDocument.CommandBars.Find("中山市横断面", False, False)
            If pSDocument Is Nothing Then Exit Sub

            'add toolbar

            Dim pTCUID As New UID
            Dim pPCUID As New UID
            Dim pPSUID As New UID
            Dim pPMUID As New UID
            Dim pNewCommandItem As ICommandItem
            pPMUID.Value = "CytaRen.OffMenu"
            pPCUID.Value = "CytaRen.OffSingle"
            pTCUID.Value = "CytaRen.OffDouble"
            pPSUID.Value = "CytaRen.OffMulti"

            ' Deletes the single, double and multi offset commands if present, so repeated clicks
            ' do not stack copies of them.
            pCommandItem = pSDocument.Find(pPCUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pCommandItem = pSDocument.Find(pTCUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pCommandItem = pSDocument.Find(pPSUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pSDocument.Refresh()

            pCommandBar = TryCast(pSDocument.Find(pPMUID, False), ICommandBar) 'find submenu.
            ' The OffMenu item's position becomes the insertion point. If that menu is not on the
            ' bar, Find returns Nothing, reading Index throws, and the Catch shows the error.
            pTempCommandItem = pSDocument.Find(pPMUID, False)
            lIdx = pTempCommandItem.Index

            ' Inserts the double-side command at the index the menu item occupied.
            pSDocument.Add(pTCUID, lIdx)
            ' Looks up the inserted item to get its ICommandItem. Setting Group to True makes it
            ' start a new group on the bar.
            pNewCommandItem = pSDocument.Find(pTCUID, False)
            If pNewCommandItem Is Nothing Then Exit Sub
            pNewCommandItem.Group = True

            ' Makes the new item the active tool, so the next map interaction goes to it.
            pMxApp.CurrentTool = pNewCommandItem

            pSDocument.Refresh()

        Catch ex As Exception
            Dim myerr As MsgBoxResult
            ' StepNo is assigned only once, so every error is shown as Step 1 after the Err
            ' description.
            myerr = MsgBox(Err.Description & "     Step " & StepNo, 0)
        End Try
    End Sub

End Class
End Namespace
