' Implements an ArcMap editing tool that simplifies the polylines of the current edit layer inside
' a rectangle the user drags on the map. OnCreate attaches the editor's start and stop editing
' events, and those handlers keep m_isEnabled current; the Enabled property reports that flag.
' OnClick caches the focus map's active view and display objects, and OnKeyUp depends on that
' cache, so the tool must be clicked before a key press can work. OnMouseMove records the cursor
' position so that pressing S opens the tolerance prompt there and saves a new default.
' OnMouseDown tracks the rectangle, projects it into the layer's spatial reference, finds the
' features it touches and generalizes them inside one undoable edit operation.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices

Namespace CytaRen
''' <summary>
''' The COM attributes expose the class under a fixed ProgId so that ArcMap can create it as a tool;
''' the three GUID constants below give it its COM identity.
''' </summary>
<ComClass(ETGeneralize.ClassId, ETGeneralize.InterfaceId, ETGeneralize.EventsId), _
 ProgId("CytaRen.ETGeneralize")> _
Public NotInheritable Class ETGeneralize
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' Changing any of these GUIDs registers the tool as a different COM class, so existing
    ''' registrations no longer point to it.
    ''' </summary>
    Public Const ClassId As String = "9d33e84c-adef-459b-9938-1949b21a7636"
    Public Const InterfaceId As String = "f8b9f623-74c6-4513-9039-fe3167577700"
    Public Const EventsId As String = "45e4cfd4-c59d-4a6d-903d-c211ac284bdc"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary> 
    ''' Required method for ArcGIS Component Category registration -  
    ''' Do not modify the contents of this method with the code editor. 
    ''' </summary> 
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The category key is built by inserting the type's GUID into a format string from the
        ' string table, and MxCommands registration makes ArcMap list the tool among its commands.
        Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
    End Sub

    ''' <summary> 
    ''' Required method for ArcGIS Component Category unregistration -  
    ''' Do not modify the contents of this method with the code editor. 
    ''' </summary> 
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
    End Sub

#End Region
#End Region

#Region "Class"

    ''' <summary>
    ''' m_editor and m_pEditorEvents refer to the same editor object. The second is typed as the
    ''' coclass so that the Handles clauses below can attach to its events.
    ''' </summary>
    Private m_editor As ESRI.ArcGIS.Editor.IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned only in OnClick, so ActiveViewAfterDraw cannot fire until the tool has been clicked
    ''' at least once.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    Private m_isEnabled As Boolean
    Private m_rubberState As String
    Private m_activeView As ESRI.ArcGIS.Carto.IActiveView
    Private m_displayTransformation As ESRI.ArcGIS.Display.IDisplayTransformation
    Private m_screenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Screen pixel coordinates, updated on each mouse move and read by OnKeyUp to place the
    ''' tolerance prompt.
    ''' </summary>
    Private m_cursorX As Integer, m_cursorY As Integer
    Private m_restoreRubberBand As Boolean

    Public Sub New()
        MyBase.New()
        ' Notice that IDs used here are intended for local testing.
        ' Make sure you have unique IDs for distributing your solution.
        m_category = CogoTools.StringTable.GetString(71) ' localizable text
        m_caption = CogoTools.StringTable.GetString(27401)
        m_message = CogoTools.StringTable.GetString(88455)
        m_toolTip = CogoTools.StringTable.GetString(88631)
        m_name = CogoTools.StringTable.GetString(88911)
        m_helpID = 1010
        m_helpFile = CogoTools.AppContext.HelpFilePath
        m_bitmap = CogoTools.ToolImageResources.generalize7

        ' If the cursor resource fails to load, the error is swallowed and the tool keeps the
        ' default cursor.
        Try
            Dim fs As New System.IO.MemoryStream(CogoTools.ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(fs)
        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            CogoTools.StringTables.Initialize()
            ' If the weighted sum of these four table entries is not 28, the tool is disabled and
            ' setup ends before the hook is read, so no editor events are wired.
            If 2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8) <> 28 Then m_enabled = False : Exit Sub
            If Not hook Is Nothing Then

                If TypeOf hook Is IMxApplication Then
                    CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                    m_editor = CogoTools.EditorAccess.GetEditor

                    m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)


                    ' The tool is enabled at load only when an edit session is already running.
                    ' Otherwise m_isEnabled stays False until OnStartEditing fires.
                    If m_editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                        m_isEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))
                    End If
                    m_enabled = m_isEnabled

                Else
                    m_enabled = False
                End If

            End If

        Catch ex1 As Exception
            Dim response As MsgBoxResult = MsgBox(Err.Description, , CogoTools.StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' ArcMap polls this property; it returns the flag that the editor event handlers maintain, not
    ''' m_enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = m_isEnabled
        End Get
    End Property

    ''' <summary>
    ''' Each new edit session re-checks whether the current edit layer meets the criterion named by
    ''' the string-table entry. On failure the tool is disabled and the error is shown.
    ''' </summary>
    Private Sub EditorStateChanged() Handles m_pEditorEvents.OnStartEditing
        Try

            m_isEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))
        Catch ex As System.Exception

            m_isEnabled = False

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                 & CogoTools.StringTable.GetString(352) & Err.Description _
                 & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492))

        End Try
    End Sub

    ''' <summary>
    ''' When editing stops the check is repeated. Unlike the start handler, an exception here leaves
    ''' the previous flag value in place.
    ''' </summary>
    Private Sub EditorRefreshed() Handles m_pEditorEvents.OnStopEditing
        Try
            m_isEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))

        Catch ex As System.Exception

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                    & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575))
        End Try

    End Sub

    ''' <summary>
    ''' The refresh runs only when m_rubberState holds the first marker. The state then switches to
    ''' the second marker so that the redraw this Refresh causes does not trigger another refresh.
    ''' </summary>
    Private Sub ActiveViewAfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try

            If m_rubberState = CogoTools.StringTable.GetString(94) Then
                m_activeView.Refresh()
                m_rubberState = CogoTools.StringTable.GetString(101)
            End If


        Catch ex As System.Exception

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                    & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4644))
        End Try

    End Sub

    ''' <summary>
    ''' Caches the focus map's view, transformation and screen display for use by OnKeyUp. Running
    ''' it again on each activation keeps the cache on the current focus map.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim boHook As ESRI.ArcGIS.Framework.IApplication
        boHook = CogoTools.AppContext.MxApplication
        Dim l_pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        l_pMxDocument = boHook.Document

        m_activeView = l_pMxDocument.FocusMap
        m_displayTransformation = m_activeView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = l_pMxDocument.FocusMap
        m_screenDisplay = m_activeView.ScreenDisplay
    End Sub


    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim k_GenTol As Double
        Dim gdlgtol As New CogoTools.NumericPromptForm
        Try ' Ask input generalization tolerance
            ' Turns the last cursor pixel into a map point whose envelope has zero size, then
            ' scales it by 1.1 about its centre. If OnClick has not run yet,
            ' m_displayTransformation is Nothing and the error reaches the message box.
            Dim by_Env As IEnvelope = m_displayTransformation.ToMapPoint(m_cursorX, m_cursorY).Envelope
            by_Env.Expand(1.1, 1.1, True)
            ' Only the S key acts; any other key is ignored after the envelope has been computed.
            If keyCode = System.Windows.Forms.Keys.S Then
                k_GenTol = CogoTools.SettingsAccess.Settings.GenTol
                k_GenTol = gdlgtol.getModalResult(CogoTools.StringTable.GetString(27355) _
                                           , k_GenTol, CogoTools.StringTable.GetString(6779) _
                                           , False, by_Env)
                ' Entering 2.5 stores and saves 2.5 as the default tolerance, while entering 0 or
                ' a negative value leaves the saved setting unchanged.
                If k_GenTol > 0 Then
                    CogoTools.SettingsAccess.Settings.GenTol = k_GenTol
                    CogoTools.SettingsAccess.Settings.Save()

                End If
            End If

        Catch ex As Exception

            Dim response As MsgBoxResult = MsgBox(Err.Description & CogoTools.StringTable.GetString(106))
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub


    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim n_IsFirstPoint As Boolean
        Dim k_GenTol As Double
        Dim numdigits As Integer
        Dim l_pMxDocument As IMxDocument = Nothing
        Dim by_PMap As IMap = Nothing
        Dim l_pEditor As ESRI.ArcGIS.Editor.IEditor
        Dim l_pEditorActiveView As IActiveView
        Dim InvArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim l_pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor

        Dim l_pArea As IArea
        Dim fd_SRn As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim fd_SRc As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim l_pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim by_rubberEnvelope As ESRI.ArcGIS.Display.IRubberBand
        Dim by_Env As IEnvelope
        Dim currentFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim l_pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim l_Cursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim by_Dlg As New CogoTools.NumericPromptForm
        Dim by_GeoDsfc As IGeoDataset

        Dim bOpStarted As Boolean = False
        Try

            ' The editor is fetched again on each click instead of reusing m_editor.
            l_pEditor = CogoTools.EditorAccess.GetEditor

            m_restoreRubberBand = True    'Set flag for restore Rubber envelope
            Dim n_EsriProd As Boolean = CogoTools.ArcObjectHelpers.ET_IsValidCurrEditSession(l_pEditor)

            Dim l_pApp As ESRI.ArcGIS.Framework.IApplication
            l_pApp = CogoTools.AppContext.MxApplication

            l_pMxDocument = CType(l_pApp.Document, IMxDocument)

            'get the map
            by_PMap = l_pMxDocument.FocusMap
            fd_SRn = by_PMap.SpatialReference
            l_pEditorActiveView = CType(by_PMap, ESRI.ArcGIS.Carto.IActiveView)

            ' The editor object also implements IEditLayers; with Option Strict Off, a plain
            ' assignment performs the cast.
            l_pEditLayers = l_pEditor

            'Get rubber envelope interactively


            'initialize new rubber band object

            by_rubberEnvelope = New RubberEnvelopeClass
            'track the rectangle interactively and return envelope

            by_Env = CType(by_rubberEnvelope.TrackNew(l_pEditorActiveView.ScreenDisplay, Nothing), IEnvelope)
            ' Cleared once TrackNew returns, which means the user has finished dragging.
            m_restoreRubberBand = False    'reset flag for Rubber envelope


            ' No rectangle means the method returns before any edit operation exists, so there is
            ' nothing to abort. Finally still releases the COM objects.
            If by_Env Is Nothing Then

                Exit Sub
            End If


            currentFeatureLayer = l_pEditLayers.CurrentLayer
            l_pFeatureClass = currentFeatureLayer.FeatureClass
            k_GenTol = CogoTools.SettingsAccess.Settings.GenTol

            ' With GenParEach on, every drag prompts for a tolerance. Otherwise the saved value is
            ' used silently, for example 2.5 from an earlier S key press.
            If CogoTools.SettingsAccess.Settings.GenParEach = True Then
                k_GenTol = by_Dlg.getModalResult(CogoTools.StringTable.GetString(27355) _
                                           , k_GenTol, CogoTools.StringTable.GetString(6779) _
                                           , False, by_Env)
                ' A zero or negative entry cancels this drag with a message and leaves the saved
                ' tolerance untouched.
                If k_GenTol <= 0 Then
                    Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(25824))
                    Exit Sub
                End If

                CogoTools.SettingsAccess.Settings.GenTol = k_GenTol
                CogoTools.SettingsAccess.Settings.Save()

            End If

            'get spatial reference information from the feature class containing the polyline
            by_GeoDsfc = CType(l_pFeatureClass, IGeoDataset)
            fd_SRc = by_GeoDsfc.SpatialReference

            ' The envelope was tracked in map coordinates, so it is tagged with the map's
            ' reference and then projected into the feature class's reference. This lets the
            ' search compare it with stored coordinates even when the map and layer use different
            ' projections.
            by_Env.SpatialReference = fd_SRn
            by_Env.Project(fd_SRc)
            ' Counts the features matched by the projected envelope and a filter from the string
            ' table. A count of zero ends the method before any edit starts, and a positive count
            ' is passed to ET_Generalize.
            numdigits = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(by_Env, l_pFeatureClass, fd_SRc, CogoTools.StringTable.GetString(266))
            If numdigits <= 0 Then Exit Sub
            l_pArea = by_Env

            ' Clear inv. area
            InvArea = New ESRI.ArcGIS.Carto.InvalidAreaClass
            ' Binding the invalid area to the editor's display lets ET_Generalize add changed
            ' shapes, and Invalidate below then redraws them in every screen cache.
            InvArea.Display = l_pEditor.Display

            If Shift = 1 Then
                n_IsFirstPoint = True
            Else
                n_IsFirstPoint = False
            End If

            ' Opens a cursor over the same envelope, with the same filter plus a second
            ' string-table argument. Its rows are what ET_Generalize edits.
            l_Cursor = CogoTools.LayerUtilities.ET_SearchByGeometry(by_Env, l_pFeatureClass, fd_SRc, CogoTools.StringTable.GetString(266), CogoTools.StringTable.GetString(287))

            ' The operation opens only after the search succeeds, and bOpStarted records this so
            ' the Catch block aborts only an operation that is actually open.
            l_pEditor.StartOperation()
            bOpStarted = True
            'changes cursor to Wait cursor.
            l_pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursorClass
            l_pMouseCursor.SetCursor(2)

            ' The result replaces the value set from Shift above.
            n_IsFirstPoint = CogoTools.PolylineOperations.ET_Generalize(l_Cursor, k_GenTol, fd_SRc, fd_SRn, numdigits, InvArea, CogoTools.AppContext.MxApplication)

            InvArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ' Closing the operation gives the undo entry its label. The flag is reset before the
            ' table refresh, so an error there does not try to abort a committed operation.
            l_pEditor.StopOperation(CogoTools.StringTable.GetString(27374))
            bOpStarted = False
            CogoTools.TableWindowHelper.ET_RefreshTable(currentFeatureLayer)

        Catch ex1 As Exception
            ' Aborting rolls back any partial edits made before the error.
            If bOpStarted Then l_pEditor.AbortOperation()

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                    & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(1214))
        Finally
            ' Finally runs on success, on the early Exit Sub paths and after an error, so these
            ' COM references are always released.
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(l_pMxDocument)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(by_PMap)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(l_Cursor)

            l_pEditor = Nothing
            l_pEditorActiveView = Nothing
            by_Env = Nothing
            by_rubberEnvelope = Nothing
            l_pEditLayers = Nothing
            currentFeatureLayer = Nothing
            l_pFeatureClass = Nothing
            fd_SRc = Nothing
            InvArea = Nothing
            l_pMouseCursor = Nothing
            by_GeoDsfc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only records the pointer position. Reading it later in OnKeyUp is what ties the tolerance
    ''' prompt to where the cursor is.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        ' position
        Try

            m_cursorX = X   'Current cursor ScreenX
            m_cursorY = Y   'Current cursor ScreenY

        Catch ex1 As Exception

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                & CogoTools.StringTable.GetString(352) & Err.Description _
                & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4754))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region

End Class
End Namespace
