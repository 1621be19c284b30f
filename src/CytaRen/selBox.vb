' ArcMap command that installs the box-selection tool on the CUSTOM_MENU command bar and activates
' it. OnCreate checks a weighted sum of StringTables.IntTableA and, if it matches, keeps the hook
' in AppContext.MxApplication for OnClick to use. OnClick deletes the four selection-shape tools
' (circle, box, freehand, quadrilateral) and inserts SelectBox at the position of the
' HorizonalSelectionFeedback item. It then marks the new item as a group start, makes it the
' current tool and refreshes the bar. COM registration places the CLSID in the ArcMap commands
' category through MxCommands.
Imports System.Runtime.InteropServices
Imports CogoTools
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI

Namespace CytaRen
''' <summary>
''' ComClass makes ClassId the class's GUID. The registry entry uses this CLSID, so changing it
''' leaves old registrations orphaned.
''' </summary>
<ComClass(selBox.ClassId, selBox.InterfaceId, selBox.EventsId)> _
<ProgId("CytaRen.selBox")> _
Public NotInheritable Class selBox
    Inherits BaseCommand

    Public Const ClassId As String = "09c11a94-d1cc-417c-9b5b-53e1ecef5d41"
    ''' <summary>
    ''' InterfaceId and EventsId give the GUIDs ComClass assigns to the generated class interface
    ''' and events interface.
    ''' </summary>
    Public Const InterfaceId As String = "badb4a50-f758-4ce9-a6c1-ec6b150b9b41"
    Public Const EventsId As String = "1cc4b691-81f7-4c69-be93-00b9d470c9c2"


    ''' <summary>
    ''' Populates the display fields BaseCommand exposes to ArcMap: category, caption, status
    ''' message, tooltip, help ID and the select_by_rect icon.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text
        MyBase.m_caption = "Select by rect"  'localizable text
        MyBase.m_message = "Select by rect" 'localizable text 
        MyBase.m_toolTip = "Select by rect"
        MyBase.m_name = "CytaRen_selBox"
        m_helpID = 1026
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.select_by_rect

    End Sub

    ''' <summary>
    ''' Invoked during COM registration with this type; passes it to the ArcGIS category
    ''' registration.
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
        ' String.Format turns the doubled braces into literal ones, giving
        ' HKEY_CLASSES_ROOT\CLSID\{09c11a94-d1cc-417c-9b5b-53e1ecef5d41} for this class.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Uses the same key format as registration, so the matching category entry is removed.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The command is disabled unless 2×A(5) + A(2) + A(9) + 2×A(8) over StringTables.IntTableA
        ' equals 28. In that case the method also returns before storing the hook.
        StringTables.Initialize()
        Dim nCheckSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim nExpected As Integer = 28
        If nCheckSum <> nExpected Then
            m_enabled = False
            Return
        End If
        If Not hook Is Nothing Then
            ' Stored in shared AppContext state that OnClick reads; with a Nothing hook, nothing
            ' is stored and m_enabled is left as it was.
            AppContext.MxApplication = CType(hook, IMxApplication)

            'Disable if it is not ArcMap
            If TypeOf (hook) Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' Repeated clicks do not stack copies, because SelectBox is one of the four items deleted
    ''' before it is added again.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim ThisStep As Long
        Dim pCmdItem As ICommandItem
        Try
            Dim pCmdBar As ICommandBar
            Dim pDoc As IDocument
            Dim pApp As IApplication
            Dim pUID As UID = New UIDClass
            Dim puID_ET_UID_HorizonalSelectionFeedback As UID
            Dim puID_ET_UID_SelectCircle As UID
            Dim puID_ET_UID_SelectBox As UID
            Dim puID_ET_UID_SelectFreeHand As UID
            Dim puID_ET_UID_SelectQuadrilateral As UID
            Dim pmxC As ICommandBar
            Dim plngIndex As Long
            Dim pcommanditem As ICommandItem
            Dim pCmdItemNew As ICommandItem

            ' ThisStep is set before any ArcObjects call so the error message carries a step
            ' number; 1 is the only value this method gives it.
            ThisStep = 1
            pApp = AppContext.MxApplication

            pDoc = pApp.Document
            pCmdBar = pDoc.CommandBars.Find(CUSTOM_MENU, False, False)

            If pCmdBar Is Nothing Then Exit Sub

            puID_ET_UID_HorizonalSelectionFeedback = New UIDClass: puID_ET_UID_HorizonalSelectionFeedback.Value = TOOLBAR_ET_UID_HorizonalSelectionFeedback
            puID_ET_UID_SelectCircle = New UIDClass: puID_ET_UID_SelectCircle.Value = TOOLBAR_ET_UID_SelectCircle
            puID_ET_UID_SelectBox = New UIDClass: puID_ET_UID_SelectBox.Value = TOOLBAR_ET_UID_SelectBox
            puID_ET_UID_SelectFreeHand = New UIDClass: puID_ET_UID_SelectFreeHand.Value = TOOLBAR_ET_UID_SelectFreeHand
            puID_ET_UID_SelectQuadrilateral = New UIDClass: puID_ET_UID_SelectQuadrilateral.Value = TOOLBAR_ET_UID_SelectQuadrilateral

            ' Any of the four selection tools present on the bar is removed, and absent ones are
            ' skipped. HorizonalSelectionFeedback stays because it marks the insertion point.
            pCmdItem = pCmdBar.Find(puID_ET_UID_SelectCircle, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_SelectBox, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_SelectFreeHand, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_SelectQuadrilateral, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            CType(pCmdBar, ICommandItem).Refresh()


            pmxC = TryCast(pCmdBar.Find(puID_ET_UID_HorizonalSelectionFeedback, False), ICommandBar)
            ' If HorizonalSelectionFeedback is not on the bar, reading Index throws and the Catch
            ' reports it; SelectBox is then not added.
            pcommanditem = pCmdBar.Find(puID_ET_UID_HorizonalSelectionFeedback, False)
            plngIndex = pcommanditem.Index
            ' Adding at the anchor's index puts SelectBox just before HorizonalSelectionFeedback.
            pCmdBar.Add(puID_ET_UID_SelectBox, plngIndex)


            pCmdItemNew = pCmdBar.Find(puID_ET_UID_SelectBox, False)
            If pCmdItemNew Is Nothing Then Exit Sub

            ' Starts a new group at the inserted item, so ArcMap draws a separator before it. The
            ' item then becomes the active tool.
            pCmdItemNew.Group = True
            pApp.CurrentTool = pCmdItemNew

            CType(pCmdBar, ICommandItem).Refresh()

        Catch e As Exception
            ' Failures anywhere above end in this message box, which shows the error text followed
            ' by the step number.
            MsgBox(Err.Description & "OnClick of " & ThisStep)
        End Try
    End Sub

End Class
End Namespace
