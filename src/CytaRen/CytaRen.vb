Imports System.Runtime.InteropServices
Imports ET_GT = ET_GeoTools110_B.GeoTools.Installer
Namespace CytaRen
#Region "MyNewMenu: a Menu for ArcMap"
    <ComClass(ETGRMenu.ClassId, ETGRMenu.InterfaceId, ETGRMenu.EventsId), ProgId("CytaRen.ETGRMenu")> _
    Public NotInheritable Class ETGRMenu　'For ArcMap
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseMenu

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "d5a49144-13bb-4a66-9238-78f7efd236f5"
        Public Const InterfaceId As String = "67b0128d-128f-451c-ae9b-e359ec2a3b20"
        Public Const EventsId As String = "425e4a63-6336-4a64-8d2e-8944ae1f807f"
#End Region


        ' A creatable COM class must have a Public Sub New() 
        ' with no parameters, otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            MyBase.New()

            ' Items are added by ProgID or by a "GUID.Name" string, and each is shown in the order
            ' it is added here.
            MyBase.AddItem("MainFramAddIn.ClsModeMenu")
            ' The GUID and name are joined with a dot to form the item identifier.
            MyBase.AddItem(ClsHelpCmd_Guid & "." & ClsHelpCmd_Name)
            MyBase.AddItem(ET_GT.RenveTia100_Dll_Guid & "." & ET_GT.RenveTia100_Dll_Name)
        End Sub

        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)

            ' The doubled braces in the format string produce literal braces, e.g.
            ' HKEY_CLASSES_ROOT\CLSID\{d5a49144-13bb-4a66-9238-78f7efd236f5}.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' A menu is a command bar, so it registers under MxCommandBars and not MxCommands.
            ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(regKey)

        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)

            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' This must build the same key as registration so the category entry is removed.
            ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(regKey)

        End Sub

        ' Preserve the caption even if it is localized. 
        Public Overrides ReadOnly Property Caption() As String
            Get
                Return "ET GeoTools"
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "ETMyNewMenu"
            End Get
        End Property

    End Class
#End Region

#Region "ETGRNameCombo (ComboBox for ArcMap)"
    <ComClass(ETGRNameCombo.ClassId, ETGRNameCombo.InterfaceId, ETGRNameCombo.EventsId), ProgId("CytaRen.ETGRNameCombo")> _
    Public NotInheritable Class ETGRNameCombo
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool
        Implements ESRI.ArcGIS.SystemUI.IToolControl

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "9b2a0af0-da67-4c2e-ac29-28301b2168e1"
        Public Const InterfaceId As String = "76fe4af4-0299-4a96-9fad-c9ecf0635fc2"
        Public Const EventsId As String = "0499c292-d492-4e43-94ee-aa8df765f5e3"
#End Region

        Private _docEvents As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_Event
        Private _activeViewEvents As ESRI.ArcGIS.Carto.IActiveViewEvents_Event
        Private _mxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Private _map As ESRI.ArcGIS.Carto.IMap

        ' A creatable COM class must have a Public Sub New() 
        ' with no parameters, otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            MyBase.New()

            ' The category groups the tool in the host's customize dialog; the name must stay
            ' unique and unlocalized.
            MyBase.m_category = ET_GT.ET_GeoToolsCategory 'localizable text 
            MyBase.m_caption = ET_GT.ETGRNCb_ToolCaption    'localizable text (.dll中的資源檔)
            MyBase.m_message = ET_GT.ETGRNCb_ToolTip    'localizable text  (.dll中的資源檔)
            MyBase.m_toolTip = ET_GT.ETGRNCb_ToolTip    'localizable text   (.dll中的資源檔)
            MyBase.m_name = ET_GT.ETGRNCb_ToolName   'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
            MyBase.m_helpID = 1056
            MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath

        End Sub

#Region "Registration"
        'Register xxxCommand to Framework Category by automatically add GUID,And automatically call RegisterFunction function.
        <ComRegisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support        
            ArcGISCategoryRegistration(registerType)
        End Sub
#End Region

        <ComUnregisterFunction()> _
        <ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The combo box is a tool rather than a bar, so it registers under MxCommands, unlike
            ' the menu and toolbars.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
        End Sub

        ''' <summary>
        ''' Occurs when this command is created 
        ''' </summary>
        ''' <param name="hook">Instance of the application</param>
        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                'Initialize Check
                CogoTools.StringTables.Initialize()
                ' StringTables.Initialize must run before this line, because the sum reads entries
                ' that Initialize fills.
                Dim checkValue As Integer = (2 * CogoTools.StringTables.IntTableA(5)) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + (2 * CogoTools.StringTables.IntTableA(8))
                ' The weighted sum of four StringTables.IntTableA entries must equal 28; on any
                ' other value the tool is marked disabled and OnCreate returns before the hook is
                ' stored, so AppContext keeps no application reference.
                If checkValue <> 28 Then
                    MyBase.m_enabled = False
                    Exit Sub
                End If

                ' A Nothing hook skips all assignment and leaves m_enabled untouched.
                If Not hook Is Nothing Then
                    'Hook ArcMap
                    Dim pMxApp As ESRI.ArcGIS.ArcMapUI.IMxApplication
                    ' TryCast yields Nothing instead of throwing when the host is not ArcMap, so
                    ' the tool is disabled rather than failing in the Catch below.
                    pMxApp = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    If pMxApp Is Nothing Then
                        MyBase.m_enabled = False
                    Else

                        'Assigning value;
                        CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                        _mxDoc = CType(CType(hook, ESRI.ArcGIS.Framework.IApplication).Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
                        CogoTools.AppContext.AppSession.G_MXDocument = _mxDoc
                        ' The same hook object is stored a second time under its framework
                        ' IApplication interface for code that needs the generic application.
                        CogoTools.AppContext.AppSession.G_AppFWDocument = CType(hook, ESRI.ArcGIS.Framework.IApplication)
                    End If

                End If
            Catch ex As System.Exception
                ' Any failure during start-up, including inside StringTables.Initialize, is
                ' reported in a message box and not rethrown to the host.
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Create Module Error")
            End Try
        End Sub

        Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
            Get
                Dim k As Integer
                k = CogoTools.AppContext.AppSession.Handle.ToInt32
                ' The host embeds the control through this window handle, so ETG_cbGRName must
                ' already exist whenever the host reads hWnd.
                Return CogoTools.AppContext.AppSession.ETG_cbGRName.Handle.ToInt32
            End Get
        End Property

        ''' <summary>
        ''' Only standard toolbars accept the control; for every other bar type the function ends
        ''' without Return and yields False, which refuses the drop.
        ''' </summary>
        Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
            'Called when the tool is dropped from a toolbar
            'Return false to prevent the tool from dropping
            Select Case barType
                Case ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar
                    Return True
            End Select
        End Function

        Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus
            'Called when the ITool loses or gains focus
        End Sub

        ''' <summary>
        ''' This always reports True and does not read m_enabled.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Occurs when this tool is executed
        ''' </summary>
        Public Overrides Sub OnClick()

        End Sub
        ''' <summary>
        ''' Wait for Help Event to Active
        ''' </summary>
        ''' <remarks>Automatically tie to KeyUp Event</remarks>
        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
            ' Any exception from showing help is swallowed, so a key press never raises an error
            ' into the host.
            Try
                ' Only F2 opens help, with topic id 0 and an empty topic string; other keys and
                ' all Shift states are ignored.
                If keyCode = System.Windows.Forms.Keys.F2 Then
                    Dim helpTopic As String = ""
                    CogoTools.AppContext.ET_ShowHelp(0, helpTopic)
                End If
            Catch ex As Exception

            End Try
        End Sub
        ' Automatically tie to KeyDown Event
        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

        End Sub
        ' Automatically tie to MouseDown Event
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        End Sub
        ' Automatically tie to MouseMove Event
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        End Sub
        ' Automatically tie to MouseUp Event
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        End Sub


    End Class
#End Region

#Region "NodePolyline Def Class"
    ''' <summary>
    ''' This holds a polyline together with the names of its start and end nodes. It does no
    ''' validation, so either node name may be Nothing or empty.
    ''' </summary>
    Public Class NodePolyline
        Protected _polyline As ESRI.ArcGIS.Geometry.IPolyline
        Protected _fromNode As String
        Protected _toNode As String
        ''' <summary>
        ''' The parameterless constructor leaves the polyline and both node names Nothing until the
        ''' properties are set.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The polyline reference is stored as passed.
        ''' </summary>
        Public Sub New(ByVal pl As ESRI.ArcGIS.Geometry.IPolyline, ByVal fromNode As String, ByVal toNode As String)
            _polyline = pl
            _fromNode = fromNode
            _toNode = toNode
        End Sub

        Public Property Polyline() As ESRI.ArcGIS.Geometry.IPolyline
            Get
                Return _polyline
            End Get
            Set(ByVal value As ESRI.ArcGIS.Geometry.IPolyline)
                _polyline = value
            End Set
        End Property

        Public Property fromNode() As String
            Get
                Return _fromNode
            End Get
            Set(ByVal value As String)
                _fromNode = value
            End Set
        End Property

        Public Property toNode() As String
            Get
                Return _toNode
            End Get
            Set(ByVal value As String)
                _toNode = value
            End Set
        End Property

    End Class

#End Region

#Region "MyNewToolbar: A Toolbar for ArcMap"
    <ComClass(ETGRToolbar.ClassId, ETGRToolbar.InterfaceId, ETGRToolbar.EventsId), _
     ProgId("CytaRen.ETGRToolbar")> _
    Public NotInheritable Class ETGRToolbar 'and implements the IToolbarDef interface
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "c042e765-046f-4587-ab18-d4e67796d7f2"
        Public Const InterfaceId As String = "e2096370-6860-497a-ade5-e7c89b7c0528"
        Public Const EventsId As String = "3047b8e7-9acc-4c70-b3d8-452f7094f567"

#End Region

        ' A creatable COM class must have a Public Sub New() 
        ' with no parameters, otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            MyBase.New()
#Region "New Command Class"
            ' Items are listed in display order; each ProgID must match a registered class
            ' exactly, because the string is the only link.
            MyBase.AddItem("CytaRen.ETGTDataStandard")
            ' The name combo box is placed on this toolbar by its ProgID.
            MyBase.AddItem("CytaRen.ETGRNameCombo")
            MyBase.AddItem("CytaRen.ETGRESNodeCmd")
            MyBase.AddItem("CytaRen.ETGRDijNodeCmd")
            MyBase.AddItem("CytaRen.ETGRDijLineCmd")
            MyBase.AddItem("CytaRen.ETGRKruNodeCmd")
            MyBase.AddItem("CytaRen.ETGRKruLineCmd")
            MyBase.AddItem("CytaRen.ETGRRevNodeCmd")
            MyBase.AddItem("CytaRen.ETGRRevLineCmd")
            MyBase.AddItem("CytaRen.ETGRTestCmd")
            MyBase.AddItem("CytaRen.ETGTXY2LLCmd")
            MyBase.AddItem("CytaRen.ETGRTsetCmd")
            MyBase.AddItem("CytaRen.ETGRTestEngCmd")
            MyBase.AddItem("CytaRen.ETGRTestcmCmd")
            MyBase.AddItem("")
#End Region

        End Sub

        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)

            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(regKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)

            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(regKey)

        End Sub

        Public Overrides ReadOnly Property Caption() As String
            Get
                'Preserve the caption even if it is localized. 
                Return "ET GeoTools Toolbar"
            End Get
        End Property

        ''' <summary>
        ''' This toolbar and ETGTMainToolbar share the same caption, so only Name tells them apart.
        ''' </summary>
        Public Overrides ReadOnly Property Name() As String
            Get
                Return "ETMyNewToolbar"

            End Get
        End Property

    End Class
#End Region

#Region "MainToolbar Def Class"
    <ComClass(ETGTMainToolbar.ClassId, ETGTMainToolbar.InterfaceId, ETGTMainToolbar.EventsId), _
     ProgId("CytaRen.ETGTMainToolbar")> _
    Public NotInheritable Class ETGTMainToolbar '和 接口 IToolbar 實現了界面工具定義。
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseToolbar
#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If they change,existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "b622c6e8-0ea5-4ff7-b07e-1547d2a6a4f8"
        Public Const InterfaceId As String = "9d96a4f8-99bc-4601-b222-c04f08f67d12"
        Public Const EventsId As String = "7a8564d4-7ff3-46a2-acea-24dbf2287e06"
#End Region

        ' A creatable COM class must have a Public Sub New() 
        ' with no parameters, otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            MyBase.New()
            '新指令類 必須新增至此此處，才能在此toolbar找到它們

#Region "Load ET GeoTools110 commands"

            MyBase.AddItem("CytaRen.ETGTTestCmd")
            MyBase.AddItem("CytaRen.ETGTHelpCmd")

            ' BeginGroup starts a new group at the next item added, so each call must come before
            ' the first item of its group.
            MyBase.BeginGroup()
            ' These ProgIDs come from the installer constants so they stay in step with the
            ' registered command classes.
            MyBase.AddItem(ET_GT.ZoomInCmd1_progID) 'ETGTZoomInCmd 
            MyBase.AddItem(ET_GT.ZoomOutCmd1_progID) 'ETGTZoomOutCmd 
            MyBase.BeginGroup()
            MyBase.AddItem(ET_GT.PanCmd1_progID)   'ETGTPanCmd
            MyBase.AddItem(ET_GT.FullExtentCmd1_progID)  'ETGTFullExtentCmd
            MyBase.AddItem("")
            MyBase.AddItem("")
            MyBase.BeginGroup()
            MyBase.AddItem(ET_GT.NewETGTExploreCmd_ProgID) 'ETGTExploreCmd
            MyBase.AddItem(ET_GT.NewETGTAddXYCmd_ProgID) 'ETGTAddXYCmd
            MyBase.AddItem(ET_GT.NewETGTAddAdjXYCmd_ProgID) 'ETGTAddAdjXYCmd
            MyBase.AddItem(ET_GT.NewETGTAddfXYCmd_ProgID) 'ETGTAddfXYCmd Database
            MyBase.AddItem(ET_GT.NewETGTAddLLXYCmd_ProgID) 'ETGTAddLLXYCmd Database
            MyBase.AddItem(ET_GT.NewETGTAddLLMCmd_ProgID)  'ETGTAddLLMCmd Database
            MyBase.AddItem(ET_GT.NewETGTQueryCmd_ProgID) 'ETGTQueryCmd Database
            MyBase.AddItem(ET_GT.CreateDeviceLabelCmd_ProgID) 'ETGTCreateDeviceLabelCmd Event Command

            'ETGeoTool Main Tool DLL Advanced Tool Command 
            MyBase.BeginGroup()

            MyBase.AddItem(ET_GT.AdvancedCADDToolsCmd1_1_0) 'ETGTAdvancedCADDToolsCmd
            MyBase.AddItem("")
#End Region

            BeginGroup()
            ' This ProgID is a fixed literal and must match the registered command exactly.
            AddItem("ETSPLib_FC2CFE89_D739_43b9_89EC_E51905F05B6A_Command.ETSPLAdvancedCmd")
            AddItem("")

#Region "Smart Pipeline Node/Line Command"
            '//1. Kruskal Algorithm for solving Smart Pipeline import Data (ETGRKruNodeCmd(ESEvent), ETGRKruLineCmd)
            BeginGroup()
            ' The node command is added before the line command so the two appear side by side in
            ' that order.
            AddItem(ET_GT.CadxNodeCommand_ProgID)       'ETGRKruNodeCmd (XP_Kruskal_Algo)
            AddItem(ET_GT.CadxLineCommand_ProgID)       'ETGRKruLineCmd
            BeginGroup()
            AddItem("")
            AddItem("")
            BeginGroup()
            AddItem("")
            BeginGroup()
            AddItem("")
            AddItem("")
            AddItem("")
            AddItem("")
            AddItem("")
            AddItem("")
            BeginGroup()
            AddItem("")
            AddItem("")
            AddItem("")
            AddItem("")
            AddItem("")

#End Region

        End Sub

        <ComVisible(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComVisible(False), ComUnregisterFunction()> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)

            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Register(regKey)

        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)

            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommandBars.Unregister(regKey)

        End Sub

        Public Overrides ReadOnly Property Caption() As String
            Get
                'Preserve the caption even if it is localized. 
                Return "ET GeoTools Toolbar"
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                ' The host identifies the toolbar by this Name, which differs from ETGRToolbar's
                ' even though the captions match.
                Return "ETGSmPipeToolbar"
            End Get
        End Property

    End Class
#End Region

End Namespace
