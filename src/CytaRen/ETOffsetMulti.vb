' Provides an ArcMap editing tool that offsets one line feature into several parallel copies,
' chosen by dragging a short line across it. OnCreate hooks the tool to the editor, and editor
' events keep its enabled flag in step with the current edit layer. OnClick caches the focus map's
' view and display transformation, and the mouse and key handlers need those cached values. A drag
' draws a rubber-band line from OnMouseDown to OnMouseUp. OnMouseUp then finds the single crossed
' feature, reads the distance, copy count and join style from saved settings or prompts, and runs
' the offset inside one editor operation. Pressing the S or A key changes the saved distance or
' copy count ahead of time.
Imports System.Runtime.InteropServices ' Required for Guid and ComClass attributes

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Imports ESRI.ArcGIS.Display
Imports CogoTools

Namespace CytaRen

    ''' <summary>
    ''' Registered for COM with the three fixed identifiers below so ArcMap can create the tool by
    ''' ProgId and list it in its command category.
    ''' </summary>
    <ComClass(ETOffsetMulti.ClassId, ETOffsetMulti.InterfaceId, ETOffsetMulti.EventsId), _
     ProgId("CytaRen.ETOffsetMulti")> _
    Public NotInheritable Class ETOffsetMulti
        Inherits BaseTool

        ''' <summary>
        ''' Editor obtained in OnCreate; it supplies the current edit layer, the display for
        ''' feedback, and the undoable edit operation.
        ''' </summary>
        Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
        ''' <summary>
        ''' Backing value returned by Enabled; OnCreate and the editor event handlers recompute it
        ''' from whether the current edit layer passes LayerUtilities.IsValidEditLayer.
        ''' </summary>
        Private m_bEnabled As Boolean
        Private m_pActiveView As IActiveView
        Private m_pDisplayTransformation As IDisplayTransformation
        Private m_pLineFeedback As INewLineFeedback
        Private m_pScreenDisplay As IScreenDisplay
        ''' <summary>
        ''' Compared in AfterDraw against one table string to trigger a single extra refresh.
        ''' </summary>
        Private m_sDrawState As String
        ''' <summary>
        ''' True only between OnMouseDown and OnMouseUp, so OnMouseMove moves the feedback line only
        ''' during a drag.
        ''' </summary>
        Private m_bMouseDown As Boolean
        ''' <summary>
        ''' Last pointer position in screen pixels, kept so OnKeyUp can place its prompt near the
        ''' cursor.
        ''' </summary>
        Private m_iMouseX, m_iMouseY As Integer
        ''' <summary>
        ''' Both ends start in map coordinates and are projected to the edit layer's spatial
        ''' reference in OnMouseUp before the search line is built.
        ''' </summary>
        Private m_pStartPoint As IPoint
        Private m_pEndPoint As IPoint

        ''' <summary>
        ''' Assigning these WithEvents fields wires up the handlers below; the editor is attached in
        ''' OnCreate and the focus map in OnClick.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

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

        ''' <summary>
        ''' The category key comes from formatting table string 1 with the class GUID, and the same
        ''' key is built again on unregister so the two calls match.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Unregister(sKey)
        End Sub
#End Region

        Public Const ClassId As String = "39b3df71-5686-4ad1-8fbc-f65b76339bf2"
        Public Const InterfaceId As String = "a2cb2011-7175-4c20-b1cf-cd470a00242a"
        Public Const EventsId As String = "4a9256ec-7fb9-4cc9-8188-9eef8586f0f6"

#Region "Constructor for Custom Tool"

        ''' <summary>
        ''' Captions, messages and names come from StringTable, so the visible text depends on that
        ''' table and not on literals here.
        ''' </summary>
        Sub New()
            MyBase.new()

            m_category = StringTable.GetString(71)
            m_caption = StringTable.GetString(91284)
            m_message = StringTable.GetString(91315)
            m_toolTip = StringTable.GetString(91497)
            m_name = StringTable.GetString(91917)
            m_helpID = 1120
            m_helpFile = AppContext.HelpFilePath

            m_bitmap = ToolImageResources.offset_multi

            ' The cursor is built from embedded image bytes; if this fails, a message is shown and
            ' the tool keeps the base class cursor.
            Try
                Dim assetStream As New System.IO.MemoryStream(ToolImageResources.sel_new1)
                m_cursor = New System.Windows.Forms.Cursor(assetStream)
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(5160))
            End Try

        End Sub

#End Region

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                StringTables.Initialize()
                ' Four IntTableA entries are combined as a weighted sum; unless the total is 28,
                ' the tool is marked disabled and setup stops here.
                If (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (2 * StringTables.IntTableA(8)) <> 23 + 5 Then
                    m_enabled = False
                    Return
                End If

                ' A null hook leaves m_enabled at its base default; a hook that is not an ArcMap
                ' application disables the tool.
                If Not hook Is Nothing Then

                    If TypeOf (hook) Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                        AppContext.MxApplication = hook
                        Me.m_pEditor = EditorAccess.GetEditor()
                        ' Assigning the editor to the WithEvents field subscribes OnStartEditing
                        ' and OnCurrentTaskChanged.
                        Me.m_pEditorEvents = CType(Me.m_pEditor, ESRI.ArcGIS.Editor.Editor)

                        ' Only an editor already in an editing state gets its layer checked now;
                        ' otherwise m_bEnabled stays False until OnStartEditing fires.
                        Select Case Me.m_pEditor.EditState
                            Case ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
                                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                        End Select

                        m_enabled = Me.m_bEnabled
                    Else
                        m_enabled = False
                    End If

                End If

            Catch ex As Exception
                MsgBox(Err.Description, , StringTable.GetString(71))
            End Try

        End Sub


        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Enabled = m_bEnabled
            End Get
        End Property

        ''' <summary>
        ''' Re-evaluated whenever the edit task changes, because the current layer may stop
        ''' qualifying; an error disables the tool.
        ''' </summary>
        Private Sub m_pEditorEvents_OnCurrentTaskChanged() Handles m_pEditorEvents.OnCurrentTaskChanged
            Try
                Me.m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
            Catch ex As Exception
                Me.m_bEnabled = False
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
            End Try
        End Sub


        ''' <summary>
        ''' On failure the message is shown but m_bEnabled keeps its previous value, unlike the
        ''' task-changed handler.
        ''' </summary>
        Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
            Try
                Me.m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
            End Try
        End Sub

        ''' <summary>
        ''' Refresh itself causes another draw and another AfterDraw, so the state is moved off the
        ''' trigger value to keep the refresh from repeating.
        ''' </summary>
        Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
            Try
                Select Case Me.m_sDrawState
                    Case StringTable.GetString(94)
                        m_pActiveView.Refresh()
                        Me.m_sDrawState = StringTable.GetString(101)
                End Select
            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
            End Try
        End Sub

        ''' <summary>
        ''' Caches the view, transformation and screen display that the mouse and key handlers rely
        ''' on, and subscribes to the focus map's draw events; these handlers assume this ran first.
        ''' </summary>
        Public Overrides Sub OnClick()
            Dim pApp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
            Dim pDoc As IMxDocument = pApp.Document
            Me.m_pActiveView = pDoc.FocusMap
            Me.m_pDisplayTransformation = Me.m_pActiveView.ScreenDisplay.DisplayTransformation
            Me.m_pActiveViewEvents = pDoc.FocusMap
            Me.m_pScreenDisplay = Me.m_pActiveView.ScreenDisplay
        End Sub

        ''' <summary>
        ''' Returning True reports the right-click as handled, so ArcMap shows no default context
        ''' menu while this tool is active.
        ''' </summary>
        Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Lets the user change saved settings from the keyboard while the tool is active; any
        ''' other key does nothing beyond building the envelope.
        ''' </summary>
        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

            Dim pPrompt As NumericPromptForm = New NumericPromptForm
            Dim dDistance As Double
            Dim pEnvelope As IEnvelope
            Try

                ' A small envelope at the last mouse position, handed to the prompt form together
                ' with each request.
                pEnvelope = Me.m_pDisplayTransformation.ToMapPoint(Me.m_iMouseX, Me.m_iMouseY).Envelope
                pEnvelope.Expand(1.1, 1.1, True)


                Select Case keyCode
                    ' Key code 83 (S) edits the offset distance; only a positive answer is saved,
                    ' so zero or a negative value leaves the stored distance unchanged.
                    Case 83
                        dDistance = SettingsAccess.Settings.OffDist
                        dDistance = pPrompt.getModalResult(StringTable.GetString(90275), dDistance, StringTable.GetString(6779), False, pEnvelope)
                        Select Case dDistance
                            Case Is > 0
                                SettingsAccess.Settings.OffDist = dDistance
                                SettingsAccess.Settings.Save()
                        End Select
                    ' Key code 65 (A) edits the copy count; the prompt result is narrowed to
                    ' Short, and a non-positive answer falls back to the stored count.
                    Case 65
                        Dim iCopies As Short
                        iCopies = SettingsAccess.Settings.OffCopies
                        iCopies = pPrompt.getModalResult(StringTable.GetString(91107), iCopies, StringTable.GetString(91136), False, pEnvelope)
                        Select Case iCopies
                            Case Is > 0
                                SettingsAccess.Settings.OffCopies = iCopies
                                SettingsAccess.Settings.Save()
                            Case Else
                                iCopies = SettingsAccess.Settings.OffCopies
                        End Select

                End Select
            Catch ex As Exception
                MsgBox(Err.Description & StringTable.GetString(106))
            End Try

        End Sub


        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

        End Sub


        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Try
                Me.m_iMouseX = X
                Me.m_iMouseY = Y
                If Me.m_bMouseDown = True Then
                    Me.m_pLineFeedback.MoveTo(Me.m_pDisplayTransformation.ToMapPoint(X, Y))
                End If
            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
            End Try
        End Sub


        ''' <summary>
        ''' Starts the rubber-band line on the editor's display and records the press point in map
        ''' coordinates as one end of the search line.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Try
                Me.m_bMouseDown = True
                Me.m_pLineFeedback = New NewLineFeedback
                Me.m_pLineFeedback.Display = Me.m_pEditor.Display
                Me.m_pLineFeedback.Start(Me.m_pDisplayTransformation.ToMapPoint(X, Y))
                Me.m_pStartPoint = (Me.m_pDisplayTransformation.ToMapPoint(X, Y))

            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711))
            Finally

            End Try

        End Sub

        ''' <summary>
        ''' Turns the drag into a search line, checks that it crosses exactly one feature, gathers
        ''' the parameters, then offsets the feature inside one editor operation. lStep records how
        ''' far processing got and is appended to any error message.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Dim pDoc As IMxDocument = Nothing
            Dim pMap As IMap = Nothing
            Dim pFeatureCursor As IFeatureCursor = Nothing
            Dim pPrompt As NumericPromptForm = New NumericPromptForm
            Dim lStep As Long
            Dim pMouseCursor As IMouseCursor = Nothing
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
            Dim pFeatureLayer As IFeatureLayer = Nothing
            Dim pGeoDataset As IGeoDataset = Nothing
            Dim pLayerSpatialRef As ISpatialReference = Nothing
            Dim pFeatureClass As IFeatureClass = Nothing
            Dim bOperationOpen As Boolean = False
            Try
                ' Cleared first so further mouse moves stop updating feedback even if a later step
                ' fails.
                Me.m_bMouseDown = False
                Dim bSelectionOk As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(Me.m_pEditor)
                lStep = 1
                Dim bExtend As Boolean
                ' bExtend is True only when the Extend_Action setting equals table string 86724.
                Select Case (SettingsAccess.Settings.Extend_Action = StringTable.GetString(86724))
                    Case True
                        bExtend = True
                    Case Else
                        bExtend = False
                End Select
                lStep = 2
                Dim pApp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
                pDoc = pApp.Document
                pMap = pDoc.FocusMap

                pEditLayers = Me.m_pEditor
                pFeatureLayer = pEditLayers.CurrentLayer
                pFeatureClass = pFeatureLayer.FeatureClass
                Dim dDistance As Double = SettingsAccess.Settings.OffDist
                pGeoDataset = pFeatureLayer
                pLayerSpatialRef = pGeoDataset.SpatialReference
                Dim pEnvelope As IEnvelope = Me.m_pStartPoint.Envelope
                Dim pStartEnvelope As IEnvelope = Me.m_pStartPoint.Envelope
                ' Grown by the document search tolerance in absolute units, since the last
                ' argument is False; it is later handed to the prompts.
                pEnvelope.Expand(pDoc.SearchTolerance, pDoc.SearchTolerance, False)
                ' The feedback line is moved to the release point before Stop, so its last vertex
                ' matches m_pEndPoint; once stopped, the early returns below leave no rubber band
                ' on screen.
                Me.m_pLineFeedback.MoveTo(Me.m_pDisplayTransformation.ToMapPoint(X, Y))
                Dim pFeedbackLine As IPolyline = Me.m_pLineFeedback.Stop()
                Me.m_pEndPoint = Me.m_pDisplayTransformation.ToMapPoint(X, Y)
                lStep = 21
                Dim pMapSpatialRef As ISpatialReference = pMap.SpatialReference
                ' Points from ToMapPoint carry no spatial reference, so they are tagged with the
                ' map's reference first; Project can then convert them into the layer's
                ' coordinates, where the search runs.
                Me.m_pStartPoint.SpatialReference = pMapSpatialRef
                Me.m_pEndPoint.SpatialReference = pMapSpatialRef
                pEnvelope.SpatialReference = pMapSpatialRef
                Me.m_pStartPoint.Project(pLayerSpatialRef)
                Me.m_pEndPoint.Project(pLayerSpatialRef)
                pEnvelope.Project(pLayerSpatialRef)
                lStep = 22
                Dim pPointCollection As IPointCollection = New Multipoint
                pPointCollection.AddPoint(Me.m_pStartPoint)
                pPointCollection.AddPoint(Me.m_pEndPoint)
                Dim pSearchLine As IPolyline = ArcObjectHelpers.CreatePolyline(pPointCollection)

                ' For example, a drag that crosses two features or none gives a count other than
                ' 1, shows a message and returns, and Finally still releases the objects.
                Dim lCount As Long = LayerUtilities.ET_GetFeatureCountByGeometry(pSearchLine, pFeatureClass, pLayerSpatialRef, StringTable.GetString(266))
                Select Case lCount
                    Case 1
                    Case Else
                        MsgBox(StringTable.GetString(86753))
                        Return
                End Select
                lStep = 23
                ' With OffParEach set, the distance is asked for on every use; a non-positive
                ' answer cancels the whole operation, and a positive one is saved as the new
                ' default.
                Dim bAskEach As Boolean = SettingsAccess.Settings.OffParEach
                Select Case bAskEach
                    Case True
                        dDistance = pPrompt.getModalResult(StringTable.GetString(90275), dDistance, StringTable.GetString(6779), False, pEnvelope)
                        Select Case dDistance
                            Case Is <= 0
                                MsgBox(StringTable.GetString(90306))
                                Return
                            Case Else
                                SettingsAccess.Settings.OffDist = dDistance
                                SettingsAccess.Settings.Save()
                        End Select
                End Select

                ' The copy count is prompted for only when the stored value is zero or less, and a
                ' non-positive answer stops the tool.
                Dim iCopies As Short = SettingsAccess.Settings.OffCopies
                Select Case iCopies
                    Case Is <= 0
                        iCopies = pPrompt.getModalResult(StringTable.GetString(91107), iCopies, StringTable.GetString(91136), False, pEnvelope)
                        Select Case iCopies
                            Case Is <= 0
                                MsgBox(StringTable.GetString(91143))
                                Return
                            Case Else
                                SettingsAccess.Settings.OffCopies = iCopies
                                SettingsAccess.Settings.Save()
                        End Select
                End Select
                lStep = 24
                Dim iOffsetType As Short
                Dim bMitre As Boolean = SettingsAccess.Settings.OffMit
                ' Join style is chosen by priority: mitre gives 2, bevel gives 4, round gives 8.
                ' If none is set, a message is shown and nothing is edited.
                Select Case bMitre
                    Case True
                        iOffsetType = 2
                    Case Else
                        Dim bBevel As Boolean = SettingsAccess.Settings.OffBev
                        Select Case bBevel
                            Case True
                                iOffsetType = 4
                            Case Else
                                Dim bRound As Boolean = SettingsAccess.Settings.OffRound
                                Select Case bRound
                                    Case True
                                        iOffsetType = 8
                                    Case Else
                                        MsgBox(StringTable.GetString(90377))
                                        Return
                                End Select
                        End Select
                End Select

                lStep = 3
                ' Runs the same line search again, now returning a cursor over the matching
                ' features for the offset routine.
                pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pSearchLine, pFeatureClass, pLayerSpatialRef, StringTable.GetString(266), StringTable.GetString(474))

                pMouseCursor = New MouseCursor
                pMouseCursor.SetCursor(2)
                ' Collects the areas touched by the offset so that only they are redrawn at the
                ' end.
                Dim pInvalidArea As IInvalidArea = New InvalidArea
                pInvalidArea.Display = Me.m_pEditor.Display

                lStep = 4
                ' All copies become one undoable edit; the flag tells Catch whether an operation
                ' is open and must be aborted.
                Me.m_pEditor.StartOperation()
                bOperationOpen = True

                lStep = 41
                Dim bResult As Boolean
                ' Receives both spatial references so the routine can work in layer coordinates
                ' against the map display; its Boolean result is not checked, and the operation is
                ' stopped either way.
                bResult = PolylineOperations.ET_OffsetPolylineMulti(pFeatureClass, pFeatureCursor, Me.m_pEndPoint, iOffsetType, dDistance, iCopies, pInvalidArea, pLayerSpatialRef, pMapSpatialRef, CType(AppContext.MxApplication, AppRef))

                lStep = 42
                Me.m_pEditor.StopOperation(StringTable.GetString(91210))
                bOperationOpen = False
                ' Refreshes any open attribute table for the layer so the new features appear in
                ' it.
                TableWindowHelper.ET_RefreshTable(pFeatureLayer)
                lStep = 5
                ' Redraws every screen cache over the collected areas so the new lines become
                ' visible.
                pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(91239) & CStr(lStep))
                ' Aborting rolls back whatever the offset routine had already written before the
                ' error.
                If bOperationOpen Then
                    Me.m_pEditor.AbortOperation()
                End If
            Finally
                ' Runs on every exit, including the early returns, so the COM references and
                ' especially the feature cursor are released even when nothing was edited.
                ArcObjectHelpers.ET_ReleaseObject(pDoc)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
                pMouseCursor = Nothing
                pEditLayers = Nothing
                pFeatureLayer = Nothing
                pGeoDataset = Nothing
                pLayerSpatialRef = Nothing
                pFeatureClass = Nothing

            End Try
        End Sub
    End Class

End Namespace
