' Implements an ArcMap tool that, on a click, finds the single line or polygon feature under the
' cursor in the layer named in the session's layer text box. It asks the user for a distance along
' that feature and passes the feature cursor, distance and units to
' GraphicsGenerators.ET_GraphicPointAtDistance to build the point graphic. OnCreate checks a
' table, then stores the application hook in AppContext, which OnClick and OnMouseDown read later.
' Enabled re-evaluates the layer on every query. The AfterDraw handler can only fire after
' OnClick, because OnClick is what subscribes to the focus map's events.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The fixed GUIDs identify this COM class; changing ClassId registers it as a different class.
''' </summary>
<ComClass(ETGraphicPointAtDistance.ClassId, ETGraphicPointAtDistance.InterfaceId, ETGraphicPointAtDistance.EventsId), _
 ProgId("CytaRen.ETGraphicPointAtDistance")> _
Public NotInheritable Class ETGraphicPointAtDistance
    Inherits BaseTool

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' Builds the CLSID registry key from the type's GUID, with the braces doubled in the format
    ''' string so they appear literally, and adds the class to the ArcMap commands category so it is
    ''' offered as a tool.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    ''' <summary>
    ''' Uses the same key as registration, so unregistering removes exactly the entry that was
    ''' added.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

#Region "class members"
    Private WithEvents m_pActiveViewEvents As Map
    Private m_bEnabled As Boolean
    Private m_sFlag As String
    Private m_pActiveView As IActiveView
    Private m_displayTransformation As IDisplayTransformation
    Private m_screenDisplay As IScreenDisplay
    Private m_ScreenX As Integer
    Private m_ScreenY As Integer
    Private m_bMouseDown As Boolean


    Public Const InterfaceId As String = "89cbcbc1-0855-4e2d-bf6b-814e751fe867"
    Public Const ClassId As String = "e3dcabaa-3956-4988-8899-8338f8f77ecf"
    Public Const EventsId As String = "f2d5c377-1ac0-4dd5-98d4-a65a84992ca9"
#End Region

#Region "class constructor"
    Public Sub New()
        MyBase.m_category = "ET GeoWorks"
        MyBase.m_caption = "Create a Point at a Distance from Line"
        MyBase.m_message = "Create a Point at a Distance from Line"
        MyBase.m_toolTip = "Create a Point at a Distance from Line"
        MyBase.m_name = "RenveTia_GenCreatePointAtDistance"
        MyBase.m_helpID = 1056
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.point_distance_g1
        ' A bad cursor resource is ignored, which leaves the base tool's default cursor instead of
        ' failing construction.
        Try
            Dim iStream As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(iStream)

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "overridden class methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'Check the version
            StringTables.Initialize()

            'Check Version
            Dim s As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If s <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If


            ' Only an ArcMap application hook is accepted. A Nothing hook leaves m_enabled
            ' unchanged, while any other hook type disables the tool.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then

                    AppContext.MxApplication = hook
                    ' m_bEnabled is only refreshed by Enabled, so here it holds whatever the last
                    ' Enabled query computed, or False if none has run yet.
                    MyBase.m_enabled = m_bEnabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            Dim msgRet As MsgBoxResult = MsgBox(Err.Description, , "ET GeoWorks")
        End Try

    End Sub

    ''' <summary>
    ''' Evaluated each time ArcMap asks, so the tool follows edits to the layer text box. Blank text
    ''' or an unknown layer name disables it; otherwise the layer's geometry check decides. The
    ''' result is also cached in m_bEnabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            'If first time then setup drop and text boxes
            If Len(Trim(AppContext.AppSession.textLayer.Text)) > 0 Then
                Dim pLayer As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.textLayer.Text))
                If pLayer Is Nothing Then
                    m_bEnabled = False
                    ' Exit Property returns the Get's default value, False, which matches
                    ' m_bEnabled.
                    Exit Property
                Else
                    m_bEnabled = LayerUtilities.FeatureClassHasGeometry("point at distance", pLayer)
                End If
            Else
                m_bEnabled = False
            End If
            Return m_bEnabled

        End Get
    End Property


    'session event handlers

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try


            ' Refresh causes another draw and therefore another AfterDraw. Resetting the flag to
            ' NOOP makes this a one-shot refresh rather than a repeating redraw.
            If m_sFlag = "REFRESH_SCR_SKETcelle" Then
                Me.m_pActiveView.Refresh()
                m_sFlag = "NOOP"
            End If
        Catch ex As Exception
            MsgBox("Error in Function: " & vbOkOnly & "Error Number: " & Err.Number & vbOkOnly & "Error Description: " & Err.Description & vbOkOnly & "Error Routine Source: " & Err.Source & vbOkOnly & "Occured while executing ETGraphicPointAtDistance.vb -> m_pActiveViewEvents_AfterDraw")
        End Try

    End Sub


    Public Overrides Sub OnClick()
        Dim pApp As IApplication = AppContext.MxApplication
        Dim pDoc As IMxDocument = pApp.Document

        ' Assigning the map to the WithEvents field subscribes AfterDraw, so no draw events reach
        ' this class before the first click. Each click replaces the subscription with the current
        ' focus map.
        m_pActiveView = pDoc.FocusMap
        m_displayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pDoc.FocusMap

        m_screenDisplay = m_pActiveView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try
            Select Case keyCode
                ' 113 is the F2 virtual-key code, so releasing F2 while the tool is active opens
                ' its help topic.
                Case 113
                    AppContext.ET_ShowHelp(0, "etgaw_hlp_markup_point_generation_tools.htm")
            End Select
        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing
        Dim lRet As Integer
        Dim bRet As Boolean
        Dim pActiveView As IActiveView
        Dim lyrEnvelope As IEnvelope
        Dim rb As IRubberBand
        Dim pFC As IFeatureClass = Nothing
        Dim pFCur As IFeatureCursor = Nothing
        Dim pFLayer As IFeatureLayer
        Dim lyrGeoDataset As IGeoDataset
        Dim lyrSpatialRef As ISpatialReference
        Dim pMap As IMap = Nothing
        Dim pMouseCursor As IMouseCursor
        Dim sLayer As String
        Dim sDistanceUnits As String
        Dim selectedDistance As Double

        Try
            m_bMouseDown = True
            pApp = AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            Dim pMapSpatialRef As ISpatialReference
            pMapSpatialRef = pMap.SpatialReference
            pActiveView = pMap
            'Grab the point
            Dim pPoint As IPoint
            ' Screen pixels become map coordinates in the map's spatial reference, which is why
            ' the envelope is tagged with pMapSpatialRef before it is projected.
            pPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            lyrEnvelope = pPoint.Envelope

            'Get a one pixel box around the mouse down location
            lyrEnvelope.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)
            sLayer = Trim(AppContext.AppSession.textLayer.Text)
            sDistanceUnits = AppContext.AppSession.textDistance.Text

            'Check for the layer
            pFLayer = LayerUtilities.GetFeatureLayerByName(sLayer)
            ' Exit Sub inside Try still runs the Finally block, so the COM references are released
            ' on every early exit.
            If pFLayer Is Nothing Then Exit Sub

            'Grab the Polyline and the spatial reference
            Dim pFLFeature As IFeature
            Dim pGeom As IGeometry
            Dim pPath As IPolyline
            Dim pTopoOperator As ITopologicalOperator
            pFC = pFLayer.FeatureClass
            lyrGeoDataset = pFC
            lyrSpatialRef = lyrGeoDataset.SpatialReference
            lyrEnvelope.SpatialReference = pMapSpatialRef
            ' Projecting into the layer's spatial reference lets the search box line up with
            ' feature coordinates when the layer and the map use different coordinate systems.
            lyrEnvelope.Project(lyrSpatialRef)

            'Get the features
            lRet = LayerUtilities.ET_GetFeatureCountByGeometry(lyrEnvelope, pFC, lyrSpatialRef, "line at distance")

            ' Both zero hits and several overlapping features abort with a beep. The user must
            ' click where exactly one feature falls inside the search box.
            If lRet <> 1 Then
                Beep()
                Exit Sub
            End If

            pFCur = LayerUtilities.ET_SearchByGeometry(lyrEnvelope, pFC, lyrSpatialRef, "line at distance", "")

            pFLFeature = pFCur.NextFeature
            ' ShapeCopy returns a separate geometry, so taking the boundary below leaves the
            ' stored feature untouched.
            pGeom = pFLFeature.ShapeCopy

            ' A polyline is used directly, and a polygon is reduced to its boundary so that its
            ' perimeter is measured. Points and other geometry types end the click silently.
            If pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Then
                pPath = pGeom
            ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pTopoOperator = pGeom
                pPath = pTopoOperator.Boundary
            Else
                Exit Sub
            End If

            Dim lPrecision As Integer

            ' Degree-based maps get 8 decimals and others get 3. For example, a path of length
            ' 120.5 in a projected map is offered as 120.500 in total, with a default of half,
            ' 60.250.
            If TypeOf pMapSpatialRef Is IGeographicCoordinateSystem Then
                lPrecision = 8
            Else
                lPrecision = 3
            End If

            'Now ask the question
            Dim PathLength As Double
            PathLength = pPath.Length
            Dim oDLG As New InputDialog

            ' Call the function passing in the data
            ' frmInputBox message, caption, the default value
            ' as well as the position of the box
            ' return a value from the inputbox from the get method

            selectedDistance = oDLG.getModalResult("Choose Distance for ", " Point from the beginning the path", FormatNumber(PathLength, lPrecision), " Distance Units (", FormatNumber(PathLength / 2, lPrecision), ")? ", False, lyrEnvelope)
            ' Zero and negative distances are rejected here. A distance longer than the path is
            ' not checked and is passed on unchanged.
            If selectedDistance <= 0 Then
                Dim msgRet As MsgBoxResult = MsgBox("Distance must be > 0.0")
                Exit Sub
            End If

            'retrieve the feature on which the mouse will snap
            pFCur = LayerUtilities.ET_SearchByGeometry(lyrEnvelope, pFC, lyrSpatialRef, "line at distance", "n/a")

            pPoint.SpatialReference = pMapSpatialRef
            pPoint.Project(lyrSpatialRef)

            'Set cursor to the default hourglass
            pMouseCursor = New MouseCursorClass
            pMouseCursor.SetCursor(2)

            ' The generator receives the cursor rather than the geometry, together with the raw
            ' units text from the session's distance box, the entered distance and the search
            ' envelope.
            bRet = GraphicsGenerators.ET_GraphicPointAtDistance(pFCur, sDistanceUnits, selectedDistance, lyrEnvelope, AppContext.MxApplication)
        Catch ex As Exception
            MsgBox("Error in Function: " & vbOkOnly & "Error Number: " & Err.Number & vbOkOnly & "Error Description: " & Err.Description & vbOkOnly & "Error Routine Source: " & Err.Source & vbOkOnly & "Occured while executing ETGraphicPointAtDistance.vb -> OnMouseDown")
            Exit Sub
        Finally
            ' COM objects are released explicitly rather than left to garbage collection, while
            ' the remaining references are only cleared. pMxDoc, pMap and pFCur start as Nothing,
            ' so this block runs even when the Try fails before they are assigned.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFCur)
            pActiveView = Nothing
            lyrEnvelope = Nothing
            rb = Nothing
            pFLayer = Nothing
            pFC = Nothing
            lyrSpatialRef = Nothing
            pMouseCursor = Nothing
            lyrGeoDataset = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Only records the last pointer position in the screen-coordinate fields; nothing is drawn
    ''' while the mouse moves.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_ScreenX = X
            m_ScreenY = Y
        Catch ex As Exception
            MsgBox("Error in Function: " & vbOkOnly & "Error Number: " & Err.Number & vbOkOnly & "Error Description: " & Err.Description & vbOkOnly & "Error Routine Source: " & Err.Source & vbOkOnly & "Occured while executing ETGraphicPointAtDistance.vb -> OnMouseMove")
        End Try

    End Sub


    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        'Run this at MouseDown EVENTS
    End Sub

#End Region


End Class
End Namespace
