' Implements an ArcMap command that puts the single-side offset entry on a cross-section toolbar.
' OnCreate checks values from StringTables before it stores the hook in AppContext.MxApplication,
' which is shared with the other offset commands. OnClick uses that shared value to reach the
' document and finds the toolbar by its caption. It removes the single, double and multi offset
' commands it finds there. It then inserts the single command at the OffMenu item's position and
' makes it the current tool, the same steps offDouble and offMulti take with their own UIDs.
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

<ComClass(offSingle.ClassId, offSingle.InterfaceId, offSingle.EventsId), ProgId("CytaRen.offSingle")> _
Public NotInheritable Class offSingle
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "fcfc4d28-04ec-49be-8f68-83f564890661"
    Public Const InterfaceId As String = "9378049e-d59a-4ffe-9b69-a2dbe91c6fc6"
    Public Const EventsId As String = "b8363ce4-ea46-4277-a304-c849cee00179"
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
        ' Braces are doubled so they are emitted literally. The class GUID
        ' fcfc4d28-04ec-49be-8f68-83f564890661 turns into
        ' HKEY_CLASSES_ROOT\CLSID\{fcfc4d28-04ec-49be-8f68-83f564890661} for MxCommands.Register.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key as registration, so unregistering clears the matching category
        ' entry.
        Dim key As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(key)
    End Sub

    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text 
        MyBase.m_caption = "CytaRen.offSingle"   'localizable text 
        MyBase.m_message = "Double Side Cross Section by Off Setting Input Road"    'localizable text 
        MyBase.m_toolTip = "Double Side Cross Section by Off Setting Input Road" 'localizable text 
        MyBase.m_name = "CytaRen.offSingle"  'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        m_helpID = 1031
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.offset_single1
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        StringTables.Initialize()
        ' Initialize is called before IntTableA is read. When twice entry 5, plus entries 2 and 9,
        ' plus twice entry 8 does not total 28, the command is disabled and the method returns
        ' early.
        If Not (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) = 10 + 18) Then
            m_enabled = False
            Exit Sub
        End If

        ' If no hook is passed, nothing is stored and m_enabled is left as it was.
        If hook Is Nothing Then Exit Sub

        ' Stores the hook in shared state before checking its type. OnClick in any of the offset
        ' commands then reads this last stored value.
        AppContext.MxApplication = hook
        Dim pMxApp As IMxApplication
        ' A hook that is not an IMxApplication gives Nothing here and the command stays disabled.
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
            ' Needs a hook stored earlier by OnCreate. If none exists, the next line throws and
            ' the Catch handles it.
            pMxApp = AppContext.MxApplication
            pDocument = pMxApp.Document
            ' Finds the target toolbar by caption. If no bar carries it, the click ends without
            ' changes.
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

            pPMUID.Value = "CytaRen.OffMenu"
            ' pPCUID holds the OffSingle ProgID, the one this command inserts.
            pPCUID.Value = "CytaRen.OffSingle"
            pTCUID.Value = "CytaRen.OffDouble"
            pPSUID.Value = "CytaRen.OffMulti"

            ' Each offset command found on the bar is deleted first, so clicking again leaves only
            ' the newly added copy of this one.
            pCommandItem = pSDocument.Find(pPCUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pCommandItem = pSDocument.Find(pTCUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pCommandItem = pSDocument.Find(pPSUID, True)
            If Not pCommandItem Is Nothing Then pCommandItem.Delete()

            pSDocument.Refresh()

            pCommandBar = TryCast(pSDocument.Find(pPMUID, False), ICommandBar) 'find submenu.
            ' The OffMenu item's index is where the new command goes. If that item is missing,
            ' reading Index from Nothing throws and the message box appears.
            pTempCommandItem = pSDocument.Find(pPMUID, False)
            lIdx = pTempCommandItem.Index

            ' Puts the single offset command at the menu item's former index.
            pSDocument.Add(pPCUID, lIdx)
            ' The follow-up Find supplies the ICommandItem. Group set to True starts a new group
            ' at that item.
            pNewCommandItem = pSDocument.Find(pPCUID, False)
            If pNewCommandItem Is Nothing Then Exit Sub
            pNewCommandItem.Group = True

            ' Activates the inserted item as the current tool, then redraws the bar.
            pMxApp.CurrentTool = pNewCommandItem
            pSDocument.Refresh()
        Catch ex As Exception
            Dim myerr As MsgBoxResult
            ' Shows the Err description with StepNo, which stays 1 for any failure in this method.
            myerr = MsgBox(Err.Description & "     Step " & StepNo, 0)
        End Try
    End Sub

End Class
End Namespace
