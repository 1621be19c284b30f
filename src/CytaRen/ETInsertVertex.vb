' Implements an ArcMap editing tool that passes the feature or features under a mouse click in the
' current edit layer to PolygonEditor.ET_InsertVertexRun. OnCreate captures the editor and
' subscribes to its events, and the Enabled state lives in g_bEnabled, which is recomputed when
' editing starts. OnClick caches the focus map's view and display transformation. OnKeyUp needs
' those, together with the pixel position that OnMouseMove records. OnMouseDown does the edit: it
' projects a search envelope into the layer's spatial reference, counts the features under it and
' runs the insert routine inside one editor operation, aborting that operation if anything throws.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ET = ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.CATIDs
Imports CogoTools

Namespace CytaRen
''' <summary>
''' COM-visible tool class; the three GUID constants below feed ComClass so ArcMap can create it
''' through its ProgId.
''' </summary>
<ComClass(ETInsertVertex.ClassId, ETInsertVertex.InterfaceId, ETInsertVertex.EventsId)> _
<ProgId("CytaRen.ETInsertVertex")> _
Public NotInheritable Class ETInsertVertex
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identities; changing them makes ArcMap see the tool as a different, unregistered
    ''' component.
    ''' </summary>
    Public Const ClassId As String = "38a45c62-0403-47bd-bcbd-e2072bc179d7"
    Public Const InterfaceId As String = "45ac7377-be55-4afd-8dd5-55936f2d072d"
    Public Const EventsId As String = "b79f5a17-4d0d-412e-90a5-98cc17caec61"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Called when the assembly is registered for COM, so the tool is added to ArcMap's command
    ''' category.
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

    ''' <summary>
    ''' The registry key is string-table entry 1 formatted with the class GUID; unregistration below
    ''' must build the key the same way to remove it.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

#Region "Class Constructor"
    ''' <summary>
    ''' Sets the category, captions, help link and images the framework shows for the tool.
    ''' </summary>
    Public Sub New()

        MyBase.m_category = "ET GeoWorks"
        MyBase.m_caption = "Insert Vertex Tool"
        MyBase.m_message = "Halt pada gabungan garis"
        MyBase.m_toolTip = "To Insert a vertex. Press N for North direction, S for South direction, E for East direction, W for West direction"
        MyBase.m_name = "Insert Vertex Tool"
        MyBase.m_helpID = 1036
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.insert_Vertex2
        ' The cursor is built from embedded resource bytes; if they fail to load, the empty Catch
        ' keeps the default cursor rather than failing construction.
        Try
            Dim memStr As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(memStr)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Overridden Class Methods"
    ''' <summary>
    ''' Editor obtained in OnCreate; OnMouseDown reads the current layer and display from it and
    ''' brackets the edits in its operations.
    ''' </summary>
    Dim g_pEditor As IEditor
    ''' <summary>
    ''' The same editor object typed as the Editor class, so WithEvents can attach OnStartEditing.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ET.Editor
    ''' <summary>
    ''' Assigned in OnClick; from then on the focus map's AfterDraw reaches this tool.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    ''' <summary>
    ''' Backing value of Enabled; stays False until OnCreate finds an open edit session or
    ''' OnStartEditing recomputes it.
    ''' </summary>
    Dim g_bEnabled As Boolean
    ''' <summary>
    ''' String flag read by AfterDraw: the value "0" asks for one view refresh, after which it
    ''' becomes "1".
    ''' </summary>
    Private m_cachedPoints As String
    Private m_pActiveView As IActiveView

    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Last mouse position in pixels, written by OnMouseMove and converted to map coordinates by
    ''' OnKeyUp.
    ''' </summary>
    Dim globalX As Integer
    Dim globalY As Integer
    Private m_bIsExtracted As Boolean

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Startup check: unless this weighted sum of StringTables.IntTableA entries equals 28,
            ' the tool stays disabled and the rest of setup is skipped.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                Dim obj As Object
                ' Only an ArcMap application hook sets up the editor; any other host disables the
                ' tool, and a null hook leaves m_enabled untouched.
                obj = TryCast(hook, IMxApplication)
                If Not obj Is Nothing Then
                    CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                    g_pEditor = EditorAccess.GetEditor()

                    m_pEditorEvents = CType(g_pEditor, ET.Editor)

                    ' The layer test runs only if an edit session is already open; otherwise
                    ' g_bEnabled keeps its current value until OnStartEditing fires.
                    If g_pEditor.EditState = esriEditState.esriStateEditing Then
                        g_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    End If
                    MyBase.m_enabled = g_bEnabled
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            ' Setup errors are reported with the tool's category as the message title.
            MsgBox(Err.Description, , m_category)
        End Try

    End Sub


    ''' <summary>
    ''' ArcMap polls this to enable or grey the tool; it reports g_bEnabled, not the m_enabled set
    ''' in OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return g_bEnabled
        End Get
    End Property
    ''' <summary>
    ''' Recomputes g_bEnabled against string-table entry 4483, the same test as OnStartEditing; any
    ''' failure disables the tool before the message box appears.
    ''' </summary>
    Private Sub SetEnable()
        Try
            g_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            g_bEnabled = False
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "Actor: InsertVertex.SetEnable", , Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Fires when an edit session starts so the tool can enable itself for the current layer; it
    ''' tests entry 4483, while OnCreate tests entry 3024.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            g_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "Actor: InsertVertex.OnStartEditing", , Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after each draw of the focus map once OnClick has subscribed to it.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Setting the flag to "1" after the refresh limits it to one refresh per "0" value;
            ' otherwise every draw the refresh causes would request another.
            If m_cachedPoints = ("0") Then
                m_pActiveView.Refresh()
                m_cachedPoints = ("1")
            End If
        Catch ex As Exception
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "Actor: InsertVertex.AfterDraw", , Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the tool is selected. OnKeyUp relies on the fields cached here, so a key press
    ''' before the tool is clicked ends in OnKeyUp's error message.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication = CogoTools.AppContext.MxApplication
        Dim mainDoc As IMxDocument
        mainDoc = pApp.Document
        m_pActiveView = mainDoc.FocusMap
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = mainDoc.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

    End Sub


    ''' <summary>
    ''' Returning True tells ArcMap the tool handled the right-click, so the default context menu is
    ''' not shown.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        OnContextMenu = True
    End Function

    ''' <summary>
    ''' Converts the last pixel position recorded by OnMouseMove into map coordinates through the
    ''' transformation cached by OnClick; only the S key goes on to derive an extent tolerance from
    ''' the point's envelope.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim promptForm As New NumericPromptForm
        Dim pointGeometry As IPoint
        Dim envGeometry As IEnvelope
        Dim aboveExtent As Double

        Try
            pointGeometry = m_pDisplayTransformation.ToMapPoint(globalX, globalY)
            envGeometry = pointGeometry.Envelope
            envGeometry.Expand(1.1, 1.1, True)

            If (keyCode = System.Windows.Forms.Keys.S) Then
                aboveExtent = ArcObjectHelpers.ComputeExtentTolerance(envGeometry)
            End If

        Catch ex As Exception

            ' Any failure, including OnClick not having run yet, is shown with "keyup" appended to
            ' the description.
            MsgBox(Err.Description & "keyup", , Nothing)
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Handles one click: locate the features under the cursor in the current edit layer, pick the
    ''' case by geometry type and feature count, then run the insert routine inside an editor
    ''' operation.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pApp As IApplication
        Dim pM As IMxDocument = Nothing
        Dim pmap As IMap = Nothing
        Dim pA As IActiveView
        Dim pEditLayers As IEditLayers
        Dim pEditor As IEditor
        Dim pEnvelope As IEnvelope
        Dim pFC As IFeatureClass = Nothing
        Dim pFL As IFeatureLayer
        Dim pDS As IGeoDataset
        Dim fuzzyDistance As Double
        Dim nExtractedFeatureCount As Integer
        Dim bInserted As Boolean
        Dim pSR As ISpatialReference
        Dim pMapSR As ISpatialReference
        Dim searchRadius As Double
        Dim invalidArea As IInvalidArea
        Dim pMouseCursor As IMouseCursor
        Dim pMouseLocation As IPoint
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim bIsExtracted As Boolean

        Dim pR As IRubberBand

        ' Tracks whether an operation is open, so the Catch aborts only an operation this click
        ' started.
        Dim bOpStarted As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()
            m_bIsExtracted = True

            pApp = CogoTools.AppContext.MxApplication
            pM = pApp.Document
            pmap = pM.FocusMap
            pMapSR = pmap.SpatialReference
            searchRadius = pM.SearchTolerance
            pA = pmap
            pEditLayers = g_pEditor
            ' The fuzzy tolerance comes from the user settings; zero or a negative value falls
            ' back to the XY tolerance of the current layer's feature class.
            fuzzyDistance = SettingsAccess.Settings.Fuzzy
            If (fuzzyDistance <= 0) Then
                fuzzyDistance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pEditLayers.CurrentLayer.FeatureClass)
            End If
            pMouseLocation = pA.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnvelope = pMouseLocation.Envelope
            ' With asRatio False the search tolerance is added on each side: a click at (100, 200)
            ' with tolerance 5 gives an envelope from (95, 195) to (105, 205) in map units.
            pEnvelope.Expand(pM.SearchTolerance, pM.SearchTolerance, False)
            pEditLayers = g_pEditor
            pFL = pEditLayers.CurrentLayer
            pFC = pFL.FeatureClass
            pDS = pFC
            pSR = pDS.SpatialReference
            ' The envelope must carry the map's spatial reference before Project, so the
            ' projection into the layer's reference knows its source.
            pEnvelope.SpatialReference = pMapSR
            ' The fuzzy tolerance is recalculated for the click point from the layer and map
            ' spatial references.
            fuzzyDistance = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pMouseLocation, fuzzyDistance, pSR, pMapSR)
            pEnvelope.Project(pSR)

            ' The count decides which case below applies; the cursor opened next walks the same
            ' envelope.
            nExtractedFeatureCount = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFC, pSR, "")

            ' The click point is tagged and projected the same way, so distances measured in the
            ' layer's coordinates line up with the envelope.
            pMouseLocation.SpatialReference = pMapSR
            pMouseLocation.Project(pSR)
            Dim pnt As ESRI.ArcGIS.Geometry.IPoint

            ' Collects the screen area to redraw, drawn on the editor's display.
            invalidArea = New ESRI.ArcGIS.Carto.InvalidAreaClass
            invalidArea.Display = g_pEditor.Display
            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFC, pSR, "", StringTable.GetString(287))
            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursorClass
            pMouseCursor.SetCursor(2)
            pFeature = pFeatureCursor.NextFeature()
            ' A click where no feature lies leaves the layer as it is.
            If pFeature Is Nothing Then Exit Sub

            pnt = Nothing

            ' Polygon and polyline layers each have their own case here.
            Select Case pFC.ShapeType
                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                    Dim pPolyBoundary As IPolyline
                    Dim ProxiOperator As IProximityOperator
                    Dim mPolygon As IPolygon
                    mPolygon = pFeature.ShapeCopy
                    ' Distance is measured to the polygon's boundary, so a click deep inside a
                    ' polygon exceeds the search radius and ends without editing: with radius 5, a
                    ' boundary 3 units away proceeds and one 7 units away exits.
                    pPolyBoundary = CType(mPolygon, ESRI.ArcGIS.Geometry.ITopologicalOperator2).Boundary
                    ProxiOperator = pPolyBoundary
                    Dim tmpReturnDistance As Double
                    tmpReturnDistance = ProxiOperator.ReturnDistance(pMouseLocation)
                    If tmpReturnDistance > searchRadius Then Exit Sub
                    ' One polygon under the envelope gets one run; two polygons get a run each
                    ' inside the same operation, so a single undo reverts both.
                    Select Case nExtractedFeatureCount
                        Case 1
                            bIsExtracted = False
                            g_pEditor.StartOperation()
                            bOpStarted = True

                            bInserted = PolygonEditor.ET_InsertVertexRun(pFeatureCursor, pFL, pFeature, pMouseLocation, searchRadius, invalidArea, pnt, bIsExtracted, CType(CogoTools.AppContext.MxApplication, AppRef))

                        ' The second polygon is the cursor's next feature, run with bIsExtracted
                        ' True and with the click point moved to pnt's coordinates as they stand
                        ' after the first run.
                        Case 2
                            bIsExtracted = False
                            g_pEditor.StartOperation()
                            bOpStarted = True
                            bInserted = PolygonEditor.ET_InsertVertexRun(pFeatureCursor, pFL, pFeature, pMouseLocation, searchRadius, invalidArea, pnt, bIsExtracted, CType(CogoTools.AppContext.MxApplication, AppRef))
                            pFeature = pFeatureCursor.NextFeature()
                            bIsExtracted = True
                            pMouseLocation.PutCoords(pnt.X, pnt.Y)
                            bInserted = PolygonEditor.ET_InsertVertexRun(pFeatureCursor, pFL, pFeature, pMouseLocation, searchRadius, invalidArea, pnt, bIsExtracted, CType(CogoTools.AppContext.MxApplication, AppRef))

                        ' Any other count opens no operation and inserts nothing.
                        Case Else
                            Exit Sub
                    End Select

                Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline

                    ' For lines only a single counted feature is edited; any other count ends the
                    ' click without opening an operation.
                    Select Case nExtractedFeatureCount
                        Case 1
                            bIsExtracted = False
                            g_pEditor.StartOperation()
                            bOpStarted = True
                            bInserted = PolygonEditor.ET_InsertVertexRun(pFeatureCursor, pFL, pFeature, pMouseLocation, searchRadius, invalidArea, pnt, bIsExtracted, CType(CogoTools.AppContext.MxApplication, AppRef))
                        Case Else
                            Exit Sub
                    End Select

            End Select
            ' Redraws all screen caches for the area collected during the runs, then commits the
            ' operation under the name shown for undo.
            invalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            g_pEditor.StopOperation("InsertVertex")
            ' Cleared right after StopOperation so a later failure, such as in the table refresh,
            ' does not try to abort an operation already committed.
            bOpStarted = False
            TableWindowHelper.ET_RefreshTable(pFL)
        Catch ex As Exception
            ' Aborting rolls back partial edits from either run before the error is shown.
            If bOpStarted Then g_pEditor.AbortOperation()
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "End of Report" & vbCrLf & "Actor: InsertVertex.MouseDown", , Nothing)
        Finally
            ' Runs on every exit, including the early Exit Sub paths, releasing the COM references
            ' held for the document, map and cursor.
            ArcObjectHelpers.ET_ReleaseObject(pM)
            ArcObjectHelpers.ET_ReleaseObject(pmap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pEditor = Nothing
            pA = Nothing
            pEnvelope = Nothing
            pR = Nothing
            pEditLayers = Nothing
            pFL = Nothing
            pFC = Nothing
            pSR = Nothing
            invalidArea = Nothing
            pMouseCursor = Nothing
            pDS = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only records the pixel position for OnKeyUp; nothing is drawn during movement.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            globalX = X
            globalY = Y

        Catch ex As Exception
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "Actor: InsertVertex.MouseMove", , Nothing)
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub


#End Region



End Class
End Namespace
