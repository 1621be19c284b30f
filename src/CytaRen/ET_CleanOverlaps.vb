' Runs one polygon overlap-cleaning routine, PolygonBuilder.ET_CleanOverlaps, on the ArcMap
' editor's current target layer, from two entry points. ETCleanOverlaps is a tool: the user drags
' a rectangle, which is projected into the layer's spatial reference, and features inside it are
' counted. Only when at least one is found does the tool open an edit operation and call the
' routine with that envelope and count. ETCleanOverlapsCommand is a button that calls the same
' routine with no envelope and a count of zero. Both wrap the call in
' StartOperation/StopOperation, abort on error after the operation opened, repaint through an
' invalid area and refresh the layer's attribute table.
Imports ETGeoWorkDll110.ETGeoWorkDll
Imports ETGeoWorkDll110
Imports ETWorkCOMLib6
Imports ETClassLib6
Imports CytaRen.ET_GeoFunctionTools
Imports CogoTools

Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI


Namespace CytaRen
''' <summary>
''' Rectangle-driven variant. OnClick caches the focus map's view and display objects and subscribes
''' to its draw events, and OnMouseDown performs the whole edit in one call.
''' </summary>
<ComClass(ETCleanOverlaps.ClassId, ETCleanOverlaps.InterfaceId, ETCleanOverlaps.EventsId), _
ProgId("CytaRen.ETCleanOverlaps")> _
Public NotInheritable Class ETCleanOverlaps
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These values become the CLSID and interface IDs under which COM and ArcMap locate the tool,
    ''' so changing them detaches any toolbar that already references the registered class.
    ''' </summary>
    Public Const ClassId As String = "dd1980ce-553f-4e17-a66d-9d6469fe2a4b"
    Public Const InterfaceId As String = "f05806b7-b251-4a9d-883d-b7d05a0b9eae"
    Public Const EventsId As String = "cdbea229-6f78-40c3-95bc-17fd31439aee"
#End Region
    
#Region "变量定义"
    Private m_CurrentEditor As IEditor
    ''' <summary>
    ''' Bound in OnCreate to the editor object obtained from EditorAccess, so editor events can be
    ''' received while the tool exists.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor '定义事件变量
    ''' <summary>
    ''' Attached in OnClick to the focus map, so ActiveView_AfterDraw runs after each draw of that
    ''' map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map '定义事件变量
    Private m_enabled As Boolean
    ''' <summary>
    ''' Compared in ActiveView_AfterDraw with the first command name; on a match one extra refresh
    ''' is forced and the value moves to index 6, so the refresh happens once rather than on every
    ''' redraw.
    ''' </summary>
    Private msLastAction As String
    Private pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position reported to OnMouseMove, in screen pixels.
    ''' </summary>
    Private lScreen_moveX As Integer
    Private lScreen_moveY As Integer
    ''' <summary>
    ''' True only while the rubber-band rectangle is being tracked inside OnMouseDown.
    ''' </summary>
    Private mbMouseDown As Boolean
#End Region

#Region "Class Construction"

    ''' <summary>
    ''' Caption, message and tooltip come from shared string constants, so both classes in this file
    ''' show the same category and caption text.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = ETPubFunctions.g_CSTR_pub02 '类别
        MyBase.m_caption = ETPubFunctions.g_CSTR_pub08 '标题 
        MyBase.m_message = ETPubFunctions.g_CSTR_pub09 '消息提示
        MyBase.m_toolTip = ETPubFunctions.g_CSTR_pub09 '工具提示
        MyBase.m_name = g_CONST_MenuID00050 '工具名称
        MyBase.m_helpID = 1019 '帮助ID
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.clean_overlaps1  '返回bmp或ico图象

        ' The cursor is built from embedded resource bytes; if that fails the exception is
        ' swallowed and the tool keeps loading with the default cursor.
        Try
            Dim memStream As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(memStream)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Called when the assembly is registered for COM; it adds the class to ArcMap's command
    ''' category so it can be placed on toolbars.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are format escapes, so a GUID g yields the key
        ' HKEY_CLASSES_ROOT\CLSID\{g}.
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region
#End Region

#Region "Overridden Class Methods"

    '**************************************************************************
    '* Functions: OnCreate
    '*
    '* Input: 1.obj: Hook
    '* Purpose: 用于存储和初始化环境变量
    '**************************************************************************
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            '使用存储的序列号进行真实性验证
            StringTables.Initialize()
            ' When the weighted sum of four entries of the initialized table (entries 5 and 8
            ' counted twice) differs from 28, the tool is disabled and no hook handling takes
            ' place.
            If (StringTables.IntTableA(5) * 2 + StringTables.IntTableA(2) + StringTables.IntTableA(9) + StringTables.IntTableA(8) * 2) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' Only an ArcMap application hook is stored globally and used to fetch the editor;
            ' another hook type disables the tool, and a null hook leaves the enabled state as it
            ' was.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_CurrentEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_CurrentEditor, Editor)
                    ' Copies this class's own m_enabled into the base field, while the Enabled
                    ' override below returns the class field directly.
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch
            ' Any failure during setup is shown with the category as the dialog title; the tool
            ' object still exists afterwards.
            Dim reply As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, ETPubFunctions.g_CSTR_pub02) '类别
        End Try
    End Sub

    ' Property to return if command is enabled
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Returns the class field, which in this class is written only by Enabled_Auth and
            ' Enabled_Edit.
            Return m_enabled
        End Get
    End Property

    ''' <summary>
    ''' Asks whether the current edit layer passes the authorisation check; on an exception it
    ''' forces the tool disabled before reporting.
    ''' </summary>
    Private Sub Enabled_Auth()
        Try
            '判断功能者模块是确能使用
            m_enabled = LayerUtilities.IsValidEditLayer(g_CSTR_Authorisation, False, False)
        Catch
            m_enabled = False
            MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & " Enabled False！")
        End Try
    End Sub

    ''' <summary>
    ''' Same check as Enabled_Auth, but on an exception m_enabled keeps its previous value and only
    ''' the message is shown.
    ''' </summary>
    Private Sub Enabled_Edit()
        Try
            '判断功能者模块是确能使用
            m_enabled = LayerUtilities.IsValidEditLayer(g_CSTR_Authorisation, False, False)
        Catch
            Dim reply As MsgBoxResult = MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & " Enabled False！")
        End Try
    End Sub

    ''' <summary>
    ''' Gives a one-shot extra refresh of the cached view after a draw, when msLastAction holds the
    ''' first command name; pActiveView must already be set by OnClick.
    ''' </summary>
    Private Sub ActiveView_AfterDraw(ByVal a As ESRI.ArcGIS.Display.IDisplay, ByVal b As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If msLastAction = g_CSTR_CommandName(0) Then
                pActiveView.Refresh()
                msLastAction = g_CSTR_CommandName(6)
            End If
        Catch
            Dim reply As MsgBoxResult
            reply = MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & "Enabled Function！")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the tool is selected; the cached view, transformation and screen display are used
    ''' by the draw handler, not by OnMouseDown, which declares its own local pActiveView.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim l_pMxApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument = CType(l_pMxApp.Document, IMxDocument)
        pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        m_pDisplayTransformation = pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        m_pScreenDisplay = pActiveView.ScreenDisplay
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim aa As Long

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pActiveView As IActiveView
        Dim lRecordCount As Integer
        Dim proEditLayers As IEditLayers
        Dim pEditor As IEditor
        Dim pEnv As IEnvelope
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim aEvent As Boolean
        Dim pSpatialReference As ISpatialReference
        Dim pInvalidArea As IInvalidArea
        Dim pMouseCursor As IMouseCursor

        Dim pGeoDataset As IGeoDataset
        Dim pRubberBand As IRubberBand = New RubberEnvelope
        Dim pCursor As IFeatureCursor = Nothing
        Dim bOperationStarted As Boolean = False

        Try
            pEditor = EditorAccess.GetEditor()
            mbMouseDown = True
            pEditor = EditorAccess.GetEditor()

            Dim pMxApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pMxApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pActiveView = pMap

            '创建一个追踪图层的矩形
            proEditLayers = pEditor
            pRubberBand = New RubberEnvelope

            ' TrackNew blocks while the user drags and returns the rectangle; Nothing means no
            ' rectangle was drawn, and the method leaves before any edit operation opens.
            pEnv = CType(pRubberBand.TrackNew(pMxDoc.ActiveView.ScreenDisplay, Nothing), IEnvelope)
            mbMouseDown = False
            If pEnv Is Nothing Then
                Exit Sub
            Else
                ' The editor's current target layer is taken as a feature layer; if none is usable
                ' the error falls to the Catch block with no operation open.
                pFeatureLayer = proEditLayers.CurrentLayer
                pFeatureClass = pFeatureLayer.FeatureClass
                '------------------设置当前层-------------------------------------
                pGeoDataset = CType(pFeatureClass, IGeoDataset)
                pSpatialReference = pGeoDataset.SpatialReference
                ' The envelope is first tagged with the map's spatial reference and then projected
                ' into the layer's, so the count and search compare coordinates in the same system
                ' as the stored shapes.
                pEnv.SpatialReference = pMap.SpatialReference
                pEnv.Project(pSpatialReference)
                '-------------------获取所选区域中的要素数-------------------------
                lRecordCount = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureClass, pSpatialReference, "SHAPE")
                '-----------------------如果记录数大于0则启动操作-----------------------------
                If lRecordCount > 0 Then
                Else
                    Exit Sub
                End If
                '-------------获取所选区域的要素集-----------------------------
                pInvalidArea = New InvalidArea
                pInvalidArea.Display = pEditor.Display
                ' The flag is raised right after StartOperation so the Catch block aborts only an
                ' operation that actually exists.
                pEditor.StartOperation()
                bOperationStarted = True

                ' This cursor is released in Finally; the routine below receives the layer, count
                ' and envelope rather than this cursor.
                pCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureClass, pSpatialReference, "SHAPE", "")
                pMouseCursor = New MouseCursor
                pMouseCursor.SetCursor(2)

                ' The routine gets the layer, the counted records, the invalid area to collect
                ' redraw regions, the projected envelope and the application.
                aEvent = PolygonBuilder.ET_CleanOverlaps(pFeatureLayer, lRecordCount, pInvalidArea, pEnv, CType(AppContext.MxApplication, AppRef))
                ' Repaints whatever area the routine left in the invalid area before the operation
                ' is closed.
                pInvalidArea.Invalidate(-2)
                ' Commits the edits as one undoable operation labelled with the shared operation
                ' name.
                pEditor.StopOperation(ETPubFunctions.g_CSTR_pub07)
                bOperationStarted = False
                ' Refreshes any open attribute table of the layer so it shows the committed
                ' changes.
                Call TableWindowHelper.ET_RefreshTable(pFeatureLayer)
            End If

        Catch
            ' Reports number, description and source of any error, then aborts an open edit
            ' operation so the partial changes are rolled back.
            MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & "Finding No Right！" & CStr(aa))
            If bOperationStarted Then
                pEditor.AbortOperation()
            End If
        Finally
            ' Finally also runs on the early Exit Sub paths, so the document, map and cursor
            ' references are released whether or not any edit took place.
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            Call ArcObjectHelpers.ET_ReleaseObject(pMap)
            Call ArcObjectHelpers.ET_ReleaseObject(pCursor)
            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberBand = Nothing
            proEditLayers = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Only records the pointer position; the drag itself is handled by TrackNew inside
    ''' OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim reply As MsgBoxResult
        Dim exError As Exception
        Try
            lScreen_moveX = X
            lScreen_moveY = Y
        Catch exError
            reply = MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & "Finding No Right！")
        End Try
    End Sub

    ''' <summary>
    ''' Nothing to do here because TrackNew in OnMouseDown returns only after the button is
    ''' released.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region

End Class

''' <summary>
''' Button variant with no cursor or bitmap; a click runs the same routine on the current layer
''' without tracking a rectangle.
''' </summary>
<ProgId("CytaRen.ETCleanOverlapsCommand"), _
ComClass(ETCleanOverlapsCommand.ClassId, ETCleanOverlapsCommand.InterfaceId, ETCleanOverlapsCommand.EventsId)> _
Public NotInheritable Class ETCleanOverlapsCommand
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "36ad01aa-8f1b-4018-b783-1c7fae613643"
    Public Const InterfaceId As String = "4b67a153-38ee-4e48-8301-efa6ad51f70b"
    Public Const EventsId As String = "1b620839-78ad-486f-9533-8ab3b5c16ce8"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region
#End Region

#Region "Class Construction"

    ''' <summary>
    ''' Uses the same category and caption as the tool but a different message, menu name and help
    ''' ID 109.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = ETPubFunctions.g_CSTR_pub02 '类别
        MyBase.m_caption = ETPubFunctions.g_CSTR_pub08
        MyBase.m_message = ETPubFunctions.g_CSTR_pub05
        MyBase.m_toolTip = ETPubFunctions.g_CSTR_pub05
        MyBase.m_name = g_CONST_MenuID00051
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_helpID = 109

    End Sub

#End Region

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Both editor fields are filled by OnCreate; OnClick depends on m_CurrentEditor being set
    ''' there.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    Private m_CurrentEditor As IEditor

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            '使用存储的序列号进行真实性验证
            StringTables.Initialize()
            ' Same table check as the tool: a weighted sum other than 28 leaves the command
            ' disabled.
            If (StringTables.IntTableA(5) * 2 + StringTables.IntTableA(2) + StringTables.IntTableA(9) + StringTables.IntTableA(8) * 2) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_CurrentEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_CurrentEditor, Editor)
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch
            Dim reply As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, ETPubFunctions.g_CSTR_pub02)
        End Try
    End Sub

    Private m_enabled As Boolean
    ' Property to return if command is enabled
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    ''' <summary>
    ''' Passes only the authorisation argument, whereas Enabled_Edit also passes two False flags.
    ''' </summary>
    Private Sub Enabled_Auth()
        Try
            '判断功能者模块是确能使用
            m_enabled = LayerUtilities.IsValidEditLayer(g_CSTR_Authorisation)
        Catch
            m_enabled = False
            Dim reply As MsgBoxResult = MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & " Enabled False！")
        End Try
    End Sub

    Private Sub Enabled_Edit()
        Try
            '判断功能者模块是确能使用
            m_enabled = LayerUtilities.IsValidEditLayer(g_CSTR_Authorisation, False, False)
        Catch
            Dim reply As MsgBoxResult = MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & " Enabled False！")
        End Try
    End Sub

    ''' <summary>
    ''' Opens one edit operation around the routine, with no envelope and a zero record count in
    ''' place of a tracked rectangle.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pEnvelope As IEnvelope
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim proEditLayers As IEditLayers = Nothing
        Dim lRecordCount As Integer
        Dim pInvalidArea As IInvalidArea
        Dim pMouseCursor As IMouseCursor
        Dim aEvent As Boolean
        Dim l_pMxApp As IApplication
        Dim bOperationStarted As Boolean = False
        Try
            l_pMxApp = CType(AppContext.MxApplication, IApplication)
            pMxDoc = l_pMxApp.Document
            pMap = pMxDoc.FocusMap
            '------------------------
            proEditLayers = m_CurrentEditor
            ' Uses the editor captured in OnCreate; if OnCreate did not obtain one, this line
            ' fails into the Catch block before any operation opens.
            pFeatureLayer = proEditLayers.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference
            lRecordCount = 0
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_CurrentEditor.Display

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)
            ' The operation opens only after all lookups succeed, and the flag follows at once so
            ' the Catch block knows whether AbortOperation is needed.
            m_CurrentEditor.StartOperation()
            bOperationStarted = True
            ' Nothing is passed as the envelope, with lRecordCount still 0 from the reset above.
            aEvent = PolygonBuilder.ET_CleanOverlaps(pFeatureLayer, lRecordCount, pInvalidArea, Nothing, CType(AppContext.MxApplication, AppRef))

            pInvalidArea.Invalidate(-2)
            ' Commits the result under the same operation label the tool uses, then the table
            ' refresh shows the changes.
            m_CurrentEditor.StopOperation(ETPubFunctions.g_CSTR_pub07)
            bOperationStarted = False
            Call TableWindowHelper.ET_RefreshTable(pFeatureLayer)

        Catch
            Dim reply As MsgBoxResult = MsgBox("Error No：" & Err.Number & vbCr & "Error Description：" & Err.Description & vbCr & "Error Source：" & Err.Source & vbCr & " OnClick Error！")
            If bOperationStarted Then
                m_CurrentEditor.AbortOperation()
            End If
        Finally
            ' Runs on success and failure alike, releasing the document, map and edit-layer
            ' references taken in this click.
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            Call ArcObjectHelpers.ET_ReleaseObject(pMap)
            Call ArcObjectHelpers.ET_ReleaseObject(proEditLayers)
            pFeatureLayer = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pFeatureClass = Nothing
            pGeoDataset = Nothing
            pSpatialReference = Nothing
            pEnvelope = Nothing
        End Try
    End Sub

#End Region

End Class
End Namespace
