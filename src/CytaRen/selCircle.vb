' ArcMap command that swaps the circle-selection tool onto the CUSTOM_MENU command bar and
' activates it. OnCreate checks a weighted sum of StringTables.IntTableA entries and then stores
' the hook in AppContext.MxApplication, the shared reference OnClick uses. OnClick clears the
' circle, box, freehand and quadrilateral selection tools and inserts SelectCircle where
' HorizonalSelectionFeedback sits. It then groups the new item, makes it the current tool and
' refreshes the bar. Registration puts the CLSID into the ArcMap commands category through
' MxCommands.
Imports System.Runtime.InteropServices
Imports CogoTools
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geometry
Namespace CytaRen
''' <summary>
''' ComClass makes ClassId the class's GUID. The registry entry is keyed by this CLSID.
''' </summary>
<ComClass(selCircle.ClassId, selCircle.InterfaceId, selCircle.EventsId)> _
<ProgId("CytaRen.selCircle")> _
Public NotInheritable Class selCircle
    Inherits BaseCommand

    Public Const ClassId As String = "7f15f3cd-aa85-440e-9066-1ea63012c3e9"
    ''' <summary>
    ''' These GUIDs identify the class interface and events interface that ComClass generates.
    ''' </summary>
    Public Const InterfaceId As String = "7ccb4e9f-fefe-49bf-84ee-8ed90a4685b9"
    Public Const EventsId As String = "8eaa2632-2f76-4dcb-86ff-8eda7f1e5b26"


    ''' <summary>
    ''' Fills BaseCommand's display fields and uses the select_by_circle icon. m_name, m_message,
    ''' m_toolTip and m_helpID hold the same values as in selBox's constructor.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text
        MyBase.m_caption = "Select by circle"  'localizable text
        MyBase.m_message = "Select by rect" 'localizable text 
        MyBase.m_toolTip = "Select by rect"
        MyBase.m_name = "CytaRen_selBox"
        m_helpID = 1026
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.select_by_circle

    End Sub

    ''' <summary>
    ''' COM registration calls this with this type, and it delegates to the category registration
    ''' below.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces yield literal braces, so regKey becomes
        ' HKEY_CLASSES_ROOT\CLSID\{7f15f3cd-aa85-440e-9066-1ea63012c3e9}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same key as registration, so the category entry Register added is removed.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Unless 2×A(5) + A(2) + A(9) + 2×A(8) over StringTables.IntTableA equals 28, the command
        ' stays disabled and the hook is not stored.
        StringTables.Initialize()
        Dim nCheckSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim nExpected As Integer = 28
        If nCheckSum <> nExpected Then
            m_enabled = False
            Return
        End If
        If Not hook Is Nothing Then
            ' OnClick depends on this shared reference; a Nothing hook leaves both it and
            ' m_enabled untouched.
            AppContext.MxApplication = CType(hook, IMxApplication)

            If TypeOf (hook) Is IMxApplication Then
                m_enabled = True
            Else
                m_enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' SelectCircle is deleted along with the other three shape tools before being re-added, so
    ''' repeated clicks still leave one copy.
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

            ThisStep = 1
            pApp = AppContext.MxApplication

            pDoc = pApp.Document
            pCmdBar = pDoc.CommandBars.Find(CUSTOM_MENU, False, False)

            ' Without a CUSTOM_MENU bar in the document, the click leaves everything as it is.
            If pCmdBar Is Nothing Then Exit Sub
            puID_ET_UID_HorizonalSelectionFeedback = New UIDClass: puID_ET_UID_HorizonalSelectionFeedback.Value = TOOLBAR_ET_UID_HorizonalSelectionFeedback
            puID_ET_UID_SelectCircle = New UIDClass: puID_ET_UID_SelectCircle.Value = TOOLBAR_ET_UID_SelectCircle
            puID_ET_UID_SelectBox = New UIDClass: puID_ET_UID_SelectBox.Value = TOOLBAR_ET_UID_SelectBox
            puID_ET_UID_SelectFreeHand = New UIDClass: puID_ET_UID_SelectFreeHand.Value = TOOLBAR_ET_UID_SelectFreeHand
            puID_ET_UID_SelectQuadrilateral = New UIDClass: puID_ET_UID_SelectQuadrilateral.Value = TOOLBAR_ET_UID_SelectQuadrilateral

            ' Find returns Nothing for an absent tool, and that tool is skipped.
            ' HorizonalSelectionFeedback is not removed because its index is the insertion point.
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
            ' A missing HorizonalSelectionFeedback makes reading Index throw, which lands in the
            ' Catch without adding SelectCircle.
            pcommanditem = pCmdBar.Find(puID_ET_UID_HorizonalSelectionFeedback, False)
            plngIndex = pcommanditem.Index
            ' SelectCircle is inserted at the anchor's index, just before
            ' HorizonalSelectionFeedback.
            pCmdBar.Add(puID_ET_UID_SelectCircle, plngIndex)


            pCmdItemNew = pCmdBar.Find(puID_ET_UID_SelectCircle, False)
            If pCmdItemNew Is Nothing Then Exit Sub

            ' Group = True gives the item a separator before it, and making it CurrentTool
            ' activates it.
            pCmdItemNew.Group = True
            pApp.CurrentTool = pCmdItemNew

            CType(pCmdBar, ICommandItem).Refresh()

        Catch e As Exception
            ' Reports any failure above as the error text followed by ThisStep, which this method
            ' sets to 1.
            MsgBox(Err.Description & "OnClick of " & ThisStep)
        End Try
    End Sub

End Class
End Namespace
