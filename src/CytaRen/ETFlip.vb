' Provides an ArcMap editing tool that flips the features LayerUtilities finds with the "Lk"
' argument inside a rectangle the user drags. The editor start and stop events recompute
' m_isEnabled, and the Enabled property reports that value, so the tool follows the current edit
' layer's check. OnClick caches the focus map's view and subscribes to its AfterDraw event.
' OnMouseDown then tracks the rectangle and projects it into the edit layer's spatial reference.
' It hands the matching features to PolylineOperations.ET_Flip inside one edit operation named "ET
' Flip".
Imports ETGTCommonApp
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports CogoTools

Namespace CytaRen
''' <summary>
''' ComClass exposes the class to COM under the three GUIDs below, and ProgId gives it the name used
''' to create it by string.
''' </summary>
<ProgId("CytaRen.ETFlip"),ComClass(ETFlip.ClassId, ETFlip.InterfaceId, ETFlip.EventsId)> _
Public NotInheritable Class ETFlip
    Inherits BaseTool


#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the COM class, interface and event identities, so changing any of them
    ''' registers the tool as a different COM class.
    ''' </summary>
    Public Const ClassId As String = "09044029-0589-4f52-886a-194ad932cdc4"
    Public Const InterfaceId As String = "867ceb76-4e3d-409e-a237-0c6c85e108b5"
    Public Const EventsId As String = "16290e6e-9569-4589-9527-149f0d79c35d"

#End Region

#Region "Class Fields"
    Private m_editor As ESRI.ArcGIS.Editor.IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Starts False and is changed only by the start and stop editing handlers; the Enabled
    ''' property returns it, so the tool is disabled until an editing session has been checked.
    ''' </summary>
    Private m_isEnabled As Boolean
    ''' <summary>
    ''' When it equals "100", the next AfterDraw refreshes the view once and clears it.
    ''' </summary>
    Private m_CurrentTaskUI As String
    Private m_activeView As IActiveView
    Private m_DisplayTransformation As IDisplayTransformation
    Private m_ScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position recorded by OnMouseMove, in the window coordinates the tool events
    ''' supply.
    ''' </summary>
    Private m_x As Integer
    Private m_y As Integer
    ''' <summary>
    ''' True only while OnMouseDown is tracking the rubber-band rectangle.
    ''' </summary>
    Private mouseDown As Boolean

#End Region

#Region "Class Constructor"
    Public Sub New()
        MyBase.New()
        m_category = ETGlobal.c_ET
        m_caption = "Flip 移动点"
        m_message = "已激活移动点工具"
        m_toolTip = "已激活移动点工具"
        m_name = "ETFlip"
        m_helpID = 1007
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.flip1

        ' A failure to load the cursor resource is swallowed, which leaves m_cursor unassigned and
        ' lets construction finish.
        Try
            Dim ms As New MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(ms)


        Catch ex As Exception
        End Try
    End Sub


#End Region


#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        'Add any COM registration code after the ArcGISCategoryRegistration() call

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        'Add any COM unregistration code after the ArcGISCategoryUnregistration() call

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region


    Public Overrides Sub OnCreate(ByVal hook As Object)
        'Initialization of the class objects required to run the customized code 
        Try
            StringTables.Initialize()


            ' check module
            Dim checknum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            ' A weighted sum of four IntTableA entries, read after StringTables.Initialize, must
            ' equal 28; otherwise the tool is disabled and never connects to the editor.
            If checknum <> (5 + 11 + 12) Then
                m_enabled = False
                Return
            End If


            If hook Is Nothing Then Return
            ' Only an IMxApplication host gets the editor. Assigning the WithEvents field
            ' m_pEditorEvents is what connects the OnStartEditing and OnStopEditing handlers
            ' below.
            If TypeOf hook Is IMxApplication Then
                AppContext.MxApplication = CType(hook, IMxApplication)
                m_editor = EditorAccess.GetEditor()
                m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)
                ' m_isEnabled is still False at this point, so this copies False; after creation
                ' the overridden Enabled property decides availability.
                m_enabled = m_isEnabled
            Else
                m_enabled = False
            End If

        Catch ex As Exception
            MsgBox(Err.Description, , ETGlobal.c_ET)
        End Try
    End Sub


    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_isEnabled
        End Get
    End Property


    ''' <summary>
    ''' Runs on OnStartEditing. The tool becomes enabled only if the current edit layer passes the
    ''' index_Cad check; any error disables it and shows the Flip permission message.
    ''' </summary>
    Private Sub Initialize() Handles m_pEditorEvents.OnStartEditing
        Try
            m_isEnabled = LayerUtilities.IsValidEditLayer(ToolImageResources.index_Cad)
        Catch ex As Exception
            m_isEnabled = False
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "当前用户没有Flip权限！")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on OnStopEditing and repeats the same check. Unlike the start handler, an error here
    ''' leaves m_isEnabled at its previous value.
    ''' </summary>
    Private Sub ETActivateTask() Handles m_pEditorEvents.OnStopEditing
        Try
            m_isEnabled = LayerUtilities.IsValidEditLayer(ToolImageResources.index_Cad)
        Catch ex As Exception
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "当前用户没有Flip权限！")
        End Try
    End Sub


    ''' <summary>
    ''' Handles AfterDraw on the map cached by OnClick. Refresh causes another draw, so clearing
    ''' m_CurrentTaskUI right after it keeps the refresh from repeating on every later AfterDraw.
    ''' </summary>
    Private Sub ETActivateTaskFromUI(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_CurrentTaskUI = "100" Then
                m_activeView.Refresh()
                m_CurrentTaskUI = ""
            End If
        Catch ex As Exception
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "ET Flip Error !")

        End Try
    End Sub

    ''' <summary>
    ''' Must run before AfterDraw can be handled, because the handler uses m_activeView set here.
    ''' The subscription follows whichever map has focus at the time of the click.
    ''' </summary>
    Public Overrides Sub OnClick()
        'Acquisition of current map
        Dim Application As IApplication = CType(AppContext.MxApplication, IApplication)
        'Get the current window
        Dim mxDoc As IMxDocument = CType(Application.Document, IMxDocument)
        m_activeView = CType(mxDoc.FocusMap, IActiveView)
        'Get the display converter
        m_DisplayTransformation = m_activeView.ScreenDisplay.DisplayTransformation
        'Get the map file 
        m_pActiveViewEvents = CType(mxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
        m_ScreenDisplay = m_activeView.ScreenDisplay

    End Sub


    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Each press runs one complete flip: track a rectangle, find and count the matching features,
    ''' flip them inside an edit operation, then refresh the attribute table.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pPro As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pFocusMap As IMap = Nothing
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim pFeatureClass As IFeatureClass
        Dim eFeatureCursor As IFeatureCursor
        Dim pMouseCursor As IMouseCursor
        Dim pFeatureLayer As IFeatureLayer
        Dim pEditLayers As IEditLayers
        Dim pGeoDateset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        ' This local shadows the m_editor field, so everything below uses the editor fetched on
        ' this press.
        Dim m_editor As ESRI.ArcGIS.Editor.IEditor
        Dim pInvalidArea As IInvalidArea
        Dim g_select_rubber As IRubberBand
        Dim dbool As Boolean
        ' Records whether StartOperation has run, so the Catch aborts only an operation this call
        ' opened.
        Dim opStarted As Boolean = False
        ' Starts as Nothing so the Finally block can pass it even when the method returns before
        ' the search.
        eFeatureCursor = Nothing

        Try
            m_editor = EditorAccess.GetEditor()
            mouseDown = True
            Dim flag As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(m_editor)

            'Define Focused Map variable
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pPro = CType(pApp.Document, IMxDocument)
            pFocusMap = pPro.FocusMap
            pActiveView = CType(pFocusMap, IActiveView)
            pEditLayers = CType(m_editor, IEditLayers)

            g_select_rubber = New RubberEnvelope
            ' TrackNew blocks while the user drags and returns the rectangle in map coordinates;
            ' mouseDown is true only for that span.
            pEnvelope = g_select_rubber.TrackNew(pActiveView.ScreenDisplay, Nothing)
            mouseDown = False

            ' No rectangle was produced, so nothing is searched and no edit operation is opened.
            If pEnvelope Is Nothing Then Return
            pFeatureLayer = pEditLayers.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDateset = pFeatureClass
            pSpatialReference = pGeoDateset.SpatialReference
            ' The envelope is tagged with the map's spatial reference and then projected into the
            ' feature class's, so the search compares coordinates in the layer's own system even
            ' when the two references differ.
            pEnvelope.SpatialReference = pFocusMap.SpatialReference
            pEnvelope.Project(pSpatialReference)

            ' Counting first avoids opening an edit operation when nothing matches, so a count of
            ' zero or less returns quietly. ET_Flip later receives this same count together with
            ' the cursor.
            Dim aa As Integer = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClass, pSpatialReference, "Lk")
            If aa <= 0 Then Return

            Dim area As IArea = pEnvelope
            ' Binding the invalid area to the editor's display makes the Invalidate call below
            ' redraw that display.
            pInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
            pInvalidArea.Display = m_editor.Display
            m_editor.StartOperation()
            opStarted = True
            ' The cursor uses the same envelope, class, spatial reference and "Lk" argument as the
            ' count, so count and cursor describe the same features.
            eFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClass, pSpatialReference, "Lk", "")

            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            pMouseCursor.SetCursor(2)

            ' dbool is not tested, so the operation is committed whatever ET_Flip returns.
            dbool = PolylineOperations.ET_Flip(eFeatureCursor, aa, pInvalidArea, CType(AppContext.MxApplication, AppRef))
            pInvalidArea.Invalidate(esriScreenCache.esriNoScreenCache)
            ' Commits every flip as one operation named "ET Flip". Clearing opStarted immediately
            ' afterwards means a failure in the table refresh does not abort edits that are
            ' already committed.
            m_editor.StopOperation("ET Flip")
            opStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatureLayer)
        Catch ex As Exception
            If opStarted Then m_editor.AbortOperation()
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "ET Flip Error !")
        Finally
            ' Runs on every path, including the early returns, and releases the COM references
            ' taken by this call.
            ArcObjectHelpers.ET_ReleaseObject(pPro)
            ArcObjectHelpers.ET_ReleaseObject(pFocusMap)
            ArcObjectHelpers.ET_ReleaseObject(eFeatureCursor)
        End Try

    End Sub

    ''' <summary>
    ''' Only records the pointer position; a failure here would show an error box titled for
    ''' Formulate, not Flip.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_x = X
            m_y = Y
        Catch ex As Exception
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "ET Formulate Error!")
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class

End Namespace
