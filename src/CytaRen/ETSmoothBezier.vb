' An ArcMap editing tool that smooths line features with a Bezier pass inside a rectangle the user
' drags. OnMouseDown tracks the rectangle and projects it into the edit layer's coordinates. It
' then finds the matching features and runs PolylineOperations.ET_SmoothRun on them inside one
' undoable edit operation. Pressing S opens a prompt that stores a smoothness value between 2 and
' 20 in the settings, which OnMouseDown reads. Editor start and stop events keep pBool, the
' enabled flag, up to date. OnClick must run before OnKeyUp, because it caches the display
' transformation that OnKeyUp uses with the mouse position recorded by OnMouseMove.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Display
Imports System.Windows.Forms
Imports System.IO
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The three GUIDs here repeat ClassId, InterfaceId and EventsId below, and COM registration uses
''' them, so a change must be made in both places.
''' </summary>
<ComClass("d5864c20-1f69-482d-a45d-cc5fd46ef757", "3eef4183-18f2-442b-83c0-760becc1aa5b", "3d36b732-c315-4a83-8ed1-486a5218e1e3"), _
    ProgId("CytaRen.ETSmoothBezier")>
Public NotInheritable Class ETSmoothBezier
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"

    Public Const ClassId As String = "d5864c20-1f69-482d-a45d-cc5fd46ef757"
    Public Const InterfaceId As String = "3eef4183-18f2-442b-83c0-760becc1aa5b"
    Public Const EventsId As String = "3d36b732-c315-4a83-8ed1-486a5218e1e3"

#End Region

#Region "Class Constructor Code"

    'Constructor
    Public Sub New()
        MyBase.New()
        'Category for the Tool
        m_category = Base_Strings.Tool_Map_Editor_Category
        'Caption of the Tool
        m_caption = Base_Strings.Tool_ETMakeParallelCurve_Caption
        'Tooltip message for the Tool
        m_message = Base_Strings.Tool_ETMakeParallelCurve_Message
        'Tooltip text for the Tool
        m_toolTip = Base_Strings.Tool_ETMakeParallelCurve_ToolTip
        'Name of the Tool
        m_name = Base_Strings.Commands_ETSmoothBezier_Name
        'Help Context ID
        m_helpID = 1011

        'Name of the Help File
        m_helpFile = AppContext.HelpFilePath
        'Image associated with the Tool
        m_bitmap = ToolImageResources.bezier7

        ' If the cursor resource cannot be read, the exception is discarded and m_cursor is left
        ' as it was, so the constructor never fails over the cursor.
        Try

            'Create a new Memory Stream
            Dim ms As MemoryStream = New MemoryStream(ToolImageResources.Select_Rect_ET)

            'Get the New Cursor
            Me.m_cursor = New System.Windows.Forms.Cursor(ms)

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "ESRI Component Category Registrar generated code"

    ''' <summary>
    ''' Runs when the assembly is registered for COM, passing this type so its CLSID can be entered
    ''' in the ArcMap command categories.
    ''' </summary>
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The key is built from the type's GUID through the CLSID_KEY pattern, and unregistration
        ' builds the same key, so the two calls pair up.
        Dim sKey As String = String.Format(System_Strings.CLSID_KEY, registerType.GUID)

        'Register the command with all the appropriate ArcGIS component categories
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim sKey As String = String.Format(System_Strings.CLSID_KEY, registerType.GUID)

        MxCommands.Unregister(sKey)
    End Sub

#End Region

#Region "Private Members"

    ''' <summary>
    ''' The editor fetched in OnCreate; it is also assigned to m_pEditorEvents so the editing event
    ''' handlers below get wired.
    ''' </summary>
    Private den As ESRI.ArcGIS.Editor.IEditor

    ''' <summary>
    ''' Assigning these WithEvents fields connects the Handles subs: the editor drives start and
    ''' stop editing, and the map drives AfterDraw.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    'Did we get the object once already?
    Private pBool As Boolean                    'True if Editor exists

    ''' <summary>
    ''' When this equals Param_NoDisplay, the next AfterDraw refreshes the view once and switches
    ''' the value to Param_AddDisplay.
    ''' </summary>
    Private DisplayString As String

    'AV + display
    Private AV As IActiveView
    ''' <summary>
    ''' Set in OnClick and used by OnKeyUp to turn the stored pixel position into a map point.
    ''' </summary>
    Private displayTransformation As IDisplayTransformation
    Private activeScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay

    ''' <summary>
    ''' Last mouse position in screen pixels, written by OnMouseMove and read by OnKeyUp.
    ''' </summary>
    Private CurrX As Integer
    Private CurrY As Integer
    ''' <summary>
    ''' Set True only while OnMouseDown is tracking the rubber band rectangle.
    ''' </summary>
    Private DisplayBoth As Boolean

#End Region

#Region "'Public Overrides"

    ''' <summary>
    ''' Enables the tool only when the hook is the ArcMap application, and stores it in AppContext
    ''' for OnClick and OnMouseDown to use.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        'Enabled
        Try
            'Activate the Tool if a valid Hook is present.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then

                    AppContext.HookApplication = CType(hook, IMxApplication)
                    'Get Editor
                    den = EditorAccess.getEditor()
                    'Set Private Member / Cast Global member
                    m_pEditorEvents = den
                    ' pBool is checked only when an edit session is already running; otherwise it
                    ' keeps its default False until OnStartEditing fires.
                    If den.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                        pBool = LayerUtilities.IsValidEditLayer(sCross_Section_Pts)
                    End If

                    m_enabled = pBool
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, Base_Strings.Tool_Map_Editor_Category)
        End Try
    End Sub
    ''' <summary>
    ''' Returns pBool rather than m_enabled, so the enabled state follows the editor events after
    ''' OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get

            Return pBool
        End Get
    End Property

    ''' <summary>
    ''' When editing stops, the layer check is run again; if it throws, the tool is forced to
    ''' disabled.
    ''' </summary>
    Private Sub m_pEditor_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            pBool = LayerUtilities.IsValidEditLayer(sCross_Section_Pts)

        Catch ex As Exception
            pBool = False

            Dim pResp As MsgBoxResult
            pResp = MsgBox(Base_Strings.Err_Msg_Start & CStr(Err.Number) & Base_Strings.Err_Msg_NxtLn & Err.Description & Base_Strings.Err_Msg_NxtLn & Err.Source & Base_Strings.Err_Msg_NxtLn & System_Strings.Commands_ETContourSm_Name & Base_Strings.Err_Msg_End)

        End Try

    End Sub
    ''' <summary>
    ''' When editing starts, the layer check is run again; if it throws, pBool keeps its previous
    ''' value.
    ''' </summary>
    Private Sub RefreshEnabledState() Handles m_pEditorEvents.OnStartEditing
        Try
            pBool = LayerUtilities.IsValidEditLayer(sCross_Section_Pts)

        Catch ex As Exception
            Dim pResp As MsgBoxResult
            pResp = MsgBox(Base_Strings.Err_Msg_Start & CStr(Err.Number) & Base_Strings.Err_Msg_NxtLn & Err.Description & Base_Strings.Err_Msg_NxtLn & Err.Source & Base_Strings.Err_Msg_NxtLn & System_Strings.Commands_ETContourSm_Name & Base_Strings.Err_Msg_End)

        End Try

    End Sub
    ''' <summary>
    ''' AfterDraw fires on every redraw, so the flag check makes the Refresh a one-time step per
    ''' reset rather than a refresh on each draw.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, _
                                             ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        'Handle this event to drawing on top of the map
        Try
            If DisplayString = System_Strings.Param_NoDisplay Then

                AV.Refresh()
                DisplayString = System_Strings.Param_AddDisplay
            End If

        Catch ex As Exception
            Dim pResp As MsgBoxResult
            pResp = MsgBox(Base_Strings.Err_Msg_Start & CStr(Err.Number) & Base_Strings.Err_Msg_NxtLn & Err.Description & Base_Strings.Err_Msg_NxtLn & Err.Source & Base_Strings.Err_Msg_NxtLn & System_Strings.Commands_ETContourSm_Name & Base_Strings.Err_Msg_End)
        End Try
    End Sub
    ''' <summary>
    ''' Caches the focus map as the active view, along with its transformation and screen display.
    ''' Assigning m_pActiveViewEvents hooks AfterDraw.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim thisApp As IApplication
        Dim thisDoc As IMxDocument

        thisApp = AppContext.HookApplication
        thisDoc = thisApp.Document

        'Get AV
        AV = thisDoc.FocusMap

        'Get Transformation
        displayTransformation = AV.ScreenDisplay.DisplayTransformation

        'Holds the main Map file for the current project
        m_pActiveViewEvents = CType(thisDoc.FocusMap, Map)

        'Holds the Screen Display
        activeScreenDisplay = AV.ScreenDisplay

    End Sub
    ''' <summary>
    ''' Only the S key does anything. The last mouse position becomes a map point, and the envelope
    ''' around it is passed to RangePromptForm along with the limits 2 and 20.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim bezParEach As Short
        Dim tmpString As String

        Try
            Dim pPtBase As ESRI.ArcGIS.Geometry.IPoint

            pPtBase = displayTransformation.ToMapPoint(CurrX, CurrY)

            'Make an Envelope around the point
            Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
            pEnv = pPtBase.Envelope
            pEnv.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case Asc("S")
                    Dim qmForm As New RangePromptForm
                    bezParEach = SettingsAccess.Settings.BezierSmoothness
                    tmpString = qmForm.getModalResult(System_Strings.CS_Parallel_Interval_Caption, CStr(bezParEach), "",
                                                      System_Strings.CS_Parallel_ProfileLineHelp, System_Strings.CS_Parallel_ProfileLineDef, 2, 20, 0, 0, pEnv)

                    'Validate
                    If Not IsNumeric(Split(tmpString, ET_SP)(0)) Then

                        MsgBox(System_Strings.Err_Msg_InvalidRefVal)
                        Exit Sub
                    End If
                    ' Only the first ET_SP-separated field is used. A reply of 12 is stored as 12,
                    ' while 1 or 25 falls back to 5. A value too large for a Short makes CShort
                    ' throw, which the Catch below reports.
                    bezParEach = CShort(Split(tmpString, ET_SP)(0))
                    'Validate between 2 & 20
                    If bezParEach < 2 Or bezParEach > 20 Then
                        bezParEach = 5
                    End If

                    'Save into Registry
                    SettingsAccess.Settings.BezierSmoothness = bezParEach
                    ' Saved so the next OnMouseDown reads the new smoothness from the settings.
                    SettingsAccess.Settings.Save()

            End Select

            Exit Sub
        Catch ex As Exception
            MsgBox(Err.Description & System_Strings.Err_TryAgain)
        End Try
    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    ''' <summary>
    ''' Runs the whole smoothing pass for one drag: track the rectangle, optionally prompt, project,
    ''' count and search, then smooth inside a single edit operation.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim IsSuccessful As Boolean
        Dim numPolys As Integer
        Dim AV As IActiveView
        Dim pEditLayers As IEditLayers
        Dim pEditor As IEditor
        Dim pEnvelope As IEnvelope
        Dim pFC As IFeatureClass
        Dim pFeatCursor As IFeatureCursor = Nothing
        Dim pLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pSpRefClass As ISpatialReference
        Dim pMouseCursor As IMouseCursor

        Dim pDoc As IMxDocument = Nothing
        Dim pEnvArea As IArea

        Dim pInvalidArea As IInvalidArea
        Dim pRubberBand As IRubberBand
        Dim bezParEach As Short
        Dim parAllBoth As Boolean
        Dim addToSelect As Boolean
        Dim tmpString As String
        Dim opStarted As Boolean = False

        Try
            pEditor = EditorAccess.getEditor()

            DisplayBoth = True

            'Do we Have Edit Lock??
            Dim hasEditLock As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            Dim pApp As IApplication = AppContext.HookApplication
            pDoc = pApp.Document
            pMap = pDoc.FocusMap
            Dim pMapSpRefClass As ISpatialReference = pMap.SpatialReference


            AV = pMap

            pEditLayers = pEditor

            'Get the box from the User
            pRubberBand = New RubberEnvelope
            ' TrackNew returns once the user finishes dragging, and the result is in map
            ' coordinates. A Nothing result ends the click without any edit.
            pEnvelope = pRubberBand.TrackNew(pDoc.ActiveView.ScreenDisplay, Nothing)
            DisplayBoth = False

            If pEnvelope Is Nothing Then Exit Sub

            ' The editor's current target layer supplies the feature class that is searched and
            ' edited.
            pLayer = pEditLayers.CurrentLayer
            pFC = pLayer.FeatureClass

            bezParEach = SettingsAccess.Settings.BezierSmoothness
            ' When BezierParEach is set, the smoothness is asked for on every drag, with the same
            ' validation and 2 to 20 fallback as OnKeyUp.
            parAllBoth = SettingsAccess.Settings.BezierParEach

            If parAllBoth Then
                Dim pQueryBox As New RangePromptForm
                tmpString = pQueryBox.getModalResult(System_Strings.CS_Parallel_Interval_Caption, CStr(bezParEach), "",
                                                  System_Strings.CS_Parallel_ProfileLineHelp, System_Strings.CS_Parallel_ProfileLineDef, 2, 20, 0, 0, pEnvelope)

                'Validate
                If Not IsNumeric(Split(tmpString, ET_SP)(0)) Then

                    MsgBox(System_Strings.Err_Msg_InvalidRefVal)
                    Exit Sub
                End If
                bezParEach = CShort(Split(tmpString, ET_SP)(0))
                'Validate between 2 & 20
                If bezParEach < 2 Or bezParEach > 20 Then
                    bezParEach = 5
                End If

                'Save into Registry
                SettingsAccess.Settings.BezierSmoothness = bezParEach
                SettingsAccess.Settings.Save()

            End If

            'Get the Layers Spatial Reference
            pGeoDataset = pFC
            pSpRefClass = pGeoDataset.SpatialReference

            'Project to SpRefClass of Map
            pEnvelope.SpatialReference = pMapSpRefClass

            ' The envelope is tagged with the map's spatial reference before projecting, so
            ' Project converts from map coordinates into the layer's coordinates used by the
            ' search.
            pEnvelope.Project(pSpRefClass)

            ' Returning on a count of zero or less leaves the click before any edit operation is
            ' started.
            numPolys = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFC, pSpRefClass, System_Strings.FL_Longest)
            If numPolys <= 0 Then Exit Sub

            pEnvArea = CType(pEnvelope, IArea)

            pInvalidArea = New InvalidAreaClass
            pInvalidArea.Display = pEditor.Display

            'Shift key held down
            If Shift = 1 Then
                addToSelect = True
            Else
                addToSelect = False

            End If

            ' The cursor over the features found in the envelope, which ET_SmoothRun consumes
            ' together with numPolys.
            pFeatCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFC, pSpRefClass, System_Strings.FL_Longest, System_Strings.AddLower)

            ' opStarted lets the Catch abort only an operation that was actually started.
            pEditor.StartOperation()
            opStarted = True

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            ' The smoothing pass gets the smoothness, the feature count and pInvalidArea, so the
            ' changed regions can be redrawn afterward.
            IsSuccessful = PolylineOperations.ET_SmoothRun(pFC, pFeatCursor, System_Strings.CS_Parallel_Interval_Caption, bezParEach, 0, numPolys, pInvalidArea, pSpRefClass, AppContext.HookApplication)

            ' Redraws the collected regions in all screen caches, so the smoothed lines show up at
            ' once.
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ' Closing the operation under the tool's name turns the whole pass into one undo step.
            pEditor.StopOperation(Base_Strings.Commands_ETSmoothBezier_Name)
            opStarted = False

            TableWindowHelper.ET_RefreshTable(pLayer)

        Catch ex As Exception
            ' Rolls back partial edits when ET_SmoothRun or a later step throws.
            If opStarted Then pEditor.AbortOperation()
            Dim pResp As MsgBoxResult
            pResp = MsgBox(Base_Strings.Err_Msg_Start & CStr(Err.Number) & Base_Strings.Err_Msg_NxtLn & Err.Description & Base_Strings.Err_Msg_NxtLn & Err.Source & Base_Strings.Err_Msg_NxtLn & Base_Strings.Commands_ETSmoothBezier_Name & Base_Strings.Err_Msg_End)
        Finally
            ' Finally also runs on each early Exit Sub, so pFeatCursor can still be Nothing here
            ' when it is released.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)

            pEditor = Nothing
            AV = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing
            pEditLayers = Nothing
            pLayer = Nothing
            pFC = Nothing
            pSpRefClass = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Only records the position; OnKeyUp uses it to place the prompt envelope.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            CurrX = X
            CurrY = Y

        Catch ex As Exception
            MsgBox(Base_Strings.Err_Msg_Start & CStr(Err.Number) & Base_Strings.Err_Msg_NxtLn & Err.Description & Base_Strings.Err_Msg_NxtLn & Err.Source & Base_Strings.Err_Msg_NxtLn & Base_Strings.Commands_ETSmoothBezier_Name & Base_Strings.Err_Msg_End)
        End Try
    End Sub

    ''' <summary>
    ''' Left empty because the whole drag is handled inside OnMouseDown by TrackNew.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region
End Class
End Namespace
