' Registers an ArcMap command with COM and with the MxCommands category, and on a click reorders
' the Zendevan.Menu.Edit bar so that the polyline item becomes the current tool. OnCreate must run
' before OnClick. It validates four CogoTools.StringTables entries and puts the hook into the
' shared CogoTools.AppContext.MxApplication, from which OnClick takes the application. OnClick
' deletes whichever of eight listed items are on the bar. It then adds the Zendevan_s_polyline
' item where the Zendevan_HagmarkerMenu item sits, flags it as starting a group and makes it the
' current tool.
Namespace CytaRen

<ComClass(s_polyline.ClassId, s_polyline.InterfaceId, s_polyline.EventsId), System.Runtime.InteropServices.ProgId("CytaRen.s_polyline")> _
Public NotInheritable Class s_polyline
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' ClassId is the CLSID used for the registry key built below, and InterfaceId and EventsId
    ''' feed the ComClass attribute. Editing them moves the registration.
    ''' </summary>
    Public Const ClassId As String = "43e7e35d-176a-4ee1-be45-96e53c2767df"
    Public Const InterfaceId As String = "f9adf01a-60a9-4b03-b56c-ed2cdef2fa37"
    Public Const EventsId As String = "4bbc1b88-6a84-4796-b9c0-c9df6ad1e6f1"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Invoked when the assembly is registered for COM. It files the class under ArcMap's commands
    ''' category.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are literal braces, so for this class the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{43e7e35d-176a-4ee1-be45-96e53c2767df}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' The key text must match the one Unregister builds, so that removal finds the same entry.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Sets the display properties the framework reads. m_name equals the value OnClick gives uid3,
    ''' the item it inserts.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = "Zendevan"
        m_caption = "Tegn polylinje"
        m_message = ""
        m_toolTip = ""
        m_name = "Zendevan_s_polyline"
        m_helpID = 1012
        m_checked = False
        m_bitmap = CogoTools.ToolImageResources.drawPl2
    End Sub

    ''' <summary>
    ''' Called by the framework with the hook before any click. The command stays disabled unless
    ''' the table check passes and the hook is an IMxApplication.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' Loads the tables that IntTableA reads on the next line.
        CogoTools.StringTables.Initialize()
        ' A weighted sum of entries 5, 2, 9 and 8 (entries 5 and 8 counted twice) other than 28
        ' disables the command before the hook is stored.
        If (2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8)) <> 28 Then
            m_enabled = False
            Exit Sub
        End If
        ' With no hook, neither AppContext nor m_enabled is set here.
        If (hook Is Nothing) Then Exit Sub
        ' Shared so that OnClick can reach the application after OnCreate has finished.
        CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
        Dim m_application As ESRI.ArcGIS.ArcMapUI.IMxApplication
        m_application = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

        If (Not m_application Is Nothing) Then
            m_enabled = True
        Else
            m_enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Clears a fixed set of items from Zendevan.Menu.Edit, re-adds this command's item and
    ''' activates it. Errors go to a message box, and removals already done are kept.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim i As Long
        Dim uid2 As New ESRI.ArcGIS.esriSystem.UID
        Try
            Dim uid17, uid18, uid19, uid20, uid11, uid92, uid132 As ESRI.ArcGIS.esriSystem.UID
            Dim my_application As ESRI.ArcGIS.Framework.IApplication
            Dim my_document As ESRI.ArcGIS.Framework.IDocument
            Dim my_commandBar As ESRI.ArcGIS.Framework.ICommandBar
            Dim my_CommandBars1 As ESRI.ArcGIS.Framework.ICommandBar
            Dim uid3, uid4 As ESRI.ArcGIS.esriSystem.UID
            Dim my_CommandItem1 As ESRI.ArcGIS.Framework.ICommandItem
            Dim uidMain As ESRI.ArcGIS.Framework.ICommandItem
            Dim index As Long

            ' Assumes OnCreate has filled AppContext.
            my_application = CogoTools.AppContext.MxApplication
            my_document = my_application.Document
            ' A bar that cannot be found by this name makes the click a no-op.
            my_commandBar = CType(my_document.CommandBars.Find("Zendevan.Menu.Edit", False, False), ESRI.ArcGIS.Framework.ICommandBar)

            If (my_commandBar Is Nothing) Then
                Exit Sub
            End If

            ' The UID Values name bar items. uid18 is the anchor for insertion, uid3 is inserted,
            ' and the rest are removed only.
            uid18 = New ESRI.ArcGIS.esriSystem.UID
            uid18.Value = "Zendevan_HagmarkerMenu"
            uid3 = New ESRI.ArcGIS.esriSystem.UID
            uid3.Value = "Zendevan_s_polyline"
            uid4 = New ESRI.ArcGIS.esriSystem.UID
            uid4.Value = "Zendevan_s_polygon"

            uid17 = New ESRI.ArcGIS.esriSystem.UID
            uid17.Value = "Zendevan_CreateVirksomhedPolygon"

            uid19 = New ESRI.ArcGIS.esriSystem.UID
            uid19.Value = "Zendevan_DatadexPanels"

            uid20 = New ESRI.ArcGIS.esriSystem.UID
            uid20.Value = "Zendevan_EditableFeaturesPanel"

            uid92 = New ESRI.ArcGIS.esriSystem.UID
            uid92.Value = "Zendevan_s_cut_polygon"

            uid11 = New ESRI.ArcGIS.esriSystem.UID
            uid11.Value = "Zendevan_s_spline_command"

            uid132 = New ESRI.ArcGIS.esriSystem.UID
            uid132.Value = "Zendevan_s_rectangle"

            ' All eight items are removed when found, including the polyline item itself. The
            ' later Add therefore leaves one copy however often the command is clicked.
            my_CommandItem1 = my_commandBar.Find(uid3, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid4, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid17, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid19, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid20, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid92, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid11, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            my_CommandItem1 = my_commandBar.Find(uid132, False)
            If Not my_CommandItem1 Is Nothing Then
                my_CommandItem1.Delete()
            End If

            ' Redraws the bar once the deletions are done.
            CType(my_commandBar, ESRI.ArcGIS.Framework.ICommandItem).Refresh()

            my_CommandBars1 = TryCast(my_commandBar.Find(uid18, False), ESRI.ArcGIS.Framework.ICommandBar)

            Dim my_CommandItem3 As ESRI.ArcGIS.Framework.ICommandItem
            ' The insertion index is the Hagmarker item's current position, so the new item lands
            ' just before it. A missing Hagmarker item makes Index throw into the catch.
            my_CommandItem3 = my_commandBar.Find(uid18, False)
            index = my_CommandItem3.Index
            'Insert new command item into Zendevan.Menu.Edit
            my_commandBar.Add(uid3, index)

            ' Searched again because Add returns nothing that is kept here. Nothing means no tool
            ' change.
            uidMain = my_commandBar.Find(uid3, False)
            If (uidMain Is Nothing) Then
                ' Something went wrong.
                Exit Sub
            End If
            ' Starts a group on the bar at this item.
            uidMain.Group = True
            ' Activates the inserted item as the current tool.
            my_application.CurrentTool = uidMain
            CType(my_commandBar, ESRI.ArcGIS.Framework.ICommandItem).Refresh()
        Catch ex As Exception
            ' Shows the caught error's description. The dialog result is ignored, and the method
            ' returns.
            Dim MsgBoxRes As MsgBoxResult = MsgBox(Err.Description & ", " & i)
            Exit Sub

        End Try
    End Sub
End Class

End Namespace
