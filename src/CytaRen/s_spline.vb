' ArcMap command that puts the HorizonalSpline2 tool on the CUSTOM_MENU command bar and makes it
' the active tool. The flow matches the other CytaRen bar-swapping commands. OnCreate checks a
' weighted sum of StringTables.IntTableA and, if it matches, stores the hook in
' AppContext.MxApplication. OnClick reads that shared reference, deletes eight known spline and
' feedback items, and inserts HorizonalSpline2 where SetVertSplineStep stands. It then groups the
' new item, selects it and redraws the bar. Registration and unregistration file the CLSID in the
' ArcMap commands category through MxCommands.
Imports System.Runtime.InteropServices
Imports CogoTools
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Namespace CytaRen
''' <summary>
''' ComClass makes ClassId the class's GUID. The registry entry is keyed by this CLSID, so
''' changing it leaves earlier registrations pointing at nothing.
''' </summary>
<ComClass(s_spline.ClassId, s_spline.InterfaceId, s_spline.EventsId)> _
<ProgId("CytaRen.s_spline")> _
Public NotInheritable Class s_spline
    Inherits BaseCommand

    Public Const ClassId As String = "818ccd2f-7fcf-4dc7-ad3e-32101b143536"
    ''' <summary>
    ''' These two GUIDs name the COM class interface and events interface that ComClass generates.
    ''' </summary>
    Public Const InterfaceId As String = "b4146b56-55d7-4c18-867f-d60510ee3a81"
    Public Const EventsId As String = "365f82f7-e11e-4254-a07d-cc92a6e79739"


    ''' <summary>
    ''' Sets the BaseCommand fields ArcMap shows for this command: the CytaRen category, the
    ''' caption, and the tooltip and status message text. It also sets a help ID and the
    ''' draw_spline1 icon from ToolImageResources.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text
        MyBase.m_caption = "Add spline"  'localizable text
        MyBase.m_message = "rubber band" 'localizable text 
        MyBase.m_toolTip = "rubber band"
        MyBase.m_name = "CytaRen_s_spline"
        m_helpID = 1014
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.draw_spline1

    End Sub

    ''' <summary>
    ''' COM registration calls this with this type; it delegates to the ArcGIS category
    ''' registration.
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
        ' With the doubled braces read as literal braces, regKey becomes
        ' HKEY_CLASSES_ROOT\CLSID\{818ccd2f-7fcf-4dc7-ad3e-32101b143536}, the key
        ' MxCommands.Register places in the ArcMap commands category.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Produces the same key as registration, so Unregister removes the matching category
        ' entry.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' IntTableA is read only after StringTables.Initialize. If 2×A(5) + A(2) + A(9) + 2×A(8)
        ' is not 28, the command stays disabled and returns before the hook is stored.
        StringTables.Initialize()
        Dim nCheckSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim nExpected As Integer = 28
        If nCheckSum <> nExpected Then
            m_enabled = False
            Return
        End If
        ' With a Nothing hook, neither AppContext.MxApplication nor m_enabled is changed here.
        If Not hook Is Nothing Then
            ' OnClick reads the application back from this shared field, so this assignment must
            ' happen before the command is clicked.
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
    ''' Each click leaves exactly one HorizonalSpline2 on the bar. It is among the items deleted
    ''' first, so a repeated click removes the old copy before adding the new one.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim ThisStep As Long
        Dim pCmdItem As ICommandItem

        Try
            Dim pCmdBar As ICommandBar
            Dim pDoc As IDocument
            Dim pApp As IApplication
            Dim pUID As UID = New UIDClass
            Dim puID_ET_UID_SetVertSplineStep As UID
            Dim puID_ET_UID_HorizonalSelectionFeedback As UID
            Dim puID_ET_UID_HorizonalSpline1 As UID
            Dim puID_ET_UID_HorizonalSpline2 As UID
            Dim puID_ET_UID_HorizonalSpline3 As UID
            Dim puID_ET_UID_HorizonalSpline4 As UID
            Dim puID_ET_UID_HorizonalSpline5 As UID
            Dim puID_ET_UID_SetHorSplineStep As UID
            Dim puID_ET_UID_SetHor2SplineStep As UID
            Dim pmxC As ICommandBar
            Dim plngIndex As Long
            Dim pcommanditem As ICommandItem
            Dim pCmdItemNew As ICommandItem

            pApp = AppContext.MxApplication

            pDoc = pApp.Document
            ' When no bar named CUSTOM_MENU exists in the document, the method leaves without
            ' changing anything.
            pCmdBar = pDoc.CommandBars.Find(CUSTOM_MENU, False, False)

            If pCmdBar Is Nothing Then Exit Sub

            ' Find and Add work with UID objects, so each identifier string gets its own UIDClass.
            puID_ET_UID_SetVertSplineStep = New UIDClass: puID_ET_UID_SetVertSplineStep.Value = TOOLBAR_ET_UID_SetVertSplineStep
            puID_ET_UID_HorizonalSelectionFeedback = New UIDClass: puID_ET_UID_HorizonalSelectionFeedback.Value = TOOLBAR_ET_UID_HorizonalSelectionFeedback
            ' puID_ET_UID_HorizonalSpline1 is loaded with
            ' TOOLBAR_ET_UID_HorizontalRegularCoudedLine1, and the deletion that uses it removes
            ' that item.
            puID_ET_UID_HorizonalSpline1 = New UIDClass: puID_ET_UID_HorizonalSpline1.Value = TOOLBAR_ET_UID_HorizontalRegularCoudedLine1
            puID_ET_UID_HorizonalSpline2 = New UIDClass: puID_ET_UID_HorizonalSpline2.Value = TOOLBAR_ET_UID_HorizonalSpline2
            puID_ET_UID_HorizonalSpline3 = New UIDClass: puID_ET_UID_HorizonalSpline3.Value = TOOLBAR_ET_UID_HorizonalSpline3
            puID_ET_UID_HorizonalSpline4 = New UIDClass: puID_ET_UID_HorizonalSpline4.Value = TOOLBAR_ET_UID_HorizonalSpline4
            puID_ET_UID_HorizonalSpline5 = New UIDClass: puID_ET_UID_HorizonalSpline5.Value = TOOLBAR_ET_UID_HorizonalSpline5
            puID_ET_UID_SetHorSplineStep = New UIDClass: puID_ET_UID_SetHorSplineStep.Value = TOOLBAR_ET_UID_SetHorSplineStep
            puID_ET_UID_SetHor2SplineStep = New UIDClass: puID_ET_UID_SetHor2SplineStep.Value = TOOLBAR_ET_UID_SetHor2SplineStep

            ' Every item in this group is deleted only if Find returns it. SetVertSplineStep is
            ' kept because its index decides where the new tool goes.
            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSelectionFeedback, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSpline1, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSpline2, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSpline3, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSpline4, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSpline5, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_SetHorSplineStep, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_SetHor2SplineStep, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()


            ' Redraws the bar after the deletions and before the anchor's index is taken.
            CType(pCmdBar, ICommandItem).Refresh()

            pmxC = TryCast(pCmdBar.Find(puID_ET_UID_SetVertSplineStep, False), ICommandBar)
            ' A missing SetVertSplineStep leaves pcommanditem as Nothing. Reading Index then
            ' throws into the Catch below, so nothing is inserted.
            pcommanditem = pCmdBar.Find(puID_ET_UID_SetVertSplineStep, False)
            plngIndex = pcommanditem.Index
            ' Inserting at the anchor's index puts HorizonalSpline2 just before SetVertSplineStep.
            pCmdBar.Add(puID_ET_UID_HorizonalSpline2, plngIndex)

            pCmdItemNew = pCmdBar.Find(puID_ET_UID_HorizonalSpline2, False)

            If pCmdItemNew Is Nothing Then Exit Sub

            ' Group = True starts a group at the new item, so a separator appears before it.
            ' Making it CurrentTool activates it immediately.
            pCmdItemNew.Group = True
            pApp.CurrentTool = pCmdItemNew

            CType(pCmdBar, ICommandItem).Refresh()

        Catch e As Exception
            ' Errors from any step above, a missing anchor among them, are shown in a message box
            ' rather than raised to ArcMap.
            MsgBox(Err.Description & "OnClick of " & ThisStep)
        End Try
    End Sub

End Class
End Namespace
