' Provides an ArcMap tool that lets the user drag a rectangle and passes the current edit layer's
' features inside it to PolylineOperations.ET_RemoveDupPolylines, all within one edit operation.
' OnCreate attaches the tool to the application and subscribes to editor events. OnClick caches
' the focus map's view, transformation and screen display, and subscribes to the map's draw
' events. OnMouseDown tracks the rectangle, projects it into the feature class's spatial
' reference, then counts and searches the features it covers. OnMouseMove stores the last cursor
' position so OnKeyUp can build an envelope around it, which needs OnClick to have run first.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Imports System.IO

Namespace CytaRen
''' <summary>
''' ComClass takes its class, interface and event GUIDs from the constants declared further down, so
''' changing them changes the COM identity under which ArcMap finds the tool.
''' </summary>
<ComClass(ETRemoveDupPolylines.ClassId, ETRemoveDupPolylines.InterfaceId, ETRemoveDupPolylines.EventsId), ProgId("CytaRen.ETRemoveDupPolylines")> _
Public NotInheritable Class ETRemoveDupPolylines
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool
    ''' <summary>
    ''' Editor obtained in OnCreate; the same object also becomes the event source for
    ''' m_pEditorEvents.
    ''' </summary>
    Private m_ieditor As IEditor

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, adding the class to the ArcMap commands
    ''' category so ArcMap lists it as a command.
    ''' </summary>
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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces are literal, so the key is the class's CLSID registry key,
        ' HKEY_CLASSES_ROOT\CLSID\{91ae725d-aa5c-4afe-9ac7-e79dca63133e}.
        Dim sCATID As String = _
        String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sCATID)
    End Sub

    ''' <summary>
    ''' Mirrors the registration; the key must be built exactly as in ArcGISCategoryRegistration, or
    ''' the category entry is left behind.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sCATID As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sCATID)
    End Sub
#End Region

    Public Const ClassId As String = "91ae725d-aa5c-4afe-9ac7-e79dca63133e"
    Public Const InterfaceId As String = "62eacab1-c4e9-445b-96d3-05911d6a5b5d"
    Public Const EventsId As String = "93a2d432-088b-4cdc-90f0-e2b9747aa368"

    ''' <summary>
    ''' Captions, tooltip and name come from StringTable by numeric id, so the texts depend on that
    ''' table's contents.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(104467)
        MyBase.m_message = StringTable.GetString(104520)
        MyBase.m_toolTip = StringTable.GetString(104662)
        MyBase.m_name = StringTable.GetString(105016)
        MyBase.m_helpID = 1033

        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.removeDupPolylines1
        ' The cursor is built from an embedded byte resource; if that fails, the exception is
        ' swallowed and m_cursor keeps its prior value.
        Try
            Dim ms As New MemoryStream(ToolImageResources.Select_Rect_ET)
            Me.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    Public Overrides Sub OnCreate(ByVal hook As Object)
        'le hook doit etre l'objet Application
        Try
            'verify the license
            Call StringTables.Initialize()

            ' The tool disables itself and skips all hook setup unless this weighted sum of
            ' StringTables.IntTableA entries, filled by Initialize just above, equals 28.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If

            ' A Nothing hook leaves m_enabled untouched, while a hook that is not an
            ' IMxApplication disables the tool.
            If hook IsNot Nothing Then
                If Not TypeOf hook Is IMxApplication Then
                    Me.m_enabled = False
                Else
                    'Pointage de l'application ESRI et du IEditor - Pour tous 
                    AppContext.MxApplication = hook
                    m_ieditor = EditorAccess.GetEditor
                    ' Assigning the editor to the WithEvents field is what wires up
                    ' m_pEditorEvents_OnStopEditing below.
                    Me.m_pEditorEvents = m_ieditor
                    ' Enabled reports m_bEditEnabled, not m_enabled, so this copy does not decide
                    ' what ArcMap shows.
                    m_enabled = m_bEditEnabled
                End If
            End If
        Catch
            ' Any failure during setup is shown with the category string as the box title; the
            ' tool's state stays as far as setup got.
            Dim nReturn As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''Private variables
    Private m_bEditEnabled As Boolean
    ''' <summary>
    ''' Drives the one-shot refresh in AfterDraw: the value "mark" triggers a refresh and is then
    ''' replaced by "soft.mark".
    ''' </summary>
    Private m_sWorkspaceID As String
    ''' <summary>
    ''' View, transformation and screen display of the focus map, cached by OnClick and Nothing
    ''' until the tool is clicked.
    ''' </summary>
    Private m_pIActiveView As IActiveView
    Private m_pIDisplayTransformation As IDisplayTransformation
    Private m_pIScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last cursor position in screen pixels, written by OnMouseMove and read by OnKeyUp.
    ''' </summary>
    Private m_lCursorPositionX As Integer
    Private m_lCursorPositionY As Integer
    ''' <summary>
    ''' True only while OnMouseDown is tracking the rubber envelope.
    ''' </summary>
    Private m_bCanSearch As Boolean

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEditEnabled
        End Get
    End Property

	
	''Subroutine to set the enable flag of the control
    Private Sub CheckEditState()
        'Check whether we have both the ID of the mark layer and an edit session
        Try
            ' On failure the flag is forced to False, so an error disables the tool.
            m_bEditEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            m_bEditEnabled = False
            Dim nReturn As MsgBoxResult = MsgBox("Error Number is " & Err.Number & ". The Error description is " & Err.Description & ". The error source is " & Err.Source & ". in the Procedure 'CheckEditState'.", MsgBoxStyle.OkOnly, )
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the enable flag when editing stops; unlike CheckEditState, an error here leaves
    ''' the flag at its previous value.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEditEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            Dim nReturn As MsgBoxResult = MsgBox("Error Number is " & Err.Number & ". The Error description is " & Err.Description & ". The error source is " & Err.Source & ". in the Procedure 'm_pEditorEvents_OnStopEditing'.", MsgBoxStyle.OkOnly, )
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            Select Case m_sWorkspaceID
                Case "mark"
                    m_pIActiveView.Refresh()
                    ' Refresh causes another draw, so switching the value makes the refresh happen
                    ' once instead of on every AfterDraw.
                    m_sWorkspaceID = "soft.mark"
            End Select
        Catch
            Dim nReturn As MsgBoxResult = MsgBox("Error Number is " & Err.Number & ". The Error description is " & Err.Description & ". The error source is " & Err.Source & ". in the Procedure 'm_pActiveViewEvents_AfterDraw'.", MsgBoxStyle.OkOnly, )
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication = AppContext.MxApplication
        Dim pMxDocument As IMxDocument = pMxApp.Document
        m_pIActiveView = pMxDocument.FocusMap
        m_pIDisplayTransformation = m_pIActiveView.ScreenDisplay.DisplayTransformation
        ' Assigning the focus map to the WithEvents field subscribes AfterDraw; clicking again
        ' after the focus map changes moves the subscription to the new map.
        m_pActiveViewEvents = pMxDocument.FocusMap
        m_pIScreenDisplay = m_pIActiveView.ScreenDisplay
    End Sub


    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim plFeatureCount As Double
        Dim pOptionsForm As New ComboPromptOptionsForm
        Try
            Dim pPoint As IPoint
            Dim pWorkingEnvelope As IEnvelope

            ' If OnClick has not run, the transformation is Nothing and the resulting error goes
            ' to the message box below.
            pPoint = m_pIDisplayTransformation.ToMapPoint(m_lCursorPositionX, m_lCursorPositionY)
            pWorkingEnvelope = pPoint.Envelope
            ' With asRatio True, the envelope's width and height are multiplied by 1.1 about its
            ' centre.
            pWorkingEnvelope.Expand(1.1, 1.1, True)

            Select Case keyCode
                ' Only the S key is handled, and the computed value stays in a local variable.
                Case System.Windows.Forms.Keys.S
                    plFeatureCount = ArcObjectHelpers.ComputeExtentTolerance(pWorkingEnvelope)
            End Select
        Catch
            MsgBox(Err.Description & ". in the Procedure 'ET_RemoveDupPolylinesComm_OnKeyUp'", MsgBoxStyle.OkOnly, )
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        'Removing Duplicated Polylines

        Dim pPoly As IEnvelope
        Dim mDeleteStripes As Boolean
        Dim pAreaSearchDistance As Double
        Dim pIActiveView As IActiveView
        Dim pIEditLayers As IEditLayers
        Dim pIEditor As IEditor
        Dim pIFeatureClass As IFeatureClass
        Dim pIFeatureCursor As IFeatureCursor = Nothing
        Dim pIFeatureLayer As IFeatureLayer
        Dim pIGeoDataset As IGeoDataset

        Dim pMxDocument As IMxDocument = Nothing
        Dim pIMap As IMap = Nothing
        Dim pISpatialReference As ISpatialReference
        Dim pMouseCursor As IMouseCursor
        Dim pInvalidArea As IInvalidArea
        Dim pRubberEnvelope2 As IRubberBand
        ' Records whether StartOperation has run, so the Catch aborts only an operation that is
        ' actually open.
        Dim bOperationOpen As Boolean = False
        Try
            pIEditor = EditorAccess.GetEditor
            m_bCanSearch = True
            Dim pIsEditing As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pIEditor)

            'Instantier l'application ESRI
            Dim pMxApp As IApplication = AppContext.MxApplication
            pMxDocument = pMxApp.Document
            pIMap = pMxDocument.FocusMap
            pIActiveView = pIMap 'document.activativeView etant la carte active
            pIEditLayers = pIEditor

            'Track a polygon Envelope
            pRubberEnvelope2 = New RubberEnvelope
            ' TrackNew returns when the user finishes dragging, giving the rectangle or Nothing;
            ' Nothing ends the click with no edit.
            pPoly = pRubberEnvelope2.TrackNew(pIActiveView.ScreenDisplay, Nothing)

            m_bCanSearch = False

            If pPoly Is Nothing Then Exit Sub

            Dim pSelectedCount As Integer

            ' Works on the editor's current layer only, whatever other layers the rectangle
            ' covers.
            pIFeatureLayer = pIEditLayers.CurrentLayer
            pIFeatureClass = pIFeatureLayer.FeatureClass

            'Initialising the search distance

            pAreaSearchDistance = SettingsAccess.Settings.Fuzzy
            ' A zero or negative fuzzy setting falls back to the feature class's XY tolerance; for
            ' example, Fuzzy 0 with a tolerance of 0.001 gives 0.001.
            If pAreaSearchDistance <= 0 Then
                pAreaSearchDistance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pIFeatureClass)
            End If

            pIGeoDataset = pIFeatureClass
            pISpatialReference = pIGeoDataset.SpatialReference
            ' Tagging the envelope with the map's reference before projecting makes Project
            ' convert map coordinates into the feature class coordinates used by the count and the
            ' search.
            pPoly.SpatialReference = pIMap.SpatialReference
            pPoly.Project(pISpatialReference)

            'Selection of the feature class features Intersecting the tracked Envelope

            pSelectedCount = LayerUtilities.ET_GetFeatureCountByGeometry(pPoly, pIFeatureClass, pISpatialReference, "mark")

            ' This return comes before StartOperation, so a rectangle with no features leaves no
            ' undo entry.
            If pSelectedCount <= 0 Then Exit Sub

            Dim pIArea As IArea = pPoly
            ' The distance is converted at the rectangle's centroid between the feature class's
            ' and the map's references.
            pAreaSearchDistance = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pIArea.Centroid, pAreaSearchDistance, pISpatialReference, pIMap.SpatialReference)

            ' Collects the areas to redraw; it is bound to the editor's display and invalidated
            ' across all screen caches after the removal call returns.
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pIEditor.Display
            pIEditor.StartOperation()
            bOperationOpen = True
            pIFeatureCursor = LayerUtilities.ET_SearchByGeometry(pPoly, pIFeatureClass, pISpatialReference, "mark", StringTable.GetString(474))

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            'Removing Duplicated Polylines
            mDeleteStripes = PolylineOperations.ET_RemoveDupPolylines(pIFeatureClass, pIFeatureCursor, pSelectedCount, pInvalidArea, AppContext.MxApplication)

            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            'Stop the edit operation
            pIEditor.StopOperation("Remove Duplicated Polylines")
            ' Cleared right after StopOperation, so an error in the table refresh does not abort
            ' an operation that is already closed.
            bOperationOpen = False
            TableWindowHelper.ET_RefreshTable(pIFeatureLayer)
        Catch
            ' Rolls back every edit made since StartOperation before reporting the error.
            If bOperationOpen Then pIEditor.AbortOperation()
            Dim nReturn As MsgBoxResult = MsgBox("Error Number is " & Err.Number & ". The Error description is " & Err.Description & ". The error source is " & Err.Source & ". in the Procedure 'RemoveDupPolylines_OnMouseDown'", MsgBoxStyle.OkOnly, )
        Finally
            ' Finally also runs on the early Exit Sub paths, so the document, map and cursor COM
            ' references are released there as well as on errors.
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(pIMap)
            ArcObjectHelpers.ET_ReleaseObject(pIFeatureCursor)
            pIEditor = Nothing
            pIActiveView = Nothing
            pPoly = Nothing
            pRubberEnvelope2 = Nothing
            pIEditLayers = Nothing
            pIFeatureLayer = Nothing
            pIFeatureClass = Nothing
            pISpatialReference = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pIGeoDataset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every move, so it only stores coordinates.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        'Getting the mouse Cursor position X, Y coordinates
        Try
            m_lCursorPositionX = X
            m_lCursorPositionY = Y
        Catch ex As Exception
            MsgBox("Error Number is " & Err.Number & ". The Error description is " & Err.Description & ". The error source is " & Err.Source & ". in the Procedure 'ET_RemoveDupPolylinesComm_OnMouseMove'")
        End Try
    End Sub

    ''' <summary>
    ''' All the work is done in OnMouseDown, where TrackNew handles the whole drag.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
End Class
End Namespace
