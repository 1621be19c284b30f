' Provides an ArcMap editor tool that places point features on the current edit layer, taking
' their attributes from a shared attribute grid window. OnCreate connects the tool to the editor
' and its snap environment. OnClick caches the focus map's display objects and opens the window
' held in AppContext.ToolHost. OnMouseMove snaps the cursor, draws the editor agent there and
' stores the point in pCurPoint. A left click then projects that point into the layer's spatial
' reference and adds a feature inside an edit operation, while other buttons read nearby features'
' attributes into the grid; editor events keep the enabled state current and close the window.
Option Explicit On

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports System.Math
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports CogoTools
#Region "Namespace CytaRen"

Namespace CytaRen
''' <summary>
''' COM-visible with a fixed ProgId so ArcMap can create the tool from the registry entry written by
''' ETRegister.
''' </summary>
<ComClass(ETDrawPointA.ClassId, ETDrawPointA.InterfaceId, ETDrawPointA.EventsId), _
 ProgId("CytaRen.ETDrawPointA")> _
Public NotInheritable Class ETDrawPointA
    Inherits BaseTool
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "97dfde12-28d4-4b16-9d1a-3b514b88b6b5"
    Public Const InterfaceId As String = "625e87bc-2805-489a-beed-245f83529551"
    Public Const EventsId As String = "4e5907ba-9da8-44cc-a678-b63af0ccb17f"
#End Region
    ''' <summary>
    ''' Editor captured in OnCreate; it also draws the cursor agent and serves as the snap
    ''' environment.
    ''' </summary>
    Dim pEditor As IEditor
    ''' <summary>
    ''' Typed as the Editor coclass with WithEvents so the Handles clauses below receive start, stop
    ''' and task-change events once OnCreate assigns it.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick to the focus map, which routes its AfterDraw event to
    ''' ETOnAfterScreenDraw.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Dim bEditing As Boolean
    Dim wname As String
    ''' <summary>
    ''' Set in OnClick; OnKeyUp and OnMouseMove convert pixels to map coordinates through
    ''' pDisplayTrans, so those handlers rely on OnClick having run first.
    ''' </summary>
    Dim pActiveView As IActiveView
    Dim pDisplayTrans As IDisplayTransformation
    Dim pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position in pixels, recorded by OnMouseMove so OnKeyUp can place its prompt at
    ''' the cursor.
    ''' </summary>
    Dim m_MouseX As Integer
    Dim m_MouseY As Integer
    Dim m_SketchFlag As Boolean
    Dim m_ptSketchEnd As IPoint
    Dim m_StatusBar As IStatusBar
    Dim m_Envelope As IEnvelope
    Dim m_lVertexHitDistance As Long
    Dim m_pSnapEnvironment As ISnapEnvironment
    ''' <summary>
    ''' Snapped map point under the cursor: OnMouseMove replaces it, Refresh redraws it, and
    ''' OnMouseDown uses it as the new feature's location.
    ''' </summary>
    Dim pCurPoint As IPoint
    ''' <summary>
    ''' False until the first move after OnClick, so that first move does not try to erase an agent
    ''' that was never drawn.
    ''' </summary>
    Dim draging As Boolean

    ''' <summary>
    ''' Texts come from the string table and the cursor from an embedded resource; if the cursor
    ''' fails to load, the base tool's default cursor stays.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(1299)
        MyBase.m_message = StringTable.GetString(1360)
        MyBase.m_toolTip = StringTable.GetString(1419)
        MyBase.m_name = StringTable.GetString(1967)
        MyBase.m_helpID = 1040
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.point_att
        Try
            Dim memStream As New System.IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(memStream)
        Catch ex As Exception
        End Try
    End Sub

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ETRegister(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ETUnregister(registerType)
    End Sub
#End Region

    ''' <summary>
    ''' Registers the class's CLSID key in the ArcMap commands component category, which lists the
    ''' tool among ArcMap's commands.
    ''' </summary>
    Private Shared Sub ETRegister(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ETUnregister(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

    ''' <summary>
    ''' The tool disables itself when the string tables fail the weighted-sum check or the hook is
    ''' not an ArcMap application. bEditing starts true only if an edit session is already running
    ''' and the current layer passes the EXTRACTTOOL check; otherwise the editor events set it
    ''' later.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Weighted sum of four table entries; any total other than 28 leaves the tool disabled
            ' and skips all the wiring below.
            Dim checkSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If checkSum <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If hook IsNot Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)

                    pEditor = EditorAccess.GetEditor()
                    ' Assigning the editor to the WithEvents field is what connects the editor
                    ' event handlers.
                    m_pEditorEvents = pEditor
                    If pEditor.EditState = esriEditState.esriStateEditing Then
                        bEditing = LayerUtilities.IsValidEditLayer("EXTRACTTOOL")
                    End If

                    pCurPoint = New PointClass
                    ' The editor doubles as the snap environment, so pointer positions snap with
                    ' the editor's current snapping settings.
                    m_pSnapEnvironment = pEditor
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
        End Try

    End Sub

    ''' <summary>
    ''' Returning True lets ArcMap switch away from the tool at any time.
    ''' </summary>
    Public Overrides Function Deactivate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returning True reports the right-click as handled, so ArcMap shows no context menu of its
    ''' own.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Reflects bEditing, which OnCreate and the editor event handlers keep current.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return bEditing
        End Get
    End Property


    ''' <summary>
    ''' Runs when the edit task changes. It re-checks the current layer and closes any open
    ''' attribute window so the next click builds a fresh one. Any exception turns the tool off.
    ''' </summary>
    Private Sub SetButtons() Handles m_pEditorEvents.OnCurrentTaskChanged
        Try
            bEditing = LayerUtilities.IsValidEditLayer("EXTRACTTOOL")
            If bEditing Then
                Dim editLayers As IEditLayers = pEditor
                Dim pfc As IFeatureClass
                pfc = editLayers.CurrentLayer.FeatureClass
            End If
            If AppContext.ToolHost IsNot Nothing Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If
        Catch
            bEditing = False
        End Try
    End Sub

    ''' <summary>
    ''' Repeats SetButtons' checks when editing starts, except that an error leaves bEditing at
    ''' whatever value it already had.
    ''' </summary>
    Private Sub UpdateEditState() Handles m_pEditorEvents.OnStartEditing
        Try
            bEditing = LayerUtilities.IsValidEditLayer("EXTRACTTOOL")
            If bEditing Then
                Dim editLayers As IEditLayers = pEditor
                Dim pfc As IFeatureClass
                pfc = editLayers.CurrentLayer.FeatureClass
            End If
            If AppContext.ToolHost IsNot Nothing Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' When editing stops, the tool turns off, and the attribute window is closed and dropped, so the
    ''' next use builds a new one.
    ''' </summary>
    Private Sub SetButtons2() Handles m_pEditorEvents.OnStopEditing
        Try
            bEditing = False
            If AppContext.ToolHost IsNot Nothing Then
                AppContext.ToolHost.Close()
                AppContext.ToolHost = Nothing
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' After a draw of the focus map, when wname equals the first string-table entry, one more
    ''' refresh is requested. wname is then switched to another entry so that refresh does not
    ''' trigger itself again.
    ''' </summary>
    Private Sub ETOnAfterScreenDraw(ByVal Display As IDisplay, ByVal Phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If wname = StringTable.GetString(94) Then
                pActiveView.Refresh()
                wname = StringTable.GetString(101)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Caches the focus map's view, display and transformation for the mouse and key handlers and
    ''' subscribes to the map's draw events. It opens the attribute window only if none exists; an
    ''' existing window, hidden or not, is left alone. Errors are swallowed.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication = AppContext.MxApplication
        Dim pMxDoc As IMxDocument = pMxApp.Document
        Try
            pActiveView = pMxDoc.FocusMap
            pDisplayTrans = pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = pMxDoc.FocusMap
            pScreenDisplay = pActiveView.ScreenDisplay
            m_StatusBar = pMxApp.StatusBar
            m_lVertexHitDistance = 0
            draging = False
            If AppContext.ToolHost Is Nothing Then
                AppContext.ToolHost = New AttributeEditorForm2
                With AppContext.ToolHost
                    .AppDisplay = AppContext.MxApplication.Display
                    .MxDocument = pMxDoc
                    .Show()
                End With
            End If

        Catch
        Finally
            ' Releases only the document reference; the view and display objects taken from it
            ' stay cached for later handlers.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub


    ''' <summary>
    ''' Pressing A (key code 65) opens a prompt at the last cursor position to change the stored
    ''' local-action setting; other keys build the envelope and do nothing more.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim frmMain As New ComboPromptOptionsForm
        Try

            Dim pPoint As IPoint
            Dim pEnvelope As IEnvelope

            pPoint = pDisplayTrans.ToMapPoint(m_MouseX, m_MouseY)

            pEnvelope = pPoint.Envelope

            ' With asRatio True, width and height are scaled by 1.1 about the centre; for a
            ' point's envelope the result is still just the cursor location.
            pEnvelope.Expand(1.1, 1.1, True)

            Select Case keyCode
                Case 65
                    Dim ptrnResult As String

                    ptrnResult = frmMain.getModalResult("Set Local Action", _
                                                         " Type in Local Action and Press Apply", _
                                                         SettingsAccess.Settings.Pl_PolylineAction, pEnvelope, "label text,caption text")
                    ' An empty answer keeps the previous action, but the settings are saved either
                    ' way.
                    If Len(ptrnResult) > 0 Then
                        SettingsAccess.Settings.Pl_PolylineAction = ptrnResult
                    End If
                    SettingsAccess.Settings.Save()

            End Select

        Catch ex As Exception

            Dim result As MsgBoxResult
            result = MsgBox(Err.Description & StringTable.GetString(106), , )

        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Works on pCurPoint, the last snapped position from OnMouseMove, not on the X and Y passed
    ''' in. It first ensures the attribute window is shown at that point. A left click adds a
    ''' feature; any other button loads attributes of features near the point into the grid.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        ' Tracks whether an edit operation is open, so the error handler can abort it instead of
        ' leaving it unfinished.
        Dim bOpStarted As Boolean = False
        Try
            Dim pPoint As IPoint = pCurPoint
            ETAttribute(pPoint)

            Dim pEditor As IEditor = EditorAccess.GetEditor()
            Dim errFlag As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            pMxApp = AppContext.MxApplication
            pMxDoc = pMxApp.Document
            pMap = pMxDoc.FocusMap
            Dim pEdLayers As IEditLayers = pEditor
            Dim pFeatLayer As IFeatureLayer = pEdLayers.CurrentLayer
            Dim pfc As IFeatureClass = pFeatLayer.FeatureClass
            Dim pGeoDs As IGeoDataset = pFeatLayer
            Dim pLayerSpatialRef As ISpatialReference = pGeoDs.SpatialReference
            Dim pDataFrameSpatialRef As ISpatialReference = pMap.SpatialReference

            Select Case Button
                Case 1
                    ' The snapped point is in the data frame's coordinates; tagging it with the
                    ' frame's reference lets Project convert it into the layer's reference, for
                    ' example from a projected frame to a layer stored in geographic coordinates.
                    pPoint.SpatialReference = pDataFrameSpatialRef

                    pPoint.Project(pLayerSpatialRef)

                    ' Collects the point's extent so that only this area of the screen is redrawn
                    ' after the edit.
                    Dim pInvalidArea As IInvalidArea = New InvalidAreaClass
                    pInvalidArea.Add(pPoint.Envelope)

                    pEditor.StartOperation()
                    bOpStarted = True

                    ' Attribute values come from grid rows whose check box is ticked; see
                    ' ET_GetValueDic.
                    Dim ETTempDic As Dictionary(Of String, String) = ET_GetValueDic()

                    Dim addResult As Boolean = PolygonEditor.ET_AddPointA(pFeatLayer, pPoint, pInvalidArea, ETTempDic, True, AppContext.MxApplication)

                    'Make sure you call StopOperation
                    pEditor.StopOperation(StringTable.GetString(1187))
                    ' Cleared right after StopOperation, so a later failure such as in the table
                    ' refresh does not try to abort an operation that is already closed.
                    bOpStarted = False
                    TableWindowHelper.ET_RefreshTable(pFeatLayer)

                    pInvalidArea.Display = pEditor.Display
                    pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

                Case Else
                    ' Grows the point's envelope by the map's search tolerance on every side,
                    ' since Expand with asRatio False moves each edge by the amount. For example,
                    ' a tolerance of 5 turns a point at (100, 200) into a box from (95, 195) to
                    ' (105, 205).
                    Dim pSearchTolerance As Double = pMxDoc.SearchTolerance
                    Dim pEnv As IEnvelope = pPoint.Envelope
                    pEnv.Expand(pSearchTolerance, pSearchTolerance, False)
                    FetchFeature(pEnv, pfc, pLayerSpatialRef, pfc)
            End Select

        Catch ex As Exception
            If bOpStarted Then EditorAccess.GetEditor().AbortOperation()
            Dim result As MsgBoxResult
            result = MsgBox("Error Number:" & Err.Number & vbTab & _
                         "Error Description:" & Err.Description & vbTab & _
                         "Error From:" & Err.Source & _
                         StringTable.GetString(1214))
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub

    ''' <summary>
    ''' InvertAgent draws by inverting pixels, so drawing the agent again at the same spot erases
    ''' it. Each move after the first therefore erases the old agent at the previous pCurPoint
    ''' before drawing the new one at the snapped position.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_MouseX = X
            m_MouseY = Y
            If draging Then
                pEditor.InvertAgent(pCurPoint, 0)
            End If
            draging = True
            pCurPoint = pDisplayTrans.ToMapPoint(X, Y)
            ' SnapPoint moves pCurPoint in place to a snap target when one lies within the snap
            ' tolerance.
            Dim result As Boolean = m_pSnapEnvironment.SnapPoint(pCurPoint)
            pEditor.InvertAgent(pCurPoint, 0)

        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox("Error Number:" & Err.Number & vbTab & _
                     "Error Description:" & Err.Description & vbTab & _
                     "Error From:" & Err.Source & _
                     StringTable.GetString(443))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

    ''' <summary>
    ''' Called when the display repaints; inverts the agent at pCurPoint onto the given device
    ''' context so the cursor marker reappears after the redraw.
    ''' </summary>
    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim pMxApp As IApplication = AppContext.MxApplication
        Dim pMxDoc As IMxDocument = pMxApp.Document
        Try
            pEditor.InvertAgent(pCurPoint, hDC)
        Catch ex As Exception
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub

    Public Overrides Sub OnDblClick()
    End Sub

    ''' <summary>
    ''' Shows the attribute window anchored at the given point when the window is new or hidden; a
    ''' window that is already visible keeps its existing anchor. The document reference is released
    ''' only when an error occurs.
    ''' </summary>
    Private Sub ETAttribute(ByVal pSpatialPoint As IPoint)
        Dim bIsCreateNew As Boolean
        Dim pMxApp As IApplication = AppContext.MxApplication
        Dim pMxDoc As IMxDocument = pMxApp.Document
        Try

            If AppContext.ToolHost Is Nothing Then
                AppContext.ToolHost = New AttributeEditorForm2
                bIsCreateNew = True
            ElseIf AppContext.ToolHost.Visible = False Then
                bIsCreateNew = True
            Else
                bIsCreateNew = False
            End If

            If bIsCreateNew Then
                With AppContext.ToolHost
                    .MxDocument = pMxDoc
                    .AppDisplay = AppContext.MxApplication.Display
                    .AnchorPoint = pSpatialPoint
                    .Show()

                End With
            End If
        Catch
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub


    ''' <summary>
    ''' Runs a spatial search inside the envelope and copies each found feature's values into the
    ''' grid. For each row whose field name (column 0) exists on the feature, column 2 gets the
    ''' trimmed value if the check box in column 1 is ticked, the string-table null text for DBNull,
    ''' or an empty string if unticked. With several hits, later features overwrite earlier ones, so
    ''' the grid ends up showing the last feature found.
    ''' </summary>
    Private Sub FetchFeature(ByVal Envelope As IEnvelope, ByVal toClass As IFeatureClass, ByVal began As ISpatialReference, ByVal fc As IFeatureClass)
        Try
            Dim pCusor As IFeatureCursor = LayerUtilities.ET_SearchByGeometry(Envelope, toClass, began, StringTable.GetString(266), StringTable.GetString(474))
            Dim pFeature As IFeature = pCusor.NextFeature
            Do Until pFeature Is Nothing
                Dim nIndex As Integer
                For nIndex = 0 To AppContext.ToolHost.AttributeGrid.RowCount - 1

                    Dim FieldName As String = AppContext.ToolHost.AttributeGrid.Rows(nIndex).Cells(0).Value.ToString
                    Dim idx As Integer = pFeature.Fields.FindField(FieldName)

                    If idx <> -1 Then
                        Dim value As DataGridViewCheckBoxCell = CType(AppContext.ToolHost.AttributeGrid.Rows(nIndex).Cells(1), DataGridViewCheckBoxCell)

                        If CBool(value.Value) Then
                            Dim fieldValue As Object = pFeature.Value(idx)
                            Dim str As String = fieldValue.ToString
                            If fieldValue Is DBNull.Value Then
                                AppContext.ToolHost.AttributeGrid.Rows(nIndex).Cells(2).Value = StringTable.GetString(487)
                            Else
                                AppContext.ToolHost.AttributeGrid.Rows(nIndex).Cells(2).Value = Trim(str)
                            End If

                        Else
                            AppContext.ToolHost.AttributeGrid.Rows(nIndex).Cells(2).Value = ""
                        End If

                    End If
                Next

                pFeature = pCusor.NextFeature
            Loop
            ArcObjectHelpers.ET_ReleaseObject(pCusor)

            ' RefreshEdit resets a cell that is being edited to its stored value, so the grid
            ' shows the values just written.
            Dim pRefreshEditResult As Boolean = AppContext.ToolHost.AttributeGrid.RefreshEdit

        Catch
            MsgBox(Err.Description & "Failed to collect feature information from all activated layers.")
        End Try
    End Sub
    ''' <summary>
    ''' Builds the field-to-value map for a new feature from ticked rows whose value cell is not
    ''' empty; if a field name repeats, the first row wins. After showing the error it returns
    ''' Nothing if the grid cannot be read.
    ''' </summary>
    Private Function ET_GetValueDic() As Dictionary(Of String, String)
        Dim CKValue As DataGridViewCheckBoxCell
        Dim ETTempDic As New Dictionary(Of String, String)
        Try
            ' A value still being typed into a cell is reset here, so only values already
            ' committed to the grid are collected.
            Dim pRefreshEditResult As Boolean = AppContext.ToolHost.AttributeGrid.RefreshEdit
            For i As Integer = 0 To AppContext.ToolHost.AttributeGrid.RowCount - 1
                CKValue = CType(AppContext.ToolHost.AttributeGrid.Rows(i).Cells(1), DataGridViewCheckBoxCell)

                If CBool(CKValue.Value) Then
                    If AppContext.ToolHost.AttributeGrid.Rows(i).Cells(2).Value IsNot Nothing Then
                        Dim AttrName As String = AppContext.ToolHost.AttributeGrid.Rows(i).Cells(0).Value.ToString
                        Dim AttrValue As String = AppContext.ToolHost.AttributeGrid.Rows(i).Cells(2).Value.ToString
                        If ETTempDic.ContainsKey(AttrName) = False Then
                            ETTempDic.Add(AttrName, AttrValue)
                        End If
                    End If
                End If
            Next
            Return ETTempDic
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(Err.Description)
            Return Nothing
        End Try
    End Function
End Class

End Namespace
#End Region
