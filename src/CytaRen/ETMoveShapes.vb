' ArcMap editing tool that moves the selected features of the current edit layer. The user drags
' from one snapped point to another, and the two points go to EditorAccess.MoveShapes together
' with the focus map. Handlers for three editor events keep m_bEnabled in step with whether the
' current edit layer has a non-empty selection, and Enabled reports that flag. OnCreate must run
' first to obtain the editor and snap environment. OnClick then sets up the display transformation
' and feedback that the mouse handlers use. m_pCurrPt is the snapped cursor position that the
' move, down, up and Refresh handlers all share.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Imports System.Runtime.InteropServices

Namespace CytaRen
<ComClass(ETMoveShapes.ClassId, ETMoveShapes.InterfaceId, ETMoveShapes.EventsId), _
 ProgId("CytaRen.ETMoveShapes")> _
Public NotInheritable Class ETMoveShapes
    Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "d46bc5d9-b6f8-4d4b-a3da-bf577978ec27"
    Public Const InterfaceId As String = "b6817f35-9562-448c-bd1e-0c6586a5f2b0"
    Public Const EventsId As String = "6efa849b-72f2-4041-9d3d-190c5368c93b"
#End Region

#Region "Class CytaRen.ETMoveShapes  Implementation"

    ' Moves the selected shapes of the current edit layer by a dragged offset.
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(103680)
        MyBase.m_message = StringTable.GetString(103703)
        MyBase.m_toolTip = StringTable.GetString(103703)
        MyBase.m_name = StringTable.GetString(102801)
        MyBase.m_helpID = 1023
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.moveShapes2
        ' The cursor is built from embedded image bytes. If that fails, a message box is shown and
        ' construction still completes without the custom cursor.
        Try
            Dim s As System.IO.MemoryStream
            s = New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(s)
        Catch ex As Exception
            Dim st As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(5160), MsgBoxStyle.OkOnly)
        End Try
    End Sub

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
    ''' The category key is built by formatting a StringTable entry with the class GUID, and the
    ''' command is registered under MxCommands with it. UnregisterFunction undoes this using the
    ''' same key.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim s As String
        s = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(s)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim s As String
        s = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(s)
    End Sub

#End Region

#End Region


#Region " Local Variable Declarations "
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    Private m_bEnabled As Boolean
    Private m_pActiveView As IActiveView
    Private m_pDT As IDisplayTransformation
    Private m_pNLF As INewLineFeedback
    Private m_pScreenDisplay As IScreenDisplay
    Private m_sCheckOp As String
    Private m_bIsMouseDown As Boolean
    Private m_dX, m_dY As Integer
    Private m_pPt1 As IPoint
    Private m_pPt2 As IPoint
    Private m_pEL As ISnapEnvironment
    Private m_pCurrPt As IPoint
    Private m_bStartDrawing As Boolean
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The weighted sum of these IntTableA entries must equal 28, otherwise the tool is
            ' disabled and none of the editor wiring below happens.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then MyBase.m_enabled = False : Exit Sub

            ' With no hook the method returns and the enabled state is left as it was.
            If hook Is Nothing Then Exit Sub

            Dim m_pHook As IMxApplication = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

            If Not m_pHook Is Nothing Then
                ' The application is stored in the shared AppContext because OnClick, OnMouseUp
                ' and Refresh read it from there rather than from a field.
                CogoTools.AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                m_pEditor = EditorAccess.GetEditor()
                ' Assigning to the WithEvents field connects the three editor event handlers
                ' below.
                m_pEditorEvents = m_pEditor
                MyBase.m_enabled = Me.m_bEnabled
                ' Get references to the ArcMap interfaces we need
                m_pCurrPt = New ESRI.ArcGIS.Geometry.Point
                ' The editor is also used through its ISnapEnvironment interface, which
                ' OnMouseMove uses to snap each cursor point.
                m_pEL = m_pEditor

            Else
                MyBase.m_enabled = False
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' This reflects the flag the editor event handlers maintain, not the base m_enabled
            ' that OnCreate sets.
            Return m_bEnabled
        End Get
    End Property

    Private Sub m_pEditorEvents_OnSelectionChanged() Handles m_pEditorEvents.OnSelectionChanged
        Try
            ' The flag is cleared first so that every early exit below leaves the tool disabled.
            ' It becomes true only when the current edit layer has a feature class and a
            ' selection; for example, three selected features enable it and zero do not.
            m_bEnabled = False
            Dim pCurrentLayer As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
            Dim pLayer As ESRI.ArcGIS.Carto.IFeatureLayer = pCurrentLayer.CurrentLayer
            If pLayer Is Nothing Then Exit Sub
            Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = pLayer.FeatureClass
            If pFC Is Nothing Then Exit Sub
            Dim pFeatureSelectionOut As ESRI.ArcGIS.Carto.IFeatureSelection = pLayer
            Dim pSS As ESRI.ArcGIS.Geodatabase.ISelectionSet2 = pFeatureSelectionOut.SelectionSet
            Dim lCount As Long = pSS.Count
            If lCount > 0 Then
                m_bEnabled = True
            End If
        Catch
            m_bEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try
    End Sub

    Private Sub m_pEditorEvents_OnCurrentLayerChanged() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try
            ' This applies the same enablement test as the selection handler whenever the current
            ' edit layer changes.
            m_bEnabled = False
            Dim pCurrentLayer As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
            Dim pLayer As ESRI.ArcGIS.Carto.IFeatureLayer = pCurrentLayer.CurrentLayer
            If pLayer Is Nothing Then Exit Sub
            Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = pLayer.FeatureClass
            If pFC Is Nothing Then Exit Sub
            Dim pFeatureSelectionOut As ESRI.ArcGIS.Carto.IFeatureSelection = pLayer
            Dim pSS As ESRI.ArcGIS.Geodatabase.ISelectionSet2 = pFeatureSelectionOut.SelectionSet
            Dim lCount As Long = pSS.Count
            If lCount > 0 Then
                m_bEnabled = True
            End If
        Catch
            Dim st As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    ''' <summary>
    ''' This applies the same test when an edit session starts, since a selection may already exist
    ''' on the current layer.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            m_bEnabled = False
            Dim pCurrentLayer As ESRI.ArcGIS.Editor.IEditLayers = m_pEditor
            Dim pLayer As ESRI.ArcGIS.Carto.IFeatureLayer = pCurrentLayer.CurrentLayer
            If pLayer Is Nothing Then Exit Sub
            Dim pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass = pLayer.FeatureClass
            If pFC Is Nothing Then Exit Sub
            Dim pFeatureSelectionOut As ESRI.ArcGIS.Carto.IFeatureSelection = pLayer
            Dim pSS As ESRI.ArcGIS.Geodatabase.ISelectionSet2 = pFeatureSelectionOut.SelectionSet
            Dim lCount As Long = pSS.Count
            If lCount > 0 Then
                m_bEnabled = True
            End If
        Catch
            Dim st As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Check which op we need to perform
            If m_sCheckOp = StringTable.GetString(94) Then
                ' The marker is switched after refreshing, so the AfterDraw raised by this refresh
                ' does not trigger another one.
                m_pActiveView.Refresh()
                m_sCheckOp = StringTable.GetString(101)
            End If
        Catch
            Dim st As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim m_pApp As ESRI.ArcGIS.Framework.IApplication
        Dim m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument

        m_pApp = CogoTools.AppContext.MxApplication
        m_pMxDoc = m_pApp.Document
        ' The focus map is used as the active view, and its display transformation is what
        ' converts pixel positions to map points in OnMouseMove.
        m_pActiveView = m_pMxDoc.FocusMap
        m_pDT = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = m_pMxDoc.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay
        ' Clearing the flag stops the first mouse move from erasing a snap agent that was never
        ' drawn.
        m_bStartDrawing = False
        m_pActiveViewEvents = m_pMxDoc.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay
        m_pNLF = New NewLineFeedback
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            ' These fields hold the last pixel position of the mouse.
            m_dX = X
            m_dY = Y
            ' Used for drawing temp lines for snapping
            If m_bStartDrawing Then
                ' InvertAgent draws in inverted mode, so drawing again at the previous point
                ' erases the old snap agent before the new one is drawn.
                m_pEditor.InvertAgent(m_pCurrPt, 0)
            End If
            m_bStartDrawing = True
            ' Each move replaces m_pCurrPt with the point that ToMapPoint returns, so m_pPt1,
            ' taken at mouse down, keeps the press location.
            m_pCurrPt = m_pDT.ToMapPoint(X, Y)
            m_pEL.SnapPoint(m_pCurrPt)
            m_pEditor.InvertAgent(m_pCurrPt, 0)
            ' Before any press this moves a feedback that has not been started. After a press it
            ' stretches the rubber-band line to the snapped point.
            m_pNLF.MoveTo(m_pCurrPt)

        Catch ex As Exception
            Dim st As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_bIsMouseDown = True
            ' Starts the OutLine drawing
            m_pNLF = New NewLineFeedback
            m_pNLF.Display = m_pEditor.Display
            ' The origin is the last snapped position, not the raw X and Y. If the mouse has not
            ' moved since OnCreate, this is still the empty Point created there.
            m_pPt1 = m_pCurrPt
            m_pNLF.Start(m_pPt1)
        Catch
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711), MsgBoxStyle.OkOnly)
        Finally
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim m_pApp As ESRI.ArcGIS.Framework.IApplication
        Dim m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim m_pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim m_pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim lNumSelected As Long
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pCurrentLayer As ESRI.ArcGIS.Editor.IEditLayers
        Dim pFeatures As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim n_Modification As Boolean
        Try
            m_bIsMouseDown = False
            m_pApp = CogoTools.AppContext.MxApplication
            m_pMxDoc = m_pApp.Document
            m_pMap = m_pMxDoc.FocusMap

            ' Get a reference to the points - to compare original with destination
            m_pPt2 = m_pCurrPt

            ' Stop and clear the NewLine tool
            m_pNLF.MoveTo(m_pCurrPt)
            m_pNLF.Stop()

            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            pMouseCursor.SetCursor(2)             'apply the hourglass cursor
            ' The two points and the focus map are the only inputs to the move; which features
            ' move and by how much is decided inside MoveShapes.
            n_Modification = EditorAccess.MoveShapes(m_pPt1, m_pPt2, m_pMap)


        Catch
            ' The error text ends with lNumSelected, which is never assigned in this method and so
            ' stays at its default.
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(91239) & lNumSelected)
        Finally
            ' This runs on both success and failure, passing the document, map and cursor
            ' references to ET_ReleaseObject and clearing the locals.
            ArcObjectHelpers.ET_ReleaseObject(m_pMxDoc) : m_pMxDoc = Nothing
            ArcObjectHelpers.ET_ReleaseObject(m_pMap) : m_pMap = Nothing
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor) : pFeatureCursor = Nothing
            pMouseCursor = Nothing
            pCurrentLayer = Nothing
            pFeatureLayer = Nothing
            pFeatures = Nothing
            pSpatialRef = Nothing
            m_pFC = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' After ArcMap repaints, the snap agent and the rubber-band line are redrawn into the supplied
    ''' device context so the inverted feedback stays visible.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim m_pApp As ESRI.ArcGIS.Framework.IApplication
        Dim m_pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        m_pApp = CogoTools.AppContext.MxApplication
        m_pMxDoc = m_pApp.Document
        Try
            m_pEditor.InvertAgent(m_pCurrPt, hDC)
            ' m_pNLF is Nothing until OnClick runs, so the feedback is refreshed only when it
            ' exists.
            If Not m_pNLF Is Nothing Then m_pNLF.Refresh(hDC)
        Catch ex As Exception
        Finally
            ArcObjectHelpers.ET_ReleaseObject(m_pMxDoc) : m_pMxDoc = Nothing
        End Try
    End Sub

End Class
End Namespace
