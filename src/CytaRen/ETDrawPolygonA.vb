' Implements an ArcMap editing tool that sketches a polygon from mouse clicks and stores it in the
' current edit layer, with attributes taken from a floating grid form. OnCreate connects the
' editor and its events. OnClick caches the focus map's display objects and opens the form.
' OnMouseMove tracks and snaps the cursor into m_pSketchPoint, and a left OnMouseDown starts or
' extends the rubber-band feedback at that point, which OnDblClick completes through
' am_AddPolygon. Other mouse buttons copy field values from a nearby feature into the grid, and
' am_GetAttributes reads the checked rows back when the polygon is written.
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem

Imports System.Windows.Forms

Imports System.IO

Imports CogoTools


Namespace CytaRen
''' <summary>
''' COM-visible command class; the GUID constants feed the ComClass attribute, and BaseTool supplies
''' the command and tool members that ArcMap calls.
''' </summary>
<ComClass(ETDrawPolygonA.ClassId, ETDrawPolygonA.InterfaceId, ETDrawPolygonA.EventsId), _
 ProgId("CytaRen.ETDrawPolygonA")> _
Public NotInheritable Class ETDrawPolygonA
    Inherits BaseTool

#Region "Class GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "4178f5cf-21c0-4b16-85ff-bda0ef7b10ff"
    Public Const InterfaceId As String = "4a61723e-8d00-4f18-965f-c44d0da8f235"
    Public Const EventsId As String = "67fd128f-26d9-439d-80a5-49269523da58"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and places the class in the ArcMap commands
    ''' category so ArcMap can list it.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are escaped literal braces, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Mirror of ArcGISCategoryRegistration that removes the category entry under the same key.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region


    ''' <summary>
    ''' Editor extension obtained in OnCreate; the mouse handlers also cast it to IEditLayers and
    ''' ISnapEnvironment, so it must be set before they run.
    ''' </summary>
    Private m_pEditor As IEditor

    ''' <summary>
    ''' The same editor held as the concrete Editor class so WithEvents can hook its events;
    ''' assigning it in OnCreate attaches the handlers below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Focus map assigned in OnClick; assigning it subscribes the AfterDraw handler.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Value reported by Enabled, recomputed by OnCreate and by the editor event handlers.
    ''' </summary>
    Dim m_bEnabled As Boolean
    ''' <summary>
    ''' AfterDraw compares this with c_ET_ActiveViewRefresh and clears it after the single refresh
    ''' that match triggers.
    ''' </summary>
    Dim m_sRefreshState As String
    Dim m_pActiveView As IActiveView
    Dim m_pDisplayTransform As IDisplayTransformation
    Dim m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last cursor position in screen pixels, recorded by OnMouseMove and used by OnKeyUp to place
    ''' its prompt.
    ''' </summary>
    Dim m_lastX As Integer
    Dim m_lastY As Integer
    Dim m_bDrawing As Boolean
    ''' <summary>
    ''' Rubber-band polygon being sketched; Nothing means no sketch is in progress, and
    ''' am_AddPolygon always resets it to Nothing.
    ''' </summary>
    Dim m_pPolygonFeedback As INewPolygonFeedback
    Dim m_pStartPoint As IPoint
    Dim m_pStatusBar As IStatusBar
    Dim m_pStartEnvelope As IEnvelope
    ''' <summary>
    ''' Vertices added to the current sketch; am_AddPolygon writes a feature only when this is at
    ''' least 2.
    ''' </summary>
    Dim m_lPointCount As Long
    Dim m_pSnapEnvironment As ISnapEnvironment
    ''' <summary>
    ''' Snapped map location of the cursor, replaced on every mouse move; OnMouseDown uses this
    ''' rather than its own X and Y arguments.
    ''' </summary>
    Dim m_pSketchPoint As IPoint
    ''' <summary>
    ''' True once the snap agent has been drawn at m_pSketchPoint, so the next move inverts it again
    ''' to erase it first.
    ''' </summary>
    Dim m_bAgentDrawn As Boolean

    ''' <summary>
    ''' Sets BaseTool's display properties; any failure building the embedded cursor leaves the
    ''' default cursor in place.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = modCommon.c_sCommandCategory
        MyBase.m_caption = modCommon.c_sToolName
        MyBase.m_message = "Draw a polygon with one or two points & press a to open attributes dialog.... Double click to add polygon."
        MyBase.m_toolTip = "Draw a polygon with one or two points"
        MyBase.m_name = "ETDrawPolygonA"   'Unique id, non-localizable (e.g. "MyCategory_MyCommand")

        MyBase.m_helpID = 1042

        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.polygon_att
        Try
            Dim memStream As New IO.MemoryStream(ToolImageResources.CROSS02) 'Custom cursor  

            Me.m_cursor = New System.Windows.Forms.Cursor(memStream)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs once when ArcMap creates the tool and receives the application as the hook.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'check for license 
            StringTables.Initialize()
            ' StringTables.Initialize must run first so these table entries are filled; when the
            ' weighted sum does not match, the hook is ignored and the base enabled flag is
            ' cleared.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) = 28) Then
                If Not (hook Is Nothing) Then

                    ' Only an ArcMap application hook is accepted; it is stored in AppContext for
                    ' every later handler.
                    If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                        AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                        ' Get the editor extension for use later.
                        m_pEditor = EditorAccess.GetEditor()
                        ' Assigning the WithEvents field is what attaches the OnStartEditing,
                        ' OnStopEditing and OnCurrentTaskChanged handlers.
                        m_pEditorEvents = CType(m_pEditor, Editor)
                        ' If editing is already under way, no OnStartEditing event will arrive, so
                        ' enablement is computed here; otherwise m_bEnabled stays False until
                        ' editing starts.
                        Select Case m_pEditor.EditState
                            Case esriEditState.esriStateEditing
                                m_bEnabled = LayerUtilities.IsValidEditLayer(ET_AnnotationClassName, False, False)
                        End Select

                        ' Seed point so Refresh and OnMouseDown have a point object before the
                        ' first mouse move replaces it.
                        m_pSketchPoint = New Point
                        m_pSnapEnvironment = CType(m_pEditor, ESRI.ArcGIS.Editor.ISnapEnvironment)
                    Else
                        MyBase.m_enabled = False
                    End If
                End If
            Else
                MyBase.m_enabled = False
            End If

        Catch ex As Exception
            ' Err.Description is filled from the caught exception through VB's Err object.
            MsgBox(Err.Description, , modCommon.c_sCommandCategory)
        End Try
    End Sub

    ''' <summary>
    ''' Returning True always lets the user switch to another tool.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Deactivate = True
    End Function

    ''' <summary>
    ''' Returning True tells the framework the right click was handled, so no context menu opens and
    ''' non-left buttons go to the attribute copy in OnMouseDown.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        OnContextMenu = True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = m_bEnabled
        End Get
    End Property

    ''' <summary>
    ''' Re-checks the target layer when the edit task changes and closes the attribute form so the
    ''' next click builds a fresh one.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCurrentTaskChanged() Handles m_pEditorEvents.OnCurrentTaskChanged
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(ET_AnnotationClassName, False, False)
            If m_bEnabled Then
                ' Reading CurrentLayer.FeatureClass throws when there is no current layer, and the
                ' Catch then disables the tool.
                Dim editLayers As IEditLayers = CType(m_pEditor, IEditLayers)
                Dim currentLayer As IFeatureClass = editLayers.CurrentLayer.FeatureClass
            End If

            ' Clearing ToolHost after Close lets OnClick and am_CreateLayout create a new form
            ' later.
            If (Not (AppContext.ToolHost) Is Nothing) Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If
        Catch ex As Exception
            m_bEnabled = False
        End Try
    End Sub

    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(ET_AnnotationClassName, False, False)
            If m_bEnabled Then
                ' An exception here leaves m_bEnabled at the value just computed, because this
                ' Catch does not reset it.
                Dim editLayers As IEditLayers = CType(m_pEditor, IEditLayers)
                Dim currentLayer As IFeatureClass = editLayers.CurrentLayer.FeatureClass
            End If

            If (Not (AppContext.ToolHost) Is Nothing) Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ending the edit session disables the tool and discards the form.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEnabled = False
            If (Not (AppContext.ToolHost) Is Nothing) Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fires after every draw phase; the flag is cleared right after Refresh so the draw that
    ''' Refresh causes does not trigger another.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If (m_sRefreshState = c_ET_ActiveViewRefresh) Then
                m_pActiveView.Refresh()
                m_sRefreshState = Nothing
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs when the tool is chosen; it caches the focus map, its display transformation and its
    ''' screen display for the mouse handlers.
    ''' </summary>
    Public Overrides Sub OnClick()

        ' Set the application 
        Dim pApp As IApplication = AppContext.MxApplication
        ' Set the document
        Dim pMxDoc As IMxDocument = pApp.Document
        Try
            m_pActiveView = pMxDoc.FocusMap
            m_pDisplayTransform = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay

            m_pStatusBar = pApp.StatusBar
            ' Resetting the agent flag keeps the first move from inverting an agent that was never
            ' drawn.
            m_lPointCount = 0
            m_bAgentDrawn = False

            ' The form is created only when none exists; later clicks reuse it.
            If (AppContext.ToolHost Is Nothing) Then
                AppContext.ToolHost = New AttributeEditorForm2
                With AppContext.ToolHost
                    .AppDisplay = AppContext.MxApplication.Display
                    .MxDocument = pMxDoc
                    .Show()
                End With
            End If
        Catch
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub

    ' Provides support for keyboard events
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        ' Only the A key does anything: it prompts near the cursor for a priority, stores it in
        ' the settings and saves them.
        Dim a_getStringPoint As New ComboPromptOptionsForm


        Try
            ' The prompt is anchored at the map point of the last mouse move, with its envelope
            ' expanded by a ratio of 1.1 about its center.
            Dim pPoint As IPoint = m_pDisplayTransform.ToMapPoint(m_lastX, m_lastY)
            Dim pEnv As IEnvelope = pPoint.Envelope
            pEnv.Expand(1.1, 1.1, True)

            If (keyCode = Keys.A) Then
                Dim sPriority As String
                Dim sPriorityDefault As String

                Dim DefaultPriority As Short = 0

                ' Default priority to Priority.
                DefaultPriority = SettingsAccess.Settings.Priority
                ' FormatPriority turns the stored short into the default answer text, and
                ' ParsePriority converts the answer back.
                sPriorityDefault = ArcObjectHelpers.FormatPriority(CStr(CInt(DefaultPriority)))
                sPriority = a_getStringPoint.getModalResult(modCommon.c_sCommandCategory, "Option for default Font", sPriorityDefault, pEnv, _
                                                            "Enter font size and color to use as default.")

                ' An empty answer keeps the old priority, but the settings are saved in both
                ' cases.
                If (Len(sPriority) > 0) Then
                    DefaultPriority = CShort(ArcObjectHelpers.ParsePriority(sPriority))
                    SettingsAccess.Settings.Priority = DefaultPriority
                End If
                SettingsAccess.Settings.Save()

            End If
        Catch
            MsgBox(Err.Description & " Problem overriding OnKeyUp")
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Left button (1) builds the sketch; any other button copies values from a feature near the
    ''' cursor into the grid.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMapDoc As IMap = Nothing


        Try


            Dim sketchPoint As IPoint
            sketchPoint = m_pSketchPoint
            sketchPoint = m_pSketchPoint
            ' Shows the attribute form, anchored at the snapped point, when it is missing or
            ' hidden; a visible form is left unchanged.
            am_CreateLayout((sketchPoint))

            Select Case Button
                Case 1
                    ' The first left click starts the feedback and counts one vertex, and each
                    ' later click adds one; three clicks leave m_lPointCount at 3.
                    If (m_pPolygonFeedback Is Nothing) Then
                        m_pPolygonFeedback = New NewPolygonFeedback
                        m_pPolygonFeedback.Display = m_pScreenDisplay

                        ' Display is set before Start so the rubber band draws on the screen
                        ' display cached by OnClick.
                        m_pPolygonFeedback.Start((sketchPoint))
                        m_pStartPoint = sketchPoint
                        m_pStartEnvelope = sketchPoint.Envelope
                        m_lPointCount = 1
                    Else
                        m_pPolygonFeedback.AddPoint(sketchPoint)
                        m_lPointCount = m_lPointCount + 1
                    End If
                Case Else
                    Dim dSearchTolerance As Double
                    Dim pApp As IApplication = AppContext.MxApplication
                    pMxDoc = pApp.Document
                    dSearchTolerance = pMxDoc.SearchTolerance
                    Dim editLayers As IEditLayers
                    Dim pEnv As IEnvelope = sketchPoint.Envelope
                    ' With asRatio False the tolerance is added on each side in map units;
                    ' tolerance 2 around (100,50) gives an envelope from 98 to 102 by 48 to 52.
                    pEnv.Expand(dSearchTolerance, dSearchTolerance, False)
                    editLayers = CType(m_pEditor, IEditLayers)
                    Dim pFeatureClass As IFeatureClass
                    ' The search targets the layer currently chosen for edits, so its feature
                    ' class is passed both as the searched class and as the last argument.
                    Dim pFeatureLayer As IFeatureLayer = editLayers.CurrentLayer
                    pFeatureClass = pFeatureLayer.FeatureClass
                    Dim pGeoDataset As IGeoDataset = CType(pFeatureClass, IGeoDataset)
                    Dim pSpatialReference As ISpatialReference = pGeoDataset.SpatialReference
                    am_GetValuesInFields(pEnv, pFeatureClass, pSpatialReference, pFeatureClass)
            End Select

        Catch
            ' The message is built from numbered StringTable entries around the error number,
            ' description and source.
            Dim nResult As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub

    ' Provides support for mouse move event 
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        ' Each move erases the previous snap agent, snaps the new point, draws the agent there and
        ' drags the sketch's floating vertex.
        Try
            m_lastX = X
            m_lastY = Y

            ' InvertAgent draws by inversion, so drawing at the same point twice erases it; the
            ' old point must be inverted before m_pSketchPoint is replaced.
            If m_bAgentDrawn Then
                m_pEditor.InvertAgent(m_pSketchPoint, 0)
            End If
            m_bAgentDrawn = True

            m_pSketchPoint = m_pDisplayTransform.ToMapPoint(X, Y)
            Dim bSnapped As Boolean
            ' SnapPoint moves this point object itself onto a snap target when one is within
            ' tolerance.
            bSnapped = m_pSnapEnvironment.SnapPoint(m_pSketchPoint)
            m_pEditor.InvertAgent(m_pSketchPoint, 0)

            If Not (m_pPolygonFeedback Is Nothing) Then
                Dim newPoint As IPoint
                newPoint = m_pSketchPoint

                m_pPolygonFeedback.MoveTo(newPoint)
            End If
        Catch ex As Exception
            Dim nResult As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
        End Try


    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

    ''' <summary>
    ''' Redraws the agent and any sketch onto the given device context, then re-reads the focus map
    ''' and its screen display.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = AppContext.MxApplication
        pMxDoc = pApp.Document

        Try
            m_pEditor.InvertAgent(m_pSketchPoint, hDC)

            If Not (m_pPolygonFeedback Is Nothing) Then
                m_pPolygonFeedback.Refresh(hDC)
            End If

            m_pActiveView = pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay

        Catch ex As Exception
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try


    End Sub

    ''' <summary>
    ''' Completes the sketch and writes it as a feature in the current edit layer inside one edit
    ''' operation, then refreshes the table window and repaints the area.
    ''' </summary>
    Private Sub am_AddPolygon()
        Dim aEditLayer As IEditLayers
        Dim aEditFeatureLayer As IFeatureLayer
        Dim aEditGeoDataset As IGeoDataset
        Dim aSpatialReference As ISpatialReference
        Dim aFeatureClass As IFeatureClass

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing

        Dim aFeatureCursor As IFeatureCursor = Nothing
        Dim aFeatureBuffer As IFeatureBuffer = Nothing

        Dim pGeometry As IPolygon
        Dim pTopoOp As ITopologicalOperator2
        Dim atPriority As Short


        Try
            Dim aEditor As IEditor
            Dim bEditing As Boolean
            Dim pApp As IApplication

            aEditor = EditorAccess.GetEditor()
            bEditing = ArcObjectHelpers.ET_IsValidCurrEditSession(aEditor)

            atPriority = SettingsAccess.Settings.Priority

            ' Get map
            pApp = CType(AppContext.MxApplication, IApplication)
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap

            ' Set up ISDO references
            aEditLayer = CType(aEditor, IEditLayers)
            aEditFeatureLayer = aEditLayer.CurrentLayer
            aFeatureClass = aEditFeatureLayer.FeatureClass
            aEditGeoDataset = CType(aEditFeatureLayer, IGeoDataset)
            aSpatialReference = aEditGeoDataset.SpatialReference

            ' With no sketch there is nothing to add; Finally still runs and releases the
            ' references.
            If (m_pPolygonFeedback Is Nothing) Then
                Exit Sub
            Else
                ' Stop ends the rubber band and returns the polygon in map coordinates.
                pGeometry = m_pPolygonFeedback.Stop
            End If

            If Not pGeometry Is Nothing Then
                ' A sketch with only one click is dropped here, since Finally clears the feedback
                ' either way.
                If m_lPointCount >= 2 Then

                    Dim pInvalidArea As IInvalidArea
                    pInvalidArea = New InvalidArea


                    ' Sometimes get a problem with this line of code if 
                    ' polygon is not valid
                    pInvalidArea.Add(pGeometry)
                    ' The geometry is tagged with the map's spatial reference first so Project can
                    ' convert it into the layer's spatial reference.
                    pGeometry.SpatialReference = pMap.SpatialReference
                    pGeometry.Project(aSpatialReference)

                    pTopoOp = CType(pGeometry, ITopologicalOperator2)
                    ' Clearing IsKnownSimple makes Simplify check and repair ring orientation and
                    ' self-intersections before the feature is stored.
                    pTopoOp.IsKnownSimple = False
                    pTopoOp.Simplify()

                    Dim i As Integer
                    i = LayerUtilities.ET_GetFeatureCountByGeometry(pGeometry, aFeatureClass, aSpatialReference, c_ET_AnnotationField)

                    Dim dictionary As System.Collections.Generic.Dictionary(Of String, String)
                    ' Checked grid rows become the field-name and value pairs passed to the
                    ' polygon writer.
                    dictionary = am_GetAttributes()

                    ' Create the feature.  
                    aEditor.StartOperation()
                    ' The write sits between StartOperation and StopOperation so the new feature
                    ' is one undoable step named Add Polygon.
                    Dim IRetFeat As Boolean = PolygonEditor.ET_AddPolygonA(aEditFeatureLayer, pGeometry, atPriority, pInvalidArea, dictionary, True, AppContext.MxApplication)
                    aEditor.StopOperation("Add Polygon")

                    TableWindowHelper.ET_RefreshTable(aEditFeatureLayer)

                    pInvalidArea.Display = aEditor.Display

                    ' Invalidating every screen cache repaints the region so the new feature
                    ' appears.
                    pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
                End If
            End If

        Catch
            ' This error handler is for trapping 
            ' QueryInterface errors 

            Dim nResult As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(2158))
        Finally
            ' Finally releases the COM references and drops the feedback, so the next left click
            ' starts a new sketch.
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            Call ArcObjectHelpers.ET_ReleaseObject(pMap)
            Call ArcObjectHelpers.ET_ReleaseObject(aFeatureCursor)
            Call ArcObjectHelpers.ET_ReleaseObject(aFeatureBuffer)

            aEditLayer = Nothing
            aEditFeatureLayer = Nothing
            aEditGeoDataset = Nothing
            aSpatialReference = Nothing
            aFeatureClass = Nothing

            m_pPolygonFeedback = Nothing
            pTopoOp = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Makes sure the attribute form exists and is showing: no form creates one, a hidden form is
    ''' reused, and a visible form is left as is; when shown, it is bound to the document and
    ''' display and anchored at aPoint.
    ''' </summary>
    Private Sub am_CreateLayout(ByVal aPoint As IPoint)
        Dim aApp As IApplication
        Dim aMxDoc As IMxDocument
        Dim lLayoutHook As Boolean

        aApp = AppContext.MxApplication
        aMxDoc = aApp.Document

        Try
            If (AppContext.ToolHost Is Nothing) Then
                AppContext.ToolHost = New AttributeEditorForm2
                lLayoutHook = True ' Open layout window
            Else
                If AppContext.ToolHost.Visible Then
                    lLayoutHook = False ' layout window is open
                Else
                    lLayoutHook = True ' layout window exists but is hidden
                End If
            End If

            If (lLayoutHook) Then
                With AppContext.ToolHost
                    .MxDocument = aMxDoc
                    .AppDisplay = AppContext.MxApplication.Display
                    .AnchorPoint = aPoint
                    .Show()
                End With
            End If

        Catch
            Call ArcObjectHelpers.ET_ReleaseObject(aMxDoc)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the grid's value column from a feature found in aEnv; column 0 holds the field name,
    ''' column 1 a check box and column 2 the value.
    ''' </summary>
    Private Sub am_GetValuesInFields(ByVal aEnv As IEnvelope, ByVal aFeatureClass As IFeatureClass, ByVal aSpatialReference As ISpatialReference, ByVal bFeatureClass As IFeatureClass)
        Dim aRow As Integer
        Dim sFldValue As String
        Dim bChecked As Boolean
        Dim aCheckboxCell As DataGridViewCheckBoxCell
        Dim aFldIndx As Integer

        Dim aFeature As IFeature
        Dim aFeatureCursor As IFeatureCursor = Nothing

        Try

            ' Only the first feature the cursor returns is used; when none is found the grid is
            ' untouched.
            aFeatureCursor = LayerUtilities.ET_SearchByGeometry(aEnv, aFeatureClass, aSpatialReference, c_ET_AnnotationField, "*")
            aFeature = aFeatureCursor.NextFeature
            If Not (aFeature Is Nothing) Then
                ' RefreshEdit puts a cell in edit mode back to its stored value, so an unfinished
                ' edit does not hide the values written below.
                AppContext.ToolHost.AttributeGrid.RefreshEdit()
                Dim sFldName As String
                For aRow = 0 To AppContext.ToolHost.AttributeGrid.RowCount - 1
                    sFldName = AppContext.ToolHost.AttributeGrid.Rows(aRow).Cells(0).Value.ToString
                    aFldIndx = aFeature.Fields.FindField(sFldName)
                    ' Checked rows whose field exists get the trimmed value, or c_ET_Null for
                    ' DBNull; unchecked rows are left alone; rows naming a field the feature lacks
                    ' are blanked whatever their check box says.
                    If Not aFldIndx = -1 Then
                        ' Update cell values for fields in panel with fields from input feature
                        aCheckboxCell = AppContext.ToolHost.AttributeGrid.Rows(aRow).Cells(1)
                        bChecked = aCheckboxCell.Value
                        If bChecked Then
                            sFldValue = aFeature.Value(aFldIndx).ToString
                            If Not (aFeature.Value(aFldIndx) Is Global.System.DBNull.Value) Then
                                AppContext.ToolHost.AttributeGrid.Rows(aRow).Cells(2).Value = Trim(sFldValue)
                            Else
                                AppContext.ToolHost.AttributeGrid.Rows(aRow).Cells(2).Value = c_ET_Null
                            End If
                        End If
                    Else ' Default to blank cell if field name does not exist
                        AppContext.ToolHost.AttributeGrid.Rows(aRow).Cells(2).Value = ""
                    End If
                Next aRow
                Dim bRefreshed As Boolean
                ' Called again so a cell still in edit mode shows the newly written value.
                bRefreshed = AppContext.ToolHost.AttributeGrid.RefreshEdit()
            End If
        Catch
        Finally
            Call ArcObjectHelpers.ET_ReleaseObject(aFeatureCursor)
        End Try

    End Sub

    ''' <summary>
    ''' Collects checked rows with a value into a name-to-text map, and for duplicate field names
    ''' the first row wins; on error it shows the message and returns Nothing, which am_AddPolygon
    ''' passes on to ET_AddPolygonA.
    ''' </summary>
    Private Function am_GetAttributes() As Dictionary(Of String, String)
        Dim aFieldName As String ' field name as in the dictionary 
        Dim aFieldValue As String
        Dim aCheckboxCell As DataGridViewCheckBoxCell
        Dim am_dictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)

        Try

            For j As Integer = 0 To AppContext.ToolHost.AttributeGrid.RowCount - 1
                aCheckboxCell = AppContext.ToolHost.AttributeGrid.Rows(j).Cells(1)
                If aCheckboxCell.Value Then
                    If AppContext.ToolHost.AttributeGrid.Rows(j).Cells(2).Value IsNot Nothing Then
                        aFieldName = AppContext.ToolHost.AttributeGrid.Rows(j).Cells(0).Value.ToString()
                        aFieldValue = AppContext.ToolHost.AttributeGrid.Rows(j).Cells(2).Value.ToString()
                        If am_dictionary.ContainsKey(aFieldName) Then
                            Continue For
                        Else
                            am_dictionary.Add(aFieldName, aFieldValue)
                        End If
                    End If
                End If
            Next
            Return am_dictionary
        Catch
            Dim nStyle As MsgBoxResult = MsgBox(Err.Description)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Double click completes the current sketch and stores it through am_AddPolygon.
    ''' </summary>
    Public Overrides Sub OnDblClick()

        Call am_AddPolygon()
    End Sub
End Class
End Namespace
