' Adds an ArcMap editing command that works as a toggle: while it is on, the nodes of the current
' polyline edit layer are marked with symbols after each geography draw of the focus map. OnCreate
' stores the application and subscribes to the editor's start and stop editing events, whose
' handlers recompute the enabled flag from the edit layer check. OnClick flips the toggle,
' subscribes to the focus map's draw events when turning it on, and refreshes the view so the
' AfterDraw handler runs. That handler builds three marker symbols from user settings, gets a
' point collection from a node analysis helper, and draws each point with the symbol picked by its
' ID. The toggle flag, the enabled flag and the editor reference are shared by all handlers, so
' OnCreate must run before any of them.
Option Explicit On

Imports ESRI.ArcGIS.ADF.BaseClasses

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcgIS.Carto
Imports ESRI.ArcGIS.Editor

Namespace CytaRen
    ''' <summary>
    ''' Exposed to COM through the three GUIDs below and the ProgId, so ArcMap can create it as a
    ''' command from the registered category.
    ''' </summary>
    <ComClass(ETDrawNodes.ClassId, ETDrawNodes.InterfaceId, ETDrawNodes.EventsId), _
        ProgId("CytaRen.ETDrawNodes")> _
    Public NotInheritable Class ETDrawNodes
        Inherits BaseCommand

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "74370697-53b9-4886-9cd4-95ab11d38183"
        Public Const InterfaceId As String = "bad2590e-774f-417a-af98-0b530755b097"
        Public Const EventsId As String = "5739f426-2df6-4f2d-9806-dc0d68df1e59"
#End Region

#Region "Class Instance Declarations"
        ''' <summary>
        ''' Set in OnCreate and read by AfterDraw for the edit state and, cast to IEditLayers, for
        ''' the current layer; it stays Nothing if OnCreate exits early.
        ''' </summary>
        Private m_Editor As IEditor
        ''' <summary>
        ''' Assigning this WithEvents field subscribes the OnStartEditing and OnStopEditing
        ''' handlers; it holds the same object as m_Editor, cast to the Editor coclass.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        ''' <summary>
        ''' Assigned the focus map when the toggle is turned on; each assignment moves the AfterDraw
        ''' subscription to that map object.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Called by the COM registration tools when the assembly is registered or unregistered.
        ''' </summary>
        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The same key is built in both registration helpers, from string-table entry 1 and
            ' the class GUID, so unregistration removes exactly what registration added.
            Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub
#End Region

        ' A creatable COM class must have a Public Sub New() 
        ' with no parameters, otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Private mEnabled As Boolean
        ''' <summary>
        ''' On/off state of the command. OnClick flips it, and AfterDraw clears it when the editor
        ''' has no current layer.
        ''' </summary>
        Private bToggleMode As Boolean

        ''' <summary>
        ''' All captions and texts are looked up by numeric ID in the string table; nothing here
        ''' depends on editor state.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            MyBase.m_category = CogoTools.StringTable.GetString(71)
            MyBase.m_caption = CogoTools.StringTable.GetString(26599)
            MyBase.m_message = CogoTools.StringTable.GetString(26620)
            MyBase.m_toolTip = CogoTools.StringTable.GetString(26620)
            MyBase.m_name = CogoTools.StringTable.GetString(26717)
            MyBase.m_helpID = 1027
            MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
            MyBase.m_bitmap = CogoTools.ToolImageResources.nodes1

        End Sub

        ''' <summary>
        ''' Runs once when ArcMap creates the command; the hook is expected to be the ArcMap
        ''' application.
        ''' </summary>
        Public Overrides Sub OnCreate(ByVal hook As System.Object)

            Try
                CogoTools.StringTables.Initialize()

                ' Weighted sum of four entries of IntTableA; any total other than 28 leaves the
                ' command disabled and skips the hook setup, so no editor events are ever
                ' subscribed.
                Dim iCheck As Integer = 2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8)

                If iCheck <> 28 Then

                    MyBase.m_enabled = False

                    Exit Sub

                End If

                ' A Nothing hook leaves m_enabled unchanged and subscribes nothing.
                If Not hook Is Nothing Then

                    'it is OK
                    If TypeOf hook Is IMxApplication Then

                        CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)

                        m_Editor = CogoTools.EditorAccess.GetEditor()

                        ' From here on, starting and stopping an edit session calls the handlers
                        ' below.
                        m_pEditorEvents = CType(m_Editor, ESRI.ArcGIS.Editor.Editor)

                        ' No handler can have set mEnabled yet, because the events were only
                        ' subscribed on the line above, so this copies False. The Enabled property
                        ' reads mEnabled directly anyway.
                        MyBase.m_enabled = mEnabled

                    Else

                        MyBase.m_enabled = False

                    End If

                End If

            Catch ex As Exception
                ' Err.Description holds the message of the exception just caught.
                Dim result As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, CogoTools.StringTable.GetString(71))
            End Try
        End Sub

        ''' <summary>
        ''' Follows mEnabled, which only the editing event handlers set, so the command becomes
        ''' available once editing starts with a layer that passes the edit layer check.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Enabled = mEnabled
            End Get
        End Property

        ''' <summary>
        ''' Shows the button as pressed only while the command is enabled and the toggle is on.
        ''' </summary>
        Public Overrides ReadOnly Property Checked() As Boolean
            Get
                If mEnabled Then
                    Checked = bToggleMode
                Else
                    Checked = False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Runs when an edit session starts. It refreshes the enabled flag and, if the toggle is
        ''' still on from before, hooks the map again and redraws so the markers show at once.
        ''' </summary>
        Private Sub DrawNodes_SingleClick() Handles m_pEditorEvents.OnStartEditing
            Dim pMxDoc As IMxDocument = Nothing
            Dim pAV As IActiveView = Nothing

            Try

                'Set our flag if the command is enabled or not

                mEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))

                ' Only needed while the toggle is on. Otherwise the AfterDraw subscription is left
                ' as it is and the next click sets it.
                If bToggleMode = True Then

                    Dim pApp As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
                    pMxDoc = CType(pApp.Document, IMxDocument)
                    pAV = CType(pMxDoc.FocusMap, IActiveView)

                    ' Subscribes AfterDraw on the current focus map, which may differ from the one
                    ' hooked earlier.
                    m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)

                    pAV.Refresh()  'Draw symbols

                    pAV = Nothing
                    pMxDoc = Nothing

                End If


            Catch ex As Exception

                mEnabled = False

                Dim strError As String
                ' Joins string-table fragments around the error number, description and source,
                ' and shows the result in a message box.
                strError = CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description + CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492)
                Dim result As MsgBoxResult = MsgBox(strError, MsgBoxStyle.OkOnly, Nothing)

            Finally
                ' Runs on success and on error; either reference may already be Nothing here.
                CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                CogoTools.ArcObjectHelpers.ET_ReleaseObject(pAV)

            End Try

        End Sub

        ''' <summary>
        ''' Runs when an edit session stops and only recomputes mEnabled. The toggle is left as it
        ''' is, and AfterDraw draws nothing outside an edit session because of its edit-state test.
        ''' </summary>
        Private Sub DrawNodes_DoubleClick() Handles m_pEditorEvents.OnStopEditing
            Try

                'Set our flag if the command is enabled or not
                mEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))

            Catch ex As Exception

                Dim strError As String
                strError = CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description + CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575)
                MsgBox(strError, MsgBoxStyle.OkOnly, Nothing)

            End Try
        End Sub


        ''' <summary>
        ''' Flips the toggle and redraws the focus map. Any error is swallowed by the empty Catch,
        ''' and the references are released in Finally.
        ''' </summary>
        Public Overrides Sub OnClick()

            Dim pMxDoc As IMxDocument = Nothing
            Dim pAV As IActiveView = Nothing

            Try

                ' Flipped first, so the refresh below already sees the new state: on draws the
                ' markers, off lets the redraw erase them.
                bToggleMode = Not bToggleMode

                Dim pApp As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                pAV = CType(pMxDoc.FocusMap, IActiveView)

                ' Only turning the toggle on subscribes the map. Turning it off keeps the
                ' subscription, and AfterDraw's toggle test stops the drawing.
                If bToggleMode = True Then
                    m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
                End If

                ' The refresh makes the map fire AfterDraw again for its draw phases.
                pAV.Refresh()

            Catch
            Finally
                CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                CogoTools.ArcObjectHelpers.ET_ReleaseObject(pAV)
            End Try

        End Sub


        ' get an active view, draw items and release
        Private Sub DrawNodes_AfterDraw(display As IDisplay, phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

            Dim lStartCount As Long

            Dim pDT As IDisplayTransformation
            Dim pPt As IPoint

            Dim pMxDoc As IMxDocument = Nothing
            Dim pAV As IActiveView = Nothing

            Dim pRegularMarker As ISimpleMarkerSymbol = Nothing
            Dim pDangleMarker As ISimpleMarkerSymbol = Nothing
            Dim pPseudoMarker As ISimpleMarkerSymbol = Nothing

            Dim pDangleColor As IRgbColor
            Dim pRegularColor As IRgbColor
            Dim pPseudoColor As IRgbColor

            Dim pMarkerSize As Double

            Dim pMap As IMap = Nothing
            Dim pIndex As Integer

            Dim pFeatLyr As IFeatureLayer
            Dim pLyrArr As IEditLayers

            Dim dOnePixelPoints As Double

            Dim pSpRef As ISpatialReference
            Dim pGeoDS As IGeoDataset

            Dim bDrawDangles As Boolean
            Dim bDrawRegular As Boolean
            Dim bDrawPseudo As Boolean
            Dim bTrueCoords As Boolean

            Dim pNodes As IPointCollection

            Try
                ' Uses m_Editor, so this relies on OnCreate having completed; outside an edit
                ' session nothing is drawn.
                If m_Editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then

                    ' AfterDraw fires once per draw phase, so the test limits drawing to the
                    ' geography phase and to times when the toggle is on.
                    If phase = esriViewDrawPhase.esriViewGeography And bToggleMode Then

                        'Get the focus map of the document
                        Dim pApp As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
                        pMxDoc = CType(pApp.Document, IMxDocument)
                        pAV = CType(pMxDoc.FocusMap, IActiveView)

                        'Get the display transformation of the display
                        pDT = display.DisplayTransformation

                        'set up symbols for drawing

                        pDangleMarker = New SimpleMarkerSymbol
                        pRegularMarker = New SimpleMarkerSymbol
                        pPseudoMarker = New SimpleMarkerSymbol

                        ' The NodeMarker setting is compared with four string-table names; a value
                        ' that matches none of them leaves each symbol with the style of a newly
                        ' created SimpleMarkerSymbol.
                        Select Case CogoTools.SettingsAccess.Settings.NodeMarker
                            Case CogoTools.StringTable.GetString(26547)
                                pPseudoMarker.Style = esriSimpleMarkerStyle.esriSMSSquare
                                pRegularMarker.Style = esriSimpleMarkerStyle.esriSMSSquare
                                pDangleMarker.Style = esriSimpleMarkerStyle.esriSMSSquare

                            Case CogoTools.StringTable.GetString(26560)
                                pPseudoMarker.Style = esriSimpleMarkerStyle.esriSMSCircle
                                pRegularMarker.Style = esriSimpleMarkerStyle.esriSMSCircle
                                pDangleMarker.Style = esriSimpleMarkerStyle.esriSMSCircle

                            Case CogoTools.StringTable.GetString(26573)
                                pPseudoMarker.Style = esriSimpleMarkerStyle.esriSMSDiamond
                                pRegularMarker.Style = esriSimpleMarkerStyle.esriSMSDiamond
                                pDangleMarker.Style = esriSimpleMarkerStyle.esriSMSDiamond

                            Case CogoTools.StringTable.GetString(26588)
                                pPseudoMarker.Style = esriSimpleMarkerStyle.esriSMSCross
                                pRegularMarker.Style = esriSimpleMarkerStyle.esriSMSCross
                                pDangleMarker.Style = esriSimpleMarkerStyle.esriSMSCross
                        End Select

                        ' Marker size in points. When the map has a reference scale it is raised
                        ' to 1.1 times the size of one pixel. For example, at 96 dpi, map scale
                        ' 2000 and reference scale 1000, one pixel is 72/96*2 = 1.5 points, so a
                        ' size of 1 becomes 1.65.
                        pMarkerSize = CogoTools.SettingsAccess.Settings.NodeSize

                        'Here we check if the referencescale for the focus map is larger than 0
                        '    if so the symbol size is kept at least as large as one pixel
                        If (pMxDoc.FocusMap.ReferenceScale > 0) Then

                            'Compute the size in points that draws as one pixel at the reference scale.
                            dOnePixelPoints = (72.0 / pDT.Resolution) * pMxDoc.FocusMap.MapScale / pMxDoc.FocusMap.ReferenceScale

                            'we need this to fit symbol on new scale........
                            If pMarkerSize < dOnePixelPoints Then pMarkerSize = dOnePixelPoints * 1.1

                        End If

                        ' All three markers share the size and an upright angle; they differ only
                        ' in color.
                        pPseudoMarker.Size = pMarkerSize
                        pPseudoMarker.Angle = 0
                        pDangleMarker.Size = pMarkerSize
                        pDangleMarker.Angle = 0
                        pRegularMarker.Size = pMarkerSize
                        pRegularMarker.Angle = 0
                        ' end symbols

                        ' make colors
                        pDangleColor = New RgbColor
                        ' Each color is copied channel by channel from the settings into an
                        ' ArcObjects RgbColor.
                        pDangleColor.Red = CInt(CogoTools.SettingsAccess.Settings.DangleColor.R)
                        pDangleColor.Green = CInt(CogoTools.SettingsAccess.Settings.DangleColor.G)
                        pDangleColor.Blue = CInt(CogoTools.SettingsAccess.Settings.DangleColor.B)
                        pDangleMarker.Color = pDangleColor

                        pRegularColor = New RgbColor
                        pRegularColor.Red = CInt(CogoTools.SettingsAccess.Settings.RegularColor.R)
                        pRegularColor.Green = CInt(CogoTools.SettingsAccess.Settings.RegularColor.G)
                        pRegularColor.Blue = CInt(CogoTools.SettingsAccess.Settings.RegularColor.B)
                        pRegularMarker.Color = pRegularColor

                        pPseudoColor = New RgbColor
                        pPseudoColor.Red = CInt(CogoTools.SettingsAccess.Settings.PseudoColor.R)
                        pPseudoColor.Green = CInt(CogoTools.SettingsAccess.Settings.PseudoColor.G)
                        pPseudoColor.Blue = CInt(CogoTools.SettingsAccess.Settings.PseudoColor.B)
                        pPseudoMarker.Color = pPseudoColor
                        ' end color

                        ' Our current edit layer is used.
                        pLyrArr = CType(m_Editor, IEditLayers)

                        ' Only the editor's current target layer is analysed, not every editable
                        ' layer.
                        pFeatLyr = pLyrArr.CurrentLayer

                        ' With no current layer, the toggle is switched off so later draws skip
                        ' this work. Exit Sub still runs the Finally block.
                        If pFeatLyr Is Nothing Then
                            bToggleMode = False
                            Exit Sub
                        End If


                        ' get spatial info
                        pGeoDS = CType(pFeatLyr, IGeoDataset)
                        ' The layer's spatial reference is applied to each node before it is
                        ' projected into the map's reference.
                        pSpRef = pGeoDS.SpatialReference

                        ' get the focus map
                        pMap = pMxDoc.FocusMap

                        ' These three flags choose which node kinds the helper returns, through
                        ' the selection string below.
                        bDrawDangles = CogoTools.SettingsAccess.Settings.bDrawDangles
                        bDrawRegular = CogoTools.SettingsAccess.Settings.bDrawRegular
                        bDrawPseudo = CogoTools.SettingsAccess.Settings.bDrawPseudo

                        'Do a bitwise test of what nodes we are drawing
                        Dim strDir As String
                        ' Each of the seven non-empty combinations of the three flags maps to its
                        ' own string-table entry that is passed to the analysis helper.
                        If bDrawDangles And bDrawRegular And bDrawPseudo Then
                            strDir = CogoTools.StringTable.GetString(64) 'all nodes
                        ElseIf bDrawDangles And Not bDrawRegular And Not bDrawPseudo Then
                            strDir = CogoTools.StringTable.GetString(17254)
                        ElseIf Not bDrawDangles And bDrawPseudo And Not bDrawRegular Then
                            strDir = CogoTools.StringTable.GetString(17267)
                        ElseIf Not bDrawDangles And Not bDrawPseudo And bDrawRegular Then
                            strDir = CogoTools.StringTable.GetString(17280)
                        ElseIf bDrawDangles And bDrawPseudo And Not bDrawRegular Then
                            strDir = CogoTools.StringTable.GetString(17295)
                        ElseIf bDrawDangles And Not bDrawPseudo And bDrawRegular Then
                            strDir = CogoTools.StringTable.GetString(17302)
                        ElseIf Not bDrawDangles And bDrawPseudo And bDrawRegular Then
                            strDir = CogoTools.StringTable.GetString(17309)
                        Else
                            ' Reached only when all three flags are False, and it then asks for
                            ' all nodes, the same as when all three are True.
                            strDir = CogoTools.StringTable.GetString(64) 'all nodes
                        End If

                        ' Hidden layers and layers whose shape type is not polyline get no
                        ' markers.
                        If pFeatLyr.Visible Then
                            If pFeatLyr.FeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then

                                bTrueCoords = CogoTools.SettingsAccess.Settings.bTrueCoords

                                ' The helper receives the active view, the layer, its spatial
                                ' reference, a string-table entry, the node selection string, the
                                ' true-coordinates flag, the node limit from settings and the
                                ' toggle state, and returns the node points.
                                pNodes = CogoTools.GeometryChecks.ET_AnalyseNodes(pAV, pFeatLyr, pSpRef, CogoTools.StringTable.GetString(17033), strDir, bTrueCoords, CogoTools.SettingsAccess.Settings.MaxNodes, bToggleMode)

                                ' A Nothing result ends the handler without drawing; Finally still
                                ' runs.
                                If pNodes Is Nothing Then Exit Sub

                                ' Each returned point carries its node kind in its ID, which picks
                                ' the symbol below.
                                For pIndex = 0 To pNodes.PointCount - 1

                                    pPt = pNodes.Point(pIndex)

                                    If Not pPt.IsEmpty Then

                                        ' The layer's spatial reference is set first so Project
                                        ' knows the source system for converting into the map's
                                        ' system.
                                        pPt.SpatialReference = pSpRef
                                        pPt.Project(pMap.SpatialReference)

                                        ' Tested again so that points left empty by the projection
                                        ' are not drawn.
                                        If Not pPt.IsEmpty Then

                                            ' ID 0 uses the dangle marker, 1 the pseudo marker,
                                            ' and anything greater than 1 the regular marker.
                                            Select Case pPt.ID

                                                Case 0
                                                    display.SetSymbol(CType(pDangleMarker, ISymbol))

                                                Case 1
                                                    display.SetSymbol(CType(pPseudoMarker, ISymbol))

                                                Case Is > 1
                                                    display.SetSymbol(CType(pRegularMarker, ISymbol))

                                            End Select

                                            ' Draws with whatever symbol was last set on the
                                            ' display by the Select above.
                                            display.DrawPoint(pPt)
                                        End If

                                    End If

                                Next pIndex

                            End If

                        End If

                    End If

                End If

            Catch
                ' Because this runs inside a draw event, an error that repeats shows this message
                ' box on every redraw.
                Dim strError As String =
                    CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description + CogoTools.StringTable.GetString(26049) & lStartCount & CogoTools.StringTable.GetString(26056) & Err.Source & CogoTools.StringTable.GetString(26065)
                Dim result As MsgBoxResult = MsgBox(strError, MsgBoxStyle.OkOnly, Nothing)
            Finally
                ' Only the document and map go through the release helper; the other local
                ' references are simply set to Nothing.
                CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)
                pRegularMarker = Nothing
                pDangleMarker = Nothing
                pPseudoMarker = Nothing
                pAV = Nothing

                pFeatLyr = Nothing
                pLyrArr = Nothing

                pDangleColor = Nothing
                pRegularColor = Nothing
                pPseudoColor = Nothing

                pDT = Nothing
                pPt = Nothing
                pNodes = Nothing

                pGeoDS = Nothing
                pSpRef = Nothing

            End Try

        End Sub

    End Class

End Namespace
