Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
    ''' <summary>
    ''' CytaRen ETGRLayerCombo Utility
    ''' </summary>
    <ComClass("d9d51854-9612-466a-bb81-bc0da08e2a48", "abc11bba-72d2-41f5-b908-79c90847ec52", "0488f930-868e-4ff0-a963-551e3a407342")> _
    <ProgId("CytaRen.ETGRLayerCombo")> _
    Partial Public NotInheritable Class ETGRLayerCombo
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool
        Implements ESRI.ArcGIS.SystemUI.IToolControl

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "d9d51854-9612-466a-bb81-bc0da08e2a48"
        ''' <summary>
        ''' These constants must match the GUIDs in the ComClass and Guid attributes above.
        ''' </summary>
        Public Const InterfaceId As String = "abc11bba-72d2-41f5-b908-79c90847ec52"
        Public Const EventsId As String = "0488f930-868e-4ff0-a963-551e3a407342"
#End Region

#Region "Class Variables"
        'Document events instance handle
        Private m_pDocEvents As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_Event
        'Active view events instance handle
        Private m_pActiveViewEvents As ESRI.ArcGIS.Carto.IActiveViewEvents_Event
        Private m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Private m_pMap As ESRI.ArcGIS.Carto.IMap
#End Region

#Region "Class Constructor"
        Sub New()
            MyBase.New()

            MyBase.m_category = "RenveTia" ' localizable text 
            MyBase.m_caption = "ET  GRLayer  Combo" ' localizable text 
            MyBase.m_message = "ET GRLayer Combo" ' localizable text 
            MyBase.m_toolTip = "ET GRLayer Combo" ' localizable text 
            MyBase.m_name = "RenveTia_ETGRLayerCombo"    'unique string ID like "MyCategory_MyCommand"

            MyBase.m_helpID = 1056
            MyBase.m_helpFile = AppContext.HelpFilePath
        End Sub
#End Region

#Region "COM Registration Function(s)"
        <ComRegisterFunction(), ComVisible(False)> _
        Shared Sub RegisterFunction(ByVal registerType As Type)
            RegisterCommand(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Shared Sub UnregisterFunction(ByVal registerType As Type)
            UnregisterCommand(registerType)
        End Sub

        Private Shared Sub RegisterCommand(ByVal registerType As Type)
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            ' Register the COM object in the Mxcommands category for use in ArcMap customization.
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
        End Sub

        Private Shared Sub UnregisterCommand(ByVal registerType As Type)
            Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            'Unregister the COM object from the Mxcommands category.
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
        End Sub
#End Region

#Region "Class method overrides"

        ''' <summary>
        ''' Occurs when this tool is created
        ''' </summary>
        ''' <param name="hook">Instance of the application</param>
        Public Overrides Sub OnCreate(ByVal hook As Object)

            Try
                'Before starting, check to make sure you are licensed to use this tool.
                StringTables.Initialize()

                '02/09/2010
                If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                    MyBase.m_enabled = False
                    Exit Sub
                End If

                If Not hook Is Nothing Then
                    If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then

                        AppContext.MxApplication = DirectCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                        ' The session fields are filled here, before ArcMap asks for hWnd, which
                        ' reads the session's combo box.
                        AppContext.AppSession.txtDocument = m_pMxDoc
                        getLayerName()  ' 04/19/2010
                        ' setHooks runs after getLayerName. Document and view events refresh the
                        ' list from then on.
                        Call setHooks()
                        AppContext.AppSession.m_Application = DirectCast(hook, ESRI.ArcGIS.Framework.IApplication)
                    Else
                        MyBase.m_enabled = False
                    End If
                End If
            Catch ex As Exception
                Dim result As MsgBoxResult
                result = MsgBox(Err.Description, MsgBoxStyle.OkOnly, "ET GeoWorkshop")
            End Try

        End Sub

        ''' <summary>
        ''' Returns the window handle of the combo box control.
        ''' </summary>
        Public ReadOnly Property hWnd() As Integer Implements ESRI.ArcGIS.SystemUI.IToolControl.hWnd
            Get
                ' ArcMap embeds the window whose handle is returned here in the toolbar. That is
                ' the session's combo box, cob.
                Dim hd As Integer = AppContext.AppSession.Handle.ToInt32
                Return AppContext.AppSession.cob.Handle.ToInt32
            End Get
        End Property

        ''' <summary>
        ''' Occurs when this command is dropped
        ''' </summary>
        ''' <param name="barType">The Identifier for the command bar</param>
        Public Function OnDrop(ByVal barType As ESRI.ArcGIS.SystemUI.esriCmdBarType) As Boolean Implements ESRI.ArcGIS.SystemUI.IToolControl.OnDrop
            Dim bFunReturnValue As Boolean

            Select Case barType
                ' Only toolbars accept this control. Dropping it on a menu or context menu is
                ' refused because the result stays False.
                Case ESRI.ArcGIS.SystemUI.esriCmdBarType.esriCmdBarTypeToolbar
                    bFunReturnValue = True

            End Select
            Return (bFunReturnValue)

        End Function

        ''' <summary>
        ''' Occurs when this command receives or loses the focus.
        ''' </summary>
        ''' <param name="complete">ICompletionNotify</param>
        Public Sub OnFocus(ByVal complete As ESRI.ArcGIS.SystemUI.ICompletionNotify) Implements ESRI.ArcGIS.SystemUI.IToolControl.OnFocus
        End Sub

        ''' <summary>
        ''' Always True, so the combo stays usable even when OnCreate has set m_enabled to False.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Refreshes the combo box content when the view contents change.
        ''' </summary>
        Private Sub OnContentsChanged()
            ' Errors are shown here and not passed back into the ArcMap event that called this
            ' handler.
            Try
                Dim result As Boolean = LayerUtilities.ET_GetContent(AppContext.AppSession)
            Catch ex As Exception
                Dim msgResult As MsgBoxResult
                msgResult = MsgBox(Err.Description & " in sub: OnContentsChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes the combo box content when an item is added.
        ''' </summary>
        ''' <param name="Item">Object</param>
        Private Sub OnItemAdded(ByVal Item As Object)
            Try
                Dim result As Boolean = LayerUtilities.ET_GetContent(AppContext.AppSession)
            Catch ex As Exception
                Dim msgResult As MsgBoxResult
                msgResult = MsgBox(Err.Description & " in sub: OnItemAdded")
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes the combo box content when an item is deleted.
        ''' </summary>
        ''' <param name="Item">Object</param>
        Private Sub OnItemDeleted(ByVal Item As Object)
            Try
                Dim result As Boolean = LayerUtilities.ET_GetContent(AppContext.AppSession)
            Catch ex As Exception
                Dim msgResult As MsgBoxResult
                msgResult = MsgBox(Err.Description & " in sub: OnItemDeleted")
            End Try
        End Sub

        ''' <summary>
        ''' If a new document is created, refresh the combo box and hook the new document.
        ''' </summary>
        Private Sub OnNewDocument()
            Try
                ' The list is refreshed before setHooks, so the new document's layers show at
                ' once. The hooks are then attached to this document's events.
                Dim result As Boolean = LayerUtilities.ET_GetContent(AppContext.AppSession)
                setHooks()
            Catch ex As Exception
                Dim msgResult As MsgBoxResult
                msgResult = MsgBox(Err.Description & " in sub: OnNewDocument")
            End Try
        End Sub

        ''' <summary>
        ''' If a document is opened, refresh the combo box and hook the opened document.
        ''' </summary>
        Private Sub OnOpenDocument()
            Try
                ' Same order as OnNewDocument: refresh first, then hook the opened document.
                Dim result As Boolean = LayerUtilities.ET_GetContent(AppContext.AppSession)
                setHooks()
            Catch ex As Exception
                Dim msgResult As MsgBoxResult
                msgResult = MsgBox(Err.Description & " in sub: OnOpenDocument")
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the application's document and focus map and fills the session's layer combo, cob,
        ''' with the focus map's layers.
        ''' </summary>
        Private Sub getLayerName()
            Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            m_pMxDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            m_pMap = m_pMxDoc.FocusMap
            LayerUtilities.ET_GetContent(AppContext.AppSession)
        End Sub

        ''' <summary>
        ''' Hooks the document's new and open events and the focus map's layer events, so the combo
        ''' follows the map. The hooks on an earlier document or map are taken off first, so each
        ''' event refreshes the list once.
        ''' </summary>
        Private Sub setHooks()
            If m_pDocEvents IsNot Nothing Then
                RemoveHandler m_pDocEvents.NewDocument, AddressOf OnNewDocument
                RemoveHandler m_pDocEvents.OpenDocument, AddressOf OnOpenDocument
            End If
            If m_pActiveViewEvents IsNot Nothing Then
                RemoveHandler m_pActiveViewEvents.ContentsChanged, AddressOf OnContentsChanged
                RemoveHandler m_pActiveViewEvents.ItemAdded, AddressOf OnItemAdded
                RemoveHandler m_pActiveViewEvents.ItemDeleted, AddressOf OnItemDeleted
            End If

            Dim pApp As ESRI.ArcGIS.Framework.IApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            m_pMxDoc = CType(pApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            m_pMap = m_pMxDoc.FocusMap

            m_pDocEvents = CType(m_pMxDoc, ESRI.ArcGIS.ArcMapUI.IDocumentEvents_Event)
            AddHandler m_pDocEvents.NewDocument, AddressOf OnNewDocument
            AddHandler m_pDocEvents.OpenDocument, AddressOf OnOpenDocument

            m_pActiveViewEvents = CType(m_pMap, ESRI.ArcGIS.Carto.IActiveViewEvents_Event)
            AddHandler m_pActiveViewEvents.ContentsChanged, AddressOf OnContentsChanged
            AddHandler m_pActiveViewEvents.ItemAdded, AddressOf OnItemAdded
            AddHandler m_pActiveViewEvents.ItemDeleted, AddressOf OnItemDeleted
        End Sub

        ''' <summary>
        ''' Clicking does nothing. Choosing a layer is handled by the combo box window itself.
        ''' </summary>
        Public Overrides Sub OnClick()
        End Sub


        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
            Try

                ' Only key code 113 opens help. Other keys, and any error from the help call, are
                ' ignored.
                Select Case keyCode
                    Case 113
                        AppContext.ET_ShowHelp(0, HELPFILE)
                End Select

            Catch ex As Exception

            End Try
        End Sub

        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
        End Sub


#Region "Additional control events"

        ' Additional control events
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub
#End Region

#End Region

    End Class
End Namespace
