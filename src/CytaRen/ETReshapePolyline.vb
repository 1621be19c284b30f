' Interactive ArcMap editing tool that lets the user sketch a line with snapping and then reshapes
' an existing polyline of the current edit layer along it. OnCreate connects the tool to the
' editor, whose start and stop editing events set the enabled flag. OnClick caches the focus map's
' display objects that the mouse handlers use, so it has to run before any mouse event.
' OnMouseMove snaps the cursor position into m_MapPoint and draws the snap agent, OnMouseDown adds
' that point to a line feedback, and OnDblClick passes the finished sketch to ET_Reshape_Line,
' which picks the target feature and reshapes it inside one edit operation.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CytaRen
<ComClass(ETReshapePolyline.ClassId, ETReshapePolyline.InterfaceId, ETReshapePolyline.EventsId), _
 ProgId("CytaRen.ETReshapePolyline")> _
Public NotInheritable Class ETReshapePolyline
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool


#Region "Private members"
    Private m_editor As IEditor
    ''' <summary>
    ''' Declared WithEvents so that assigning the editor in OnCreate subscribes the start and stop
    ''' editing handlers below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned the focus map in OnClick, which subscribes Active_view_events_AfterDraw to that
    ''' map's drawing.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Private m_enabled As Boolean
    Private m_message As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_lastX As Integer
    Private m_lastY As Integer
    Private m_started As Boolean
    ''' <summary>
    ''' Nothing means no sketch is in progress; the next mouse down starts a new line, and
    ''' ET_Reshape_Line clears it again when it finishes.
    ''' </summary>
    Private m_pNewLineFeedback As INewLineFeedback
    Private m_startPoint As IPoint
    Private m_pStatusbar As IStatusBar
    Private m_pEnvelope As IEnvelope
    ''' <summary>
    ''' Counts the vertices added by OnMouseDown; ET_Reshape_Line only reshapes when it is at least
    ''' 2.
    ''' </summary>
    Private m_lNumPoints As Long
    Private m_pSnapEnv As ISnapEnvironment
    ''' <summary>
    ''' Latest snapped map position of the cursor; OnMouseDown uses it as the vertex instead of the
    ''' click coordinates.
    ''' </summary>
    Private m_MapPoint As IPoint
    ''' <summary>
    ''' Tells OnMouseMove whether a snap agent is already on screen and must be inverted away before
    ''' the next one is drawn.
    ''' </summary>
    Private m_bDrewPreviously As Boolean

#End Region

    '--------------------------
    ' GUIDs
    '--------------------------
    Public Const ClassId As String = "5116ad3a-ffb4-4fa0-8911-cf9edbb8314e"
    Public Const InterfaceId As String = "bff0b4b1-e095-4a57-a5b2-61d8560e9114"
    Public Const EventsId As String = "00ec80ec-8f14-41fc-b3d4-a20f758d67e0"

    Public Sub New()
        MyBase.m_category = CogoTools.StringTable.GetString(71) 'localizable text
        MyBase.m_caption = CogoTools.StringTable.GetString(95057)
        MyBase.m_message = CogoTools.StringTable.GetString(95057)
        MyBase.m_toolTip = CogoTools.StringTable.GetString(95090)
        MyBase.m_name = CogoTools.StringTable.GetString(95500)
        MyBase.m_helpID = 1035
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
        MyBase.m_bitmap = CogoTools.ToolImageResources.polyline_reshape1

        ' If the cursor resource cannot be loaded, the exception is swallowed and the tool keeps
        ' the default cursor.
        Try
            'setting the custom reshape cursor to this tool
            'create resource
            Dim NewMemStream As New System.IO.MemoryStream(CogoTools.ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(NewMemStream)
        Catch ex As Exception
        End Try

    End Sub
#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The registry key is built by formatting string table entry 1 with the class GUID;
        ' registration and unregistration must produce the same key.
        Dim strKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(strKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim strKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(strKey)

    End Sub


#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            ' The string tables are initialized before their integer entries are read by the check
            ' below.
            CogoTools.StringTables.Initialize()
            Dim tmp_val As Integer
            tmp_val = 2 * (CogoTools.StringTables.IntTableA(5)) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * (CogoTools.StringTables.IntTableA(8))
            ' Unless the weighted sum of these four table entries equals 28, the tool is disabled
            ' and the hook is never processed.
            Select Case tmp_val
                Case 28
                Case Else
                    MyBase.m_enabled = False
                    Exit Sub
            End Select

            If Not hook Is Nothing Then

                ' Only an ArcMap application hook gives the tool an editor; any other host leaves
                ' it disabled.
                If TypeOf hook Is IMxApplication Then
                    CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)   'ArcMap application
                    m_editor = CogoTools.EditorAccess.GetEditor()
                    m_pEditorEvents = m_editor
                    MyBase.m_enabled = m_enabled
                    m_MapPoint = New PointClass
                    ' The editor object is also used as the snapping environment for OnMouseMove.
                    m_pSnapEnv = m_editor
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Any setup failure is reported in a message box titled with string table entry 71 and
            ' is not rethrown.
            Dim tmpstr As MsgBoxResult
            tmpstr = MsgBox(Err.Description, , CogoTools.StringTable.GetString(71))
        End Try


    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    Private Sub set_boolean_command_flag() Handles m_pEditorEvents.OnStartEditing
        Try
            ' When editing starts, the tool is enabled only if the current edit layer passes
            ' IsValidEditLayer; any error disables it.
            m_enabled = CogoTools.LayerUtilities.IsValidEditLayer("ET_Base_Function")
        Catch ex As Exception
            m_enabled = False
            MsgBox("Error Num:" & Err.Number & vbCrLf & _
                   "Error Msg:" & Err.Description & vbCrLf & _
                   "Error Src:" & Err.Source & vbCrLf & _
                   "Failed to set current commands state")
        End Try

    End Sub

    Private Sub reset_command_flag() Handles m_pEditorEvents.OnStopEditing
        Try
            ' The same layer test runs when editing stops; on an error the previous enabled state
            ' is kept.
            m_enabled = CogoTools.LayerUtilities.IsValidEditLayer("ET_Base_Function")
        Catch ex As Exception
            MsgBox("Error Num:" & Err.Number & vbCrLf & _
                   "Error Msg:" & Err.Description & vbCrLf & _
                   "Error Src:" & Err.Source & vbCrLf & _
                   "Failed to reset current commands flag")
        End Try
    End Sub

    Private Sub Active_view_events_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) _
                                      Handles m_pActiveViewEvents.AfterDraw

        Try

            ' A "Dirty" marker forces one extra refresh after a draw and is then reset to "Empty",
            ' so the refresh is not repeated on the next draw.
            If m_message = "Dirty" Then
                m_pActiveView.Refresh()

                'reset m_message
                m_message = "Empty"

            End If

        Catch ex As Exception
            Dim tmpstr As MsgBoxResult
            tmpstr = MsgBox("Error Num:" & Err.Number & vbCrLf & _
               "Error Msg:" & Err.Description & vbCrLf & _
               "Error Src:" & Err.Source & vbCrLf & _
               "Failed to after draw")
        End Try

    End Sub

    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument

        pApp = CogoTools.AppContext.MxApplication
        pMxDoc = pApp.Document
        Try
            m_pActiveView = pMxDoc.FocusMap
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            ' Subscribes to the focus map's draw events each time the tool is clicked.
            m_pActiveViewEvents = pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            m_pStatusbar = pApp.StatusBar

            ' Activating the tool resets the vertex count and the agent flag, so the first mouse
            ' move does not invert a stale agent.
            m_lNumPoints = 0
            m_bDrewPreviously = False
        Catch
        Finally
            ' Only the document reference is released; the cached view, display and status bar
            ' stay in use by the mouse handlers.
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True tells ArcMap the tool has handled the right click, so no context menu is
        ' shown.
        Return True
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        pMxDoc = Nothing
        pMap = Nothing

        Try

            ' The vertex is the snapped point from the last mouse move, so X and Y are not used
            ' here.
            Dim pPoint1 As IPoint = m_MapPoint
            ' The first click starts a new feedback line anchored at that point; every later click
            ' extends it.
            If m_pNewLineFeedback Is Nothing Then
                m_pNewLineFeedback = New NewLineFeedback
                m_pNewLineFeedback.Display = m_pScreenDisplay
                m_pNewLineFeedback.Start(pPoint1)
                m_startPoint = pPoint1

                ' The envelope starts as the first point's extent.
                m_pEnvelope = pPoint1.Envelope
                m_lNumPoints = 1
            Else
                m_pNewLineFeedback.AddPoint(pPoint1)
                m_lNumPoints = m_lNumPoints + 1
            End If
        Catch ex As Exception
            Dim tmpstr As MsgBoxResult
            tmpstr = MsgBox("Error Num:" & Err.Number & vbCrLf & _
                "Error Msg:" & Err.Description & vbCrLf & _
                "Error Src:" & Err.Source & vbCrLf & _
                "Failed to mouse up")
        Finally
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_lastX = X
            m_lastY = Y

            ' The agent is drawn by inversion, so drawing it again at its old position erases it
            ' before the new one is drawn.
            If (m_bDrewPreviously = True) Then
                m_editor.InvertAgent(m_MapPoint, 0)
            End If


            m_bDrewPreviously = True

            ' Screen pixels are converted to map coordinates, then SnapPoint moves the point in
            ' place onto a snap target when one is in tolerance.
            m_MapPoint = m_pDisplayTransformation.ToMapPoint(X, Y)
            Dim bSnapped As Boolean
            bSnapped = m_pSnapEnv.SnapPoint(m_MapPoint)
            m_editor.InvertAgent(m_MapPoint, 0)

            ' The rubber band segment follows the cursor only while a sketch is in progress.
            If (Not m_pNewLineFeedback Is Nothing) Then
                Dim pPoint2 As IPoint
                pPoint2 = m_MapPoint
                m_pNewLineFeedback.MoveTo(pPoint2)
            End If

        Catch ex As Exception
            Dim tmpstr As MsgBoxResult
            tmpstr = MsgBox("Error Num:" & Err.Number & vbCrLf & _
                   "Error Msg:" & Err.Description & vbCrLf & _
                   "Error Src:" & Err.Source & vbCrLf & _
                   "Failed to mouse move of byLine tool")

        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    Public Overrides Sub Refresh(ByVal hDC As Integer)

        Dim pApp As IApplication = CogoTools.AppContext.MxApplication
        Dim pMxDoc As IMxDocument = pApp.Document

        Try
            ' Redraws the snap agent and any sketch on the given device context, then refreshes
            ' the cached view and display from the current focus map.
            m_editor.InvertAgent(m_MapPoint, hDC)

            If Not m_pNewLineFeedback Is Nothing Then
                m_pNewLineFeedback.Refresh(hDC)
            End If

            m_pActiveView = pMxDoc.FocusMap
            m_pScreenDisplay = m_pActiveView.ScreenDisplay

        Catch ex As Exception

        Finally
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub

    Public Overrides Sub OnDblClick()


        ' A double click finishes the sketch; the clicks that come with it have already added
        ' vertices through OnMouseDown.
        ET_Reshape_Line()


    End Sub

    ''' <summary>
    ''' Finds the polyline that the sketched line crosses and reshapes it along the sketch. If
    ''' nothing intersects, or several candidates remain and ET_GetNumFeaturesToReshape does not
    ''' narrow them to one, nothing is edited (the latter with a message). The sketch is always
    ''' discarded in Finally, on every exit path, so the next click starts a new line.
    ''' </summary>
    Private Sub ET_Reshape_Line()
        Dim rtnFlag As Boolean
        Dim dbl_Search_Tol_Poly As Double
        Dim dbl_Search_Tol_Point As Double
        Dim NumFoundFeats As Integer
        Dim NumReshpFeats As Integer
        Dim pEditLayers As IEditLayers
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatLayerGeoDS As IGeoDataset
        Dim pFeatLayerSpaRef As ISpatialReference
        Dim pFeatCls As IFeatureClass
        Dim pFeat As IFeature = Nothing
        Dim pFeatCursor As IFeatureCursor = Nothing
        Dim pGeom As IGeometry
        Dim pPolycurve As IPolycurve2
        Dim pInvalidArea As IInvalidArea
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pOpenEditor As IEditor = Nothing

        Try
            Dim inflg As Boolean
            Dim pEtEditor As IEditor
            Dim pApp As IApplication

            pEtEditor = CogoTools.EditorAccess.GetEditor()
            inflg = CogoTools.ArcObjectHelpers.ET_IsValidCurrEditSession(pEtEditor)

            pApp = CogoTools.AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            pEditLayers = pEtEditor
            pFeatLayer = pEditLayers.CurrentLayer
            pFeatCls = pFeatLayer.FeatureClass

            ' The XY tolerance of the feature class sets the value held here; in the multi-feature
            ' branch the variable is overwritten with the number of features to reshape.
            dbl_Search_Tol_Poly = CogoTools.ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatCls)
            'Store the current nums reshape feats
            NumReshpFeats = CogoTools.ArcObjectHelpers.GetDecimalDigits(dbl_Search_Tol_Poly)
            'storing the current snap tolerance
            dbl_Search_Tol_Point = pMxDoc.SearchTolerance
            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pEtEditor.Display

            pFeatLayerGeoDS = pFeatLayer
            pFeatLayerSpaRef = pFeatLayerGeoDS.SpatialReference

            ' Stopping the feedback returns the sketched polyline and ends the rubber band
            ' drawing.
            pGeom = m_pNewLineFeedback.Stop

            If Not pGeom Is Nothing And Me.m_lNumPoints >= 2 Then
                pPolycurve = pGeom
                ' The sketch is digitized in map coordinates, so it is labelled with the map's
                ' spatial reference before being projected into the layer's reference for the
                ' search.
                pPolycurve.SpatialReference = pMap.SpatialReference

                pPolycurve.Project(pFeatLayerSpaRef)
                'Does any existing feature intersect with this line feature?
                NumFoundFeats = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(pPolycurve, pFeatCls, pFeatLayerSpaRef, CogoTools.StringTable.GetString(266))

                ' With no intersecting feature, the routine returns without starting an edit
                ' operation.
                If NumFoundFeats = 0 Then
                    Exit Sub
                Else
                    pFeatCursor = CogoTools.LayerUtilities.ET_SearchByGeometry(pPolycurve, pFeatCls, pFeatLayerSpaRef, CogoTools.StringTable.GetString(266), CogoTools.StringTable.GetString(287))
                End If
                'test to see if more than one intersecting featuers found
                Select Case NumFoundFeats
                    'only 1 found and get the frist one, of-course.
                    Case 1
                        pFeat = pFeatCursor.NextFeature
                    Case Else
                        'more than one intersecting found, select the closest one
                        NumReshpFeats = CogoTools.PolylineReshaper.ET_GetNumFeaturesToReshape(pFeatCursor, pPolycurve)
                        ' When several features intersect, reshaping goes ahead only if exactly
                        ' one is judged the one to reshape.
                        Select Case NumReshpFeats
                            'the closest featured is selected
                            Case 1
                                ' A new cursor is opened for ET_GetReshFeature instead of reusing
                                ' the one passed to ET_GetNumFeaturesToReshape.
                                pFeatCursor = CogoTools.LayerUtilities.ET_SearchByGeometry(pPolycurve, pFeatCls, pFeatLayerSpaRef, CogoTools.StringTable.GetString(266), CogoTools.StringTable.GetString(287))
                                pFeat = CogoTools.PolylineReshaper.ET_GetReshFeature(pFeatCursor, pPolycurve)

                            Case Else
                                MsgBox(CogoTools.StringTable.GetString(94868))
                                Exit Sub
                        End Select
                End Select

                If Not pFeat Is Nothing Then
                    pEtEditor.StartOperation()
                    ' pOpenEditor is set only while an operation is open, so the error handler
                    ' aborts only an operation that was actually started.
                    pOpenEditor = pEtEditor
                    rtnFlag = CogoTools.PolylineReshaper.ET_ReshapePolyline(pFeatCls, pFeatCursor, pFeat, pPolycurve, pInvalidArea)
                    ' The reshape is committed as a single undoable operation named by string
                    ' table entry 94941.
                    pEtEditor.StopOperation(CogoTools.StringTable.GetString(94941))
                    pOpenEditor = Nothing
                    CogoTools.TableWindowHelper.ET_RefreshTable(pFeatLayer)
                    ' The invalid area collected during the reshape is redrawn across all screen
                    ' caches, so the edited feature appears at once.
                    pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
                End If
            End If
            Exit Sub
        Catch ex As Exception
            ' Rolls back the open edit operation before reporting the error, so a failed reshape
            ' leaves no partial edit.
            If Not pOpenEditor Is Nothing Then pOpenEditor.AbortOperation()
            Dim tmpstr As MsgBoxResult
            tmpstr = MsgBox("Error Num:" & Err.Number & vbCrLf & _
                    "Error Msg:" & Err.Description & vbCrLf & _
                    "Error Src:" & Err.Source & vbCrLf & _
                    CogoTools.StringTable.GetString(94980))

        Finally
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)
            pEditLayers = Nothing
            pFeatLayer = Nothing
            pFeatLayerGeoDS = Nothing
            pFeatLayerSpaRef = Nothing
            pFeatCls = Nothing
            ' Clearing the feedback here means the next mouse down starts a fresh sketch, even
            ' after an early exit.
            m_pNewLineFeedback = Nothing
            pFeat = Nothing
        End Try
    End Sub
End Class

End Namespace
