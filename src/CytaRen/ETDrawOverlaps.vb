' An ArcMap tool that lets the user drag a rectangle over the current edit layer, then hands that
' rectangle to PolygonBuilder.SketchRectangle together with a feature count and a fill symbol
' built from user settings. OnCreate binds the tool to the ArcMap application and editor, and the
' editor's start and stop editing events reset the enabled flag by checking the current edit
' layer. OnClick caches the focus map's display objects and subscribes to its AfterDraw event.
' OnMouseDown relies on those cached objects, so the tool has to be selected before the map is
' clicked.
Option Strict Off
Option Explicit On
Imports System.IO
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
<ProgId("CytaRen.ETDrawOverlaps"), _
ComClassAttribute("675c84e4-6797-40c4-83bc-46f04fbee4fe", "11245c19-b19d-4d18-8e62-e543556cfd55", "6d20be02-3618-40b0-a5d6-3ea13bb513c5")> _
Public NotInheritable Class ETDrawOverlaps
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region " COM GUIDs "

    ''' <summary>
    ''' These constants repeat the GUIDs given in the ComClassAttribute above, and the two sets must
    ''' stay identical.
    ''' </summary>
    Public Const ClassId As String = "675c84e4-6797-40c4-83bc-46f04fbee4fe"
    Public Const InterfaceId As String = "11245c19-b19d-4d18-8e62-e543556cfd55"
    Public Const EventsId As String = "6d20be02-3618-40b0-a5d6-3ea13bb513c5"

#End Region

    '''<summary>
    '''Required method for ArcGIS Component Category Registration -
    '''Do not modify the contents of this method with the code editor.
    '''</summary>
    <ComRegisterFunctionAttribute(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    '''<summary>
    '''Required method for ArcGIS Component Category Un-registration -
    '''Do not modify the contents of this method with the code editor.
    '''</summary>
    <ComUnregisterFunctionAttribute(), System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key comes from formatting string-table entry 1 with the type's GUID, and
        ' unregistration uses the same format, so the key it removes is the key that was added.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#Region " Constructor "

    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(81795)
        MyBase.m_message = StringTable.GetString(81822)
        MyBase.m_toolTip = StringTable.GetString(81822)
        MyBase.m_name = StringTable.GetString(82018)
        ' Caption, message, tooltip and name all come from the string table, and help topic 1018
        ' is looked up in the application's help file.
        MyBase.m_helpID = 1018
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.draw_overlaps1

        ' The cursor is read from embedded image bytes, and any failure is swallowed so that
        ' construction still succeeds with the default cursor.
        Try
            Dim stream1 As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)

            MyBase.m_cursor = New System.Windows.Forms.Cursor(stream1)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " ArcGIS and ET GeoWizards member variables, objects (Get), and methods "

    Private m_pEditor As IEditor
    ''' <summary>
    ''' Declared WithEvents so the editor's start and stop editing events reach the handlers below,
    ''' and assigned in OnCreate.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

    ''' <summary>
    ''' Assigned in OnClick, and its AfterDraw event drives DrawCreatedOverlap.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    '''' Enable Variable and procedures  
    Dim m_enabled As Boolean

    ' ET GeoWizards Local Variables
    Private m_BrushLineName As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTrans As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' The latest pointer position, written by OnMouseMove.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    Private m_bCtrlKeyDown As Boolean

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' The string tables are loaded first because everything after this reads captions and
            ' messages from them.
            StringTables.Initialize()

            ' The weighted sum of four IntTableA entries (entry 5 twice, entry 2, entry 9, entry 8
            ' twice) must equal 28, otherwise the base flag is cleared and the hook is not stored.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' A null hook leaves the flags unchanged, while a hook that is not an ArcMap
            ' application disables the tool.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = m_pEditor
                    ' This copies the class's own m_enabled field, which the start and stop
                    ' editing handlers later overwrite.
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the class's own m_enabled field, kept by the editing event handlers, rather than the
    ''' base class field set in OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    ''' <summary>
    ''' When editing starts, the tool is enabled only if IsValidEditLayer accepts the current edit
    ''' layer under the criterion in string 1992, and any error disables it and reports the error
    ''' number, description and source.
    ''' </summary>
    Private Sub GetEditSketchEnabled() Handles m_pEditorEvents.OnStartEditing
        Try
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch ex As Exception
            m_enabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try
    End Sub

    ''' <summary>
    ''' The same check runs when editing stops, but here an error leaves the previous flag in place.
    ''' </summary>
    Private Sub GetEditEnabled() Handles m_pEditorEvents.OnStopEditing
        Try
            '''' Get notice when Edit mode is enabled or disabled
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    ''' <summary>
    ''' When the marker equals string 94, the view is refreshed once and the marker switched to
    ''' string 101, so the AfterDraw raised by that refresh does not refresh again; within this file
    ''' m_BrushLineName is assigned only here.
    ''' </summary>
    Private Sub DrawCreatedOverlap(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_BrushLineName = StringTable.GetString(94) Then
                m_pActiveView.Refresh()
                m_BrushLineName = StringTable.GetString(101)
            End If
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub

    ''' <summary>
    ''' Caches the focus map as the active view, together with its display transformation and screen
    ''' display, and hooks its AfterDraw event; OnMouseDown reads these fields.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pMxDocument As IMxDocument
        pMxDocument = CType(pApp.Document, IMxDocument)

        m_pActiveView = pMxDocument.FocusMap
        m_pDisplayTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pMxDocument.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pTime As Long
        Dim bEnabled As Boolean
        Dim iOK As Integer
        Dim pActiveView As IActiveView
        Dim pEditLayers As IEditLayers
        Dim pEditor As ESRI.ArcGIS.Editor.IEditor
        '''' The rectangle drawn with the mouse
        Dim pEnv As IEnvelope
        '''' The current feature Class
        Dim pCurrentFeatureClass As IFeatureClass
        Dim pCurrentLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference
        Dim pMap As IMap
        Dim pMouseCursor As IMouseCursor
        Dim pMxDocument As IMxDocument = Nothing
        pMap = Nothing
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pRubberEnvelope As IRubberBand = New RubberEnvelope
        Try
            pEditor = EditorAccess.GetEditor()
            pRubberEnvelope = New RubberEnvelope
            pEnv = pRubberEnvelope.TrackNew(m_pScreenDisplay, Nothing)
            ' pTime records the stage reached, and the catch block appends it to the error message
            ' so the failing step can be located.
            pTime = 11
            ' TrackNew returns Nothing when the user cancels the drag.
            If pEnv Is Nothing Then Exit Sub

            Dim bTopologyEnabled As Boolean
            Dim bMapTopoplogyCheck As Boolean
            Dim dblLineOverWidth As Double
            '''' Determine the Current Layer
            Dim pApplication As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDocument = CType(pApplication.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            pEditLayers = CType(m_pEditor, IEditLayers)
            pCurrentLayer = pEditLayers.CurrentLayer
            pCurrentFeatureClass = pCurrentLayer.FeatureClass
            '''' The spatial reference of the current layer
            pTime = 2
            pGeoDataset = pCurrentFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference
            ' The tracked envelope is in map coordinates, so it is tagged with the map's spatial
            ' reference before being projected into the layer's.
            pEnv.SpatialReference = pMap.SpatialReference
            '''' Make sure that the envelope, polygon (rect) is in the saeme Coordinate System as the current layer
            pEnv.Project(pSpatialReference)

            '''' Check the features of the current layer within the rectangle
            iOK = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pCurrentFeatureClass, pSpatialReference, StringTable.GetString(266))
            ' A count of zero or less means there is nothing inside the rectangle to sketch.
            If iOK <= 0 Then
                Exit Sub
            End If

            pTime = 31
            dblLineOverWidth = SettingsAccess.Settings.OverOutlineWidth

            '''' Make sure that the Line width is appropreate to the current map
            pTime = 313
            ' Example: at a resolution of 96 dpi, map scale 2000 and reference scale 1000, the
            ' pixel width is (72/96)*2000/1000 = 1.5, so a configured width of 1 is raised to
            ' 1.65.
            If pMxDocument.FocusMap.ReferenceScale > 0# Then
                ' The width in points that draws as one screen pixel at the reference scale.
                Dim dblPixelWidth As Double = (72.0 / m_pDisplayTrans.Resolution) * pMxDocument.FocusMap.MapScale / pMxDocument.FocusMap.ReferenceScale

                '''' Verify if the line is not to thin for the current map
                If dblLineOverWidth < dblPixelWidth Then dblLineOverWidth = (dblPixelWidth * 1.1)
            End If

            pTime = 314
            Dim pRGB As IRgbColor
            pRGB = New RgbColor
            pTime = 315
            ' The outline colour takes its red, green and blue values from the overlap outline
            ' setting, and the fill below uses the separate overlap fill setting.
            pRGB.Red = SettingsAccess.Settings.OverOutColor.R
            pRGB.Green = SettingsAccess.Settings.OverOutColor.G
            pRGB.Blue = SettingsAccess.Settings.OverOutColor.B
            '''' Define the outline of the overlap symbol
            Dim pOutline As ESRI.ArcGIS.Display.ISimpleLineSymbol
            pOutline = New ESRI.ArcGIS.Display.SimpleLineSymbol
            pOutline.Color = pRGB
            pOutline.Width = dblLineOverWidth
            '''' Define the fill symbol of the overlaps
            pTime = 316
            Dim pETBufferFillRGB As IRgbColor
            pETBufferFillRGB = New RgbColor
            pETBufferFillRGB.Red = SettingsAccess.Settings.OverFillColor.R
            pETBufferFillRGB.Green = SettingsAccess.Settings.OverFillColor.G
            pETBufferFillRGB.Blue = SettingsAccess.Settings.OverFillColor.B
            Dim pETFillBuffer As ESRI.ArcGIS.Display.ISimpleFillSymbol
            pETFillBuffer = New ESRI.ArcGIS.Display.SimpleFillSymbol
            pETFillBuffer.Color = pETBufferFillRGB
            pETFillBuffer.Outline = pOutline

            bTopologyEnabled = ArcObjectHelpers.IsTopologyEnabled()
            ' The map topology setting counts only when topology is enabled, and is false
            ' otherwise.
            bMapTopoplogyCheck = If(bTopologyEnabled, SettingsAccess.Settings.Map_Topology, False)

            pTime = 317
            pInvalidArea = New InvalidArea
            ' The invalid area is bound to the editor's display, so regions added to it during
            ' sketching redraw on that display.
            pInvalidArea.Display = pEditor.Display

            '''' Set the cursor designing wait
            pMouseCursor = New MouseCursor
            ' Shows a wait cursor while SketchRectangle runs.
            pMouseCursor.SetCursor(2)

            ' SketchRectangle receives the current layer, the feature count found above, the
            ' invalid area, the projected envelope and the overlap fill symbol.
            bEnabled = PolygonBuilder.SketchRectangle(pCurrentLayer, iOK, pInvalidArea, pEnv, pETFillBuffer, CType(AppContext.MxApplication, AppRef))
            Exit Sub

        Catch ex As Exception
            ' The message ends with the stage marker pTime so the failing step is visible.
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(76927) & CStr(pTime))
            Exit Sub
        Finally
            '''' Release the ArcMap objects
            Dim pObject As Object = pMxDocument
            ' The document and map go through ET_ReleaseObject, and the remaining references are
            ' simply set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pObject)
            pObject = pMap
            ArcObjectHelpers.ET_ReleaseObject(pObject)
            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberEnvelope = Nothing
            pEditLayers = Nothing
            pCurrentLayer = Nothing
            pCurrentFeatureClass = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try
    End Sub
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            ' Only stores the pointer position, and any error is reported in a message box.
            m_X = X
            m_Y = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
        End Try
    End Sub

    ''' <summary>
    ''' Releasing the mouse does nothing, because tracking and sketching both finish inside
    ''' OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
End Namespace
