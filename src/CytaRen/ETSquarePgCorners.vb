' Adds an ArcMap tool that takes the single feature of the current edit layer found under a click
' and passes it to ChamferTools.ET_SquarePolygonAnglesRun with an angle tolerance from the shared
' settings. OnCreate hooks the editor, and its start and stop editing events keep the enablement
' flag up to date. OnClick must run before the key and redraw handlers, because it captures the
' focus map's display transformation and subscribes to the map's AfterDraw event. OnMouseMove
' records the pointer so that pressing S opens a prompt there to change and save the tolerance.
' OnMouseDown makes the edit inside one editor operation, which is aborted if anything throws.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports CogoTools

Namespace CytaRen
<ComClass(ETSquarePgCorners.ClassId, ETSquarePgCorners.InterfaceId, ETSquarePgCorners.EventsId)> _
Public NotInheritable Class ETSquarePgCorners
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These fixed GUIDs identify the COM class and its interfaces in the registry, so changing
    ''' them makes ArcMap see a new component and lose existing references to this tool.
    ''' </summary>
    Public Const ClassId As String = "d7659091-8ca4-4c8c-96b1-5720ce7d6676"
    Public Const InterfaceId As String = "7cca8200-ef48-4046-91d6-c152d84417fc"
    Public Const EventsId As String = "7a918f04-85be-4290-9945-9d9b64c9bd11"
#End Region

#Region "Component Category Registration"
    ''' <summary>
    ''' Called by COM registration of the assembly; ComVisible(False) keeps these helpers off the
    ''' COM interface.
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
        ' The key comes from formatting the class GUID into the template at entry 1, and
        ' unregistration builds it the same way so it removes exactly what registration added.
        Dim regKey As String = String.Format(StringTable.GetString(1), _
            registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), _
            registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    ''' <summary>
    ''' The application's editor, used for edit operations, its display and, cast to IEditLayers,
    ''' the current edit layer.
    ''' </summary>
    Dim m_Editor As IEditor
    ''' <summary>
    ''' The same editor object typed as the Editor class, so that WithEvents can bind the start and
    ''' stop editing handlers below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Bound to the focus map in OnClick, so the AfterDraw handler runs only after the tool has
    ''' been clicked.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Backs the Enabled property; recomputed on start and stop editing and in OnCreate when a
    ''' session is already open.
    ''' </summary>
    Private bEnable As Boolean
    ''' <summary>
    ''' Compared in the AfterDraw handler with entries 94 and 101 to decide whether one extra
    ''' refresh is owed.
    ''' </summary>
    Private sInvalidate As String
    Private m_pSActiveView As ESRI.ArcGIS.Carto.IActiveView
    ''' <summary>
    ''' Set in OnClick and used by OnKeyUp to turn the last pointer position into map coordinates.
    ''' </summary>
    Private DT As ESRI.ArcGIS.Display.IDisplayTransformation
    Private SD As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Pixel position from the latest OnMouseMove, read by OnKeyUp to place the tolerance prompt
    ''' near the pointer.
    ''' </summary>
    Private LastX As Integer
    Private LastY As Integer
    Private bolInvalidate As Boolean

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(105884)
        m_message = StringTable.GetString(105929)
        m_toolTip = StringTable.GetString(105976)
        m_name = StringTable.GetString(106146)
        m_helpID = 1051
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.pg_square
        ' If the cursor resource cannot be read, the exception is ignored and the tool keeps the
        ' base class cursor.
        Try
            Dim ms As New IO.MemoryStream(ToolImageResources.sel_new1)
            ' cursor
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            Const Dv As Integer = 28
            ' A weighted sum of four IntTableA entries must equal Dv (28), otherwise the tool is
            ' disabled and the editor is never hooked.
            Dim xStatus As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If xStatus <> Dv Then
                m_enabled = False
                Exit Sub
            Else
                If Not hook Is Nothing Then
                    If TypeOf hook Is IMxApplication Then
                        AppContext.MxApplication = hook        'store the application object reference
                        m_Editor = EditorAccess.GetEditor()
                        ' Assigning to the WithEvents field attaches the OnStartEditing and
                        ' OnStopEditing handlers to this editor.
                        m_pEditorEvents = m_Editor
                        ' Only an editing session that is already open is checked here; otherwise
                        ' bEnable keeps its current value (False on first creation) until
                        ' OnStartEditing fires.
                        Select Case m_Editor.EditState
                            Case esriEditState.esriStateEditing
                                bEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                        End Select
                        m_enabled = bEnable
                    Else
                        m_enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reports bEnable rather than m_enabled, so the editor event handlers control whether ArcMap
    ''' enables the tool.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return bEnable
        End Get
    End Property

#Region "Editor event implementation"
    ''' <summary>
    ''' Re-checks the edit layer each time editing starts; any error leaves the tool disabled.
    ''' </summary>
    Private Sub ET_Editevents() Handles m_pEditorEvents.OnStartEditing
        Try
            bEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992))
        Catch ex As Exception
            bEnable = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), vbOKOnly)
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same check when editing stops; on error bEnable keeps its previous value.
    ''' </summary>
    Private Sub ET_Editevents_Stop() Handles m_pEditorEvents.OnStopEditing
        Try
            bEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992))
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), vbOKOnly)
            Exit Sub
        Finally
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' A Refresh redraws the view and raises AfterDraw again, so sInvalidate is switched to entry
    ''' 101 after one refresh to stop it repeating.
    ''' </summary>
    Private Sub ET_SQR_OnFocusOutEvent(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If sInvalidate = StringTable.GetString(94) Then
                m_pSActiveView.Refresh()
                sInvalidate = StringTable.GetString(101)
            End If

        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), vbOKOnly)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Captures the focus map's view, display transformation and screen display for the key and
    ''' redraw handlers, and subscribes to its AfterDraw event.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication = AppContext.MxApplication
        Dim pMxDoc As IMxDocument = pMxApp.Document
        m_pSActiveView = pMxDoc.FocusMap
        DT = m_pSActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pMxDoc.FocusMap
        SD = m_pSActiveView.ScreenDisplay
    End Sub

    ''' <summary>
    ''' Relies on DT from OnClick; before any click DT is Nothing, and the resulting exception is
    ''' caught and shown in a message box.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim eo As NumericPromptForm = New NumericPromptForm
        Try
            Dim p1 As ESRI.ArcGIS.Geometry.IPoint = DT.ToMapPoint(LastX, LastY)
            ' The prompt form receives an envelope around the pointer's map position, grown by the
            ' ratio 1.1 about its centre.
            Dim pABT As ESRI.ArcGIS.Geometry.IEnvelope = p1.Envelope
            pABT.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case Keys.S
                    Dim dGX As Double = SettingsAccess.Settings.AngleTolerance
                    dGX = eo.getModalResult(StringTable.GetString(105737), CStr(dGX), StringTable.GetString(6779), False, pABT)
                    ' Results above 45 or below 0 fall back to 15, so entering 60 stores 15; the
                    ' value is saved at once, and OnMouseDown reads it on its next click.
                    If dGX > 45 Or dGX < 0 Then dGX = 15
                    SettingsAccess.Settings.AngleTolerance = dGX
                    SettingsAccess.Settings.Save()
                Case Else
            End Select
        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Finds exactly one feature of the current edit layer under the click and runs the corner
    ''' routine on it inside one undoable editor operation.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim RetVal As Integer
        Dim linerot As Boolean
        Dim ActiveView_V As ESRI.ArcGIS.Carto.IActiveView
        Dim pInvalidArea As IInvalidArea
        Dim mouseCursor As IMouseCursor
        Dim m_Editor_V As ESRI.ArcGIS.Editor.IEditor
        Dim pLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pLayers As IEditLayers
        Dim pFeatureClassTmp As ESRI.ArcGIS.Geodatabase.IFeatureClass = Nothing
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pMxDoc As IMxDocument = Nothing
        Dim pNewMap As IMap = Nothing
        Dim intmp As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim geoDataset As IGeoDataset
        Dim pRubberBand As ESRI.ArcGIS.Display.IRubberBand
        Dim bOpStarted As Boolean = False
        Try
            m_Editor_V = EditorAccess.GetEditor()
            bolInvalidate = True
            Dim mxApp As IApplication = AppContext.MxApplication
            pMxDoc = mxApp.Document
            pNewMap = pMxDoc.FocusMap
            Dim outSR As ESRI.ArcGIS.Geometry.ISpatialReference = pNewMap.SpatialReference
            ActiveView_V = pNewMap
            pLayers = m_Editor
            Dim SetAngle As Double = SettingsAccess.Settings.AngleTolerance
            ' The tolerance must lie in (0, 45]; a stored 0 is rejected here and nothing is
            ' edited.
            If SetAngle <= 0 Or SetAngle > 45 Then
                MsgBox(StringTable.GetString(105768), vbOKOnly, StringTable.GetString(71))
                Exit Sub    'valor de tolerancia invalido
            End If

            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint = ActiveView_V.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnvelope = pPoint.Envelope
            ' Expanding by SearchTolerance with asRatio False adds an absolute margin on every
            ' side of the clicked point.
            pEnvelope.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)
            pLayers = m_Editor
            pLayer = pLayers.CurrentLayer
            pFeatureClassTmp = pLayer.FeatureClass

            geoDataset = pFeatureClassTmp

            intmp = geoDataset.SpatialReference

            ' The envelope is tagged with the map's spatial reference and then projected into the
            ' feature class's, so the search runs in the data's own coordinates.
            pEnvelope.SpatialReference = outSR
            pEnvelope.Project(intmp)

            RetVal = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClassTmp, intmp, StringTable.GetString(266))
            ' Only a single hit is edited; no feature or several features under the pointer just
            ' beep.
            Select Case RetVal
                Case 1
                    pPoint.SpatialReference = outSR
                    ' The clicked point is projected the same way, so the routine receives it in
                    ' the feature class's coordinates.
                    pPoint.Project(intmp)
                    pInvalidArea = New InvalidArea
                    pInvalidArea.Display = m_Editor.Display
                    m_Editor.StartOperation()
                    ' Set right after StartOperation, so the Catch block aborts only an operation
                    ' that is actually open.
                    bOpStarted = True
                    pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClassTmp, intmp, StringTable.GetString(266), StringTable.GetString(287))
                    mouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
                    mouseCursor.SetCursor(2)
                    linerot = ChamferTools.ET_SquarePolygonAnglesRun(pFeatureClassTmp, pFeatureCursor, pPoint, pInvalidArea, True, SetAngle, AppContext.MxApplication)
                    pInvalidArea.Invalidate(-2)
                    ' Closing the operation with this label makes the whole change one undo step;
                    ' the flag is cleared so a later error does not abort it again.
                    m_Editor.StopOperation(StringTable.GetString(105833))
                    bOpStarted = False
                    ' The attribute table window for the layer is refreshed so it shows the edited
                    ' feature.
                    TableWindowHelper.ET_RefreshTable(pLayer)
                Case Else
                    Beep()
            End Select

        Catch ex As Exception
            If bOpStarted Then m_Editor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711))
            Exit Sub
        Finally
            ' The COM references for the document, map and cursor are released in every case,
            ' success or failure.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pNewMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            m_Editor_V = Nothing
            ActiveView_V = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing
            pLayers = Nothing
            pLayer = Nothing
            pFeatureClassTmp = Nothing
            intmp = Nothing
            pInvalidArea = Nothing
            mouseCursor = Nothing
            geoDataset = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Only the position is stored; OnKeyUp converts it to map coordinates later.
            LastX = X
            LastY = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
            Exit Sub
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
End Namespace
