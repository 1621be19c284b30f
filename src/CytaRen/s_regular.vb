' ArcMap command that, when clicked, rebuilds one slot on the CUSTOM_MENU command bar and leaves
' the SetHorSplineStep tool there as the active tool. OnCreate has to run first. It checks a
' weighted sum of StringTables.IntTableA entries and stores the hook in the shared
' AppContext.MxApplication, which OnClick later reads. OnClick deletes a fixed set of spline and
' feedback items and inserts SetHorSplineStep at the position of the SetVertSplineStep item. It
' then marks the new item as a group start and selects it as the current tool. COM registration
' files the class's CLSID under the ArcMap commands category through MxCommands.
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
''' ComClass makes ClassId the class's GUID. The command's registry entry is keyed by this
''' CLSID, so changing it drops the command from existing registrations until it is registered
''' again.
''' </summary>
<ComClass(s_regular.ClassId, s_regular.InterfaceId, s_regular.EventsId)> _
<ProgId("CytaRen.s_regular")> _
Public NotInheritable Class s_regular
    Inherits BaseCommand

    Public Const ClassId As String = "7767f2d3-8338-43fe-91fe-d63b653d3791"
    ''' <summary>
    ''' InterfaceId and EventsId become the GUIDs of the class interface and events interface that
    ''' ComClass generates for COM clients.
    ''' </summary>
    Public Const InterfaceId As String = "8cf5b9fd-8536-4b56-946e-f14563f66dd7"
    Public Const EventsId As String = "52f76409-83ff-4d2a-af89-5dd04eaffd86"

    ''' <summary>
    ''' Fills the BaseCommand fields ArcMap reads when it lists the command: category groups it
    ''' under CytaRen when the user customizes, caption and tooltip label it, and m_bitmap takes its
    ''' icon from ToolImageResources.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = "CytaRen" 'localizable text
        MyBase.m_caption = "Draw regular cuved line"  'localizable text
        MyBase.m_message = "rubber band" 'localizable text 
        MyBase.m_toolTip = "rubber band"
        MyBase.m_name = "CytaRen_s_regular"
        m_helpID = 1130
        m_checked = False
        MyBase.m_bitmap = ToolImageResources.hex3

    End Sub

    ''' <summary>
    ''' COM registration runs this with this type, for example through regasm. It only forwards to
    ''' the ArcGIS category registration below.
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
        ' Doubled braces are literal braces in String.Format, so for this class regKey is
        ' HKEY_CLASSES_ROOT\CLSID\{7767f2d3-8338-43fe-91fe-d63b653d3791}. MxCommands.Register
        ' files that key under the ArcMap commands category.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Builds the same CLSID key as registration, so MxCommands.Unregister removes the entry
        ' that Register added.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' StringTables must be initialized before IntTableA is read. Unless 2×A(5) + A(2) + A(9) +
        ' 2×A(8) equals 28, the command is disabled and the hook is not stored.
        StringTables.Initialize()
        Dim nCheckSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
        Dim nExpected As Integer = 28
        If nCheckSum <> nExpected Then
            m_enabled = False
            Return
        End If
        ' When the hook is Nothing, this method touches neither the shared application reference
        ' nor m_enabled.
        If Not hook Is Nothing Then
            ' AppContext.MxApplication is shared state. OnClick takes the application from it
            ' rather than from a hook, so OnClick depends on OnCreate having stored a valid one.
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
    ''' Every click rebuilds the same slot. Existing items are deleted first, including
    ''' SetHorSplineStep itself, so clicking twice still leaves a single SetHorSplineStep item
    ''' rather than two.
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
            Dim puID_ET_UID_HorizontalSpline1 As UID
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
            ' The custom bar is looked up by the CUSTOM_MENU name among the document's command
            ' bars; if it is absent, the click does nothing.
            pCmdBar = pDoc.CommandBars.Find(CUSTOM_MENU, False, False)

            If pCmdBar Is Nothing Then Exit Sub

            ' ICommandBar.Find and Add take UID objects rather than strings, so each command
            ' identifier is wrapped in its own UIDClass.
            puID_ET_UID_SetVertSplineStep = New UIDClass: puID_ET_UID_SetVertSplineStep.Value = TOOLBAR_ET_UID_SetVertSplineStep
            puID_ET_UID_HorizonalSelectionFeedback = New UIDClass: puID_ET_UID_HorizonalSelectionFeedback.Value = TOOLBAR_ET_UID_HorizonalSelectionFeedback
            ' puID_ET_UID_HorizontalSpline1 holds TOOLBAR_ET_UID_HorizontalRegularCoudedLine1, so
            ' that is the item the second deletion below removes.
            puID_ET_UID_HorizontalSpline1 = New UIDClass: puID_ET_UID_HorizontalSpline1.Value = TOOLBAR_ET_UID_HorizontalRegularCoudedLine1
            puID_ET_UID_HorizonalSpline2 = New UIDClass: puID_ET_UID_HorizonalSpline2.Value = TOOLBAR_ET_UID_HorizonalSpline2
            puID_ET_UID_HorizonalSpline3 = New UIDClass: puID_ET_UID_HorizonalSpline3.Value = TOOLBAR_ET_UID_HorizonalSpline3
            puID_ET_UID_HorizonalSpline4 = New UIDClass: puID_ET_UID_HorizonalSpline4.Value = TOOLBAR_ET_UID_HorizonalSpline4
            puID_ET_UID_HorizonalSpline5 = New UIDClass: puID_ET_UID_HorizonalSpline5.Value = TOOLBAR_ET_UID_HorizonalSpline5
            puID_ET_UID_SetHorSplineStep = New UIDClass: puID_ET_UID_SetHorSplineStep.Value = TOOLBAR_ET_UID_SetHorSplineStep
            puID_ET_UID_SetHor2SplineStep = New UIDClass: puID_ET_UID_SetHor2SplineStep.Value = TOOLBAR_ET_UID_SetHor2SplineStep

            ' Eight items are removed if present, and Find returning Nothing skips an absent one.
            ' SetVertSplineStep is not deleted because its position is the insertion point.
            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizonalSelectionFeedback, False)
            If Not pCmdItem Is Nothing Then pCmdItem.Delete()

            pCmdItem = pCmdBar.Find(puID_ET_UID_HorizontalSpline1, False)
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


            ' Redraws the bar once the removals are done, before the anchor's index is read.
            CType(pCmdBar, ICommandItem).Refresh()

            pmxC = TryCast(pCmdBar.Find(puID_ET_UID_SetVertSplineStep, False), ICommandBar)
            ' If SetVertSplineStep is not on the bar, pcommanditem is Nothing and reading Index
            ' throws. The Catch then reports the error and nothing is added.
            pcommanditem = pCmdBar.Find(puID_ET_UID_SetVertSplineStep, False)
            plngIndex = pcommanditem.Index
            ' Add inserts before the item at plngIndex, so the new tool takes the anchor's
            ' position and SetVertSplineStep moves one place later.
            pCmdBar.Add(puID_ET_UID_SetHorSplineStep, plngIndex)

            pCmdItemNew = pCmdBar.Find(puID_ET_UID_SetHorSplineStep, False)

            If pCmdItemNew Is Nothing Then Exit Sub

            ' Group = True marks the item as the start of a group, so ArcMap draws a separator
            ' before it.
            pCmdItemNew.Group = True

            ' Setting the inserted item as CurrentTool means one click both places the tool on the
            ' bar and activates it.
            pApp.CurrentTool = pCmdItemNew

            CType(pCmdBar, ICommandItem).Refresh()


        Catch e As Exception
            ' Any failure above, such as a missing anchor, ends in this message box instead of
            ' propagating to ArcMap.
            MsgBox(Err.Description & "OnClick of " & ThisStep)
        End Try
    End Sub


End Class
End Namespace
