' An ArcMap editor tool that builds a circle and stores it in the current edit layer. The circle
' comes either from dragging out from a center point with a rubber-band feedback, or from a fixed
' radius typed in and previewed as a movable outline. Editor events and OnClick read the current
' layer's shape type to choose the storage route: polygon layers go through ET_AddPolygon and
' polyline layers through ET_PolygonAsPolyline. Key presses change densify tolerances, radius
' mode, attribute settings or a typed center, and mouse and key handlers hand each finished curve
' to startDraw, which densifies, projects, simplifies and writes it in one edit operation.
' OnCreate must run first because it sets the editor, snap environment and cursor point, and
' OnClick must run before the mouse and key handlers because it caches the view, display
' transformation and status bar.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen

    ''' <summary>
    ''' ComClass exposes the tool to COM under the three identifiers below, and ProgId gives it the
    ''' name by which ArcMap registration finds it.
    ''' </summary>
    <ComClass(ETDrawCircle.ClassId, ETDrawCircle.InterfaceId, ETDrawCircle.EventsId), ProgId("CytaRen.ETDrawCircle")> _
    Public NotInheritable Class ETDrawCircle
        Inherits BaseTool

#Region "COM GUIDs"
        ''' <summary>
        ''' These fixed identifiers are what COM registration binds to this class; changing any of
        ''' them makes the class a different component to ArcMap.
        ''' </summary>
        Public Const ClassId As String = "6f6952f6-6f4c-42d7-bb88-51bcf28873da"
        Public Const InterfaceId As String = "bd2a62ac-a0f8-4f7f-9c9c-34302d7e8fc5"
        Public Const EventsId As String = "b0c8dc14-f931-425e-b916-cc62f04c1623"
#End Region

#Region "COM Registration Function(s)"
        ''' <summary>
        ''' Runs when the assembly is registered for COM and adds the class to ArcMap's command
        ''' category.
        ''' </summary>
        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        ''' <summary>
        ''' Mirror of RegisterFunction, run at COM unregistration to remove the category entry.
        ''' </summary>
        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)
        End Sub

        ''' <summary>
        ''' The registry key name is string 1 of the table formatted with the class GUID, so
        ''' registration and unregistration always build the same key.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim sKeyName As String = String.Format(StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKeyName)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKeyName As String = String.Format(StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKeyName)
        End Sub

#End Region
        ''' <summary>
        ''' Editor extension fetched in OnCreate; the same object is also read as IEditLayers for
        ''' the current layer and as the snap environment.
        ''' </summary>
        Private m_Editor As ESRI.ArcGIS.Editor.IEditor

        ''' <summary>
        ''' Holding the editor in a WithEvents field wires OnCreateFeature and OnSelectionChanged,
        ''' which re-evaluate whether the tool is enabled.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

        ''' <summary>
        ''' Focus map assigned in OnClick so that AfterDraw is received.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
        ''' <summary>
        ''' Backing value for Enabled; it stays False until an editing session exists and the layer
        ''' check passes.
        ''' </summary>
        Private m_bEnabled As Boolean

        ''' <summary>
        ''' Only read and written in AfterDraw within this class.
        ''' </summary>
        Private m_sMsg As String

        Dim m_pActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim m_pDisplayTrans As ESRI.ArcGIS.Display.IDisplayTransformation
        Dim m_pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay
        ''' <summary>
        ''' Last mouse position in pixels, recorded by OnMouseMove and turned back into a map point
        ''' by OnKeyUp to build the envelope handed to its dialogs.
        ''' </summary>
        Dim x0 As Integer
        Dim y0 As Integer
        ''' <summary>
        ''' True once the fixed-radius preview exists; clearing it makes the next mouse move build a
        ''' new preview.
        ''' </summary>
        Dim m_bFirstMove As Boolean
        ''' <summary>
        ''' Rubber-band circle made on each mouse down; set to Nothing after each gesture and at
        ''' once in radius mode, so OnMouseUp only stores a circle for a drag.
        ''' </summary>
        Dim m_pFeedback As INewCircleFeedback
        Dim pCircrefPnt As IPoint
        Dim m_pStatusBar As IStatusBar
        Dim m_lenv As IEnvelope
        Dim m_lprev As Long
        Dim m_psnapenv As ISnapEnvironment
        ''' <summary>
        ''' Last snapped map point under the cursor; it is drawn and erased with InvertAgent and is
        ''' the default circle center on mouse down.
        ''' </summary>
        Dim pNewPnt As IPoint
        ''' <summary>
        ''' True once an agent has been drawn at pNewPnt, so the next move inverts it again to erase
        ''' it before drawing at the new point.
        ''' </summary>
        Dim m_bCanDraw As Boolean
        ''' <summary>
        ''' True routes circles to ET_AddPolygon (polygon layers), False to ET_PolygonAsPolyline
        ''' (polyline layers); other shape types leave the previous value.
        ''' </summary>
        Dim boolMulEnt As Boolean
        ''' <summary>
        ''' Set by the r key and cleared by the d key; when True, circles are built from m_dblRadius
        ''' instead of by dragging.
        ''' </summary>
        Dim boolUseRadius As Boolean
        ''' <summary>
        ''' Radius typed after r, but also overwritten by the dragged length while a rubber-band
        ''' circle is active.
        ''' </summary>
        Dim m_dblRadius As Double
        ''' <summary>
        ''' True after the c key stores a valid typed center that has not yet been used; every
        ''' circle built from it clears the flag.
        ''' </summary>
        Dim boolCircleEsc As Boolean
        Dim pCircSelpnt As IPoint
        ''' <summary>
        ''' Center of the current gesture: either the snapped cursor point or the pending typed
        ''' center.
        ''' </summary>
        Dim pStartPoint As IPoint
        Dim m_pMoveFeedback As IMoveGeometryFeedback
        ''' <summary>
        ''' Map scale at the time the preview was built; Refresh discards the preview when the scale
        ''' differs.
        ''' </summary>
        Dim m_dMapScale As Double

        Public Sub New()
            MyBase.m_category = StringTable.GetString(71)
            MyBase.m_caption = StringTable.GetString(79793)
            MyBase.m_message = StringTable.GetString(79816)
            MyBase.m_toolTip = StringTable.GetString(79889)
            MyBase.m_name = StringTable.GetString(80243)

            MyBase.m_helpID = 1015
            MyBase.m_helpFile = AppContext.HelpFilePath

            Me.m_bitmap = ToolImageResources.circle_poly1

            ' If the cursor resource cannot be loaded, the error is ignored and the tool keeps the
            ' default cursor.
            Try
                Dim ms As New IO.MemoryStream(ToolImageResources.CROSS02)
                m_cursor = New System.Windows.Forms.Cursor(ms)
            Catch ex As Exception

            End Try

        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                StringTables.Initialize()
                ' When the weighted sum of these IntTableA entries differs from the expected
                ' constant, the tool stays disabled and all further setup is skipped.
                If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                    MyBase.m_enabled = False
                    Exit Sub
                End If
                ' Only an ArcMap application hook sets up the tool; any other hook type disables
                ' it.
                If Not hook Is Nothing Then
                    If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                        AppContext.MxApplication = CType(hook, IMxApplication)
                        m_Editor = EditorAccess.GetEditor()

                        m_pEditorEvents = m_Editor
                        ' The tool starts enabled only when an edit session is already running and
                        ' one of the two layer checks succeeds; otherwise editor events set it
                        ' later.
                        If m_Editor.EditState = esriEditState.esriStateEditing Then
                            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                        End If
                        ' A placeholder point, so InvertAgent and OnMouseDown have a point before
                        ' the first mouse move.
                        pNewPnt = New ESRI.ArcGIS.Geometry.Point
                        m_psnapenv = m_Editor
                    Else
                        MyBase.m_enabled = False
                    End If
                End If
            Catch ex As Exception
                MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
            End Try

        End Sub

        ''' <summary>
        ''' Erases the cursor agent and discards any fixed-radius preview, refreshing the view so
        ''' the outline disappears, and always allows the tool to deactivate.
        ''' </summary>
        Public Overrides Function Deactivate() As Boolean
            m_Editor.InvertAgent(pNewPnt, 0)
            'clear the feedback / remove what was drawn by this tool
            If Not m_pMoveFeedback Is Nothing Then
                m_pMoveFeedback.ClearGeometry()
                m_pActiveView.Refresh()
                ' Cleared so that the next time the tool is active, a mouse move in radius mode
                ' builds a fresh preview.
                m_bFirstMove = False
                m_pMoveFeedback = Nothing
            End If
            Return True
        End Function
        ''' <summary>
        ''' Returning True reports the right-click as handled by this tool.
        ''' </summary>
        Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
            Return True
        End Function
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return m_bEnabled
            End Get
        End Property

        ''' <summary>
        ''' After a feature is created, re-checks the edit layers and picks the storage route from
        ''' the current layer's shape type; any error disables the tool.
        ''' </summary>
        Private Sub m_pEditor_OnCreateFeature() Handles m_pEditorEvents.OnCreateFeature
            Try
                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                If m_bEnabled = True Then
                    Dim pEdit2 As IEditLayers = m_Editor
                    Dim pFC As IFeatureClass = pEdit2.CurrentLayer.FeatureClass
                    If pFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        boolMulEnt = False
                    ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        boolMulEnt = True
                    End If
                Else
                    Exit Sub
                End If
            Catch ex As Exception
                m_bEnabled = False
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
                Exit Sub
            End Try
        End Sub

        ''' <summary>
        ''' Same evaluation as OnCreateFeature when the selection changes, except that an error only
        ''' shows a message and leaves m_bEnabled as it stood when the failure happened.
        ''' </summary>
        Private Sub m_pEditor_OnSelectionChanged() Handles m_pEditorEvents.OnSelectionChanged
            Try
                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024)) Or LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
                If m_bEnabled = True Then
                    Dim pEdit2 As IEditLayers = m_Editor
                    Dim pFC As IFeatureClass = pEdit2.CurrentLayer.FeatureClass
                    If pFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                        boolMulEnt = False
                    ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                        boolMulEnt = True
                    End If
                Else
                    Exit Sub
                End If
            Catch ex As Exception
                Dim sErrorDescription As String
                sErrorDescription = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575)
                Dim respone As MsgBoxResult = MsgBox(sErrorDescription, vbOKOnly, Nothing)
            Finally

            End Try

        End Sub

        Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
            Try
                ' A single refresh runs when the message matches string 94, after which it is
                ' switched to string 101, so the AfterDraw raised by that refresh does not refresh
                ' again.
                If m_sMsg = StringTable.GetString(94) Then
                    m_pActiveView.Refresh()
                    m_sMsg = StringTable.GetString(101)
                End If

            Catch ex As Exception
                ' Display error message to user as well as the error number and 
                'the object and procedure causing the problem.  This will assist
                'you and the user in identifying the cause of the problem.
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), vbOKOnly, Nothing)
            End Try

        End Sub

        ''' <summary>
        ''' Caches the view, display transformation, screen display, status bar and event source
        ''' used by the mouse and key handlers, and picks the storage route. Errors are swallowed,
        ''' so fields that were not reached stay as they were.
        ''' </summary>
        Public Overrides Sub OnClick()

            Dim pApp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = pApp.Document

            Try
                m_pActiveView = pMxDoc.FocusMap
                m_pDisplayTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
                m_pActiveViewEvents = pMxDoc.FocusMap
                m_pScreenDisplay = m_pActiveView.ScreenDisplay
                m_pStatusBar = pApp.StatusBar
                m_lprev = 0
                m_bCanDraw = False
                Dim pEdit2 As IEditLayers = m_Editor
                Dim pFC As IFeatureClass = pEdit2.CurrentLayer.FeatureClass
                If pFC.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    boolMulEnt = False
                ElseIf pFC.ShapeType = esriGeometryType.esriGeometryPolygon Then
                    boolMulEnt = True
                End If

            Catch ex As Exception
            Finally
                ' Only the document reference is released here; the map and display interfaces
                ' cached above are held in separate fields.
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            End Try

        End Sub

        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
            Dim strMsg As String = String.Empty
            Dim editLD As New ComboPromptOptionsForm
            Dim objSelectDlg As New NumericPromptForm
            Dim modaldialogresult As New InputDialog2
            Try
                Dim lenv As IEnvelope

                ' Any fixed-radius preview is cleared before a dialog opens; the next mouse move
                ' rebuilds it.
                If Not m_pMoveFeedback Is Nothing Then
                    m_pMoveFeedback.ClearGeometry()
                    m_pActiveView.Refresh()
                    m_bFirstMove = False
                End If

                ' Envelope built from the cursor's last map position and passed to every dialog
                ' below.
                Dim refpolypoint As IPoint = m_pDisplayTrans.ToMapPoint(x0, y0)
                lenv = refpolypoint.Envelope
                lenv.Expand(1.1, 1.1, True)

                Select Case keyCode
                    Case 83 'letter "s" for deNtol setting
                        Dim denTol1 As Double = SettingsAccess.Settings.DenTol1
                        Dim denTol2 As Double = SettingsAccess.Settings.DenTol2
                        strMsg = modaldialogresult.getModalResult(StringTable.GetString(25718), CStr(denTol1), CStr(denTol2), StringTable.GetString(25733), _
                        StringTable.GetString(25756), StringTable.GetString(6779), StringTable.GetString(6779), False, False, lenv)
                        ' The reply holds two fields separated by string 12021 and both must be
                        ' numeric; any failure exits without changing the saved tolerances.
                        If IsNumeric(Split(strMsg, StringTable.GetString(12021))(0)) Then
                            denTol1 = CDbl(Split(strMsg, StringTable.GetString(12021))(0))
                        Else
                            Dim response = MsgBox(StringTable.GetString(25775))
                            Exit Sub
                        End If
                        If IsNumeric(Split(strMsg, StringTable.GetString(12021))(1)) Then
                            denTol2 = CDbl(Split(strMsg, StringTable.GetString(12021))(1))
                        Else
                            MsgBox(StringTable.GetString(25775))
                            Exit Sub
                        End If

                        ' The first tolerance must be positive and the second non-negative; for
                        ' example, 0 and 0.5 are rejected while 0.5 and 0 are saved.
                        If denTol1 <= 0 Or denTol2 < 0 Then
                            MsgBox(StringTable.GetString(25824))
                            Exit Sub
                        End If
                        SettingsAccess.Settings.DenTol1 = denTol1
                        SettingsAccess.Settings.DenTol2 = denTol2
                        SettingsAccess.Settings.Save()

                    Case 82 'letter "r" for radius setting
                        ' Radius mode is switched on before the prompt, which is prefilled with
                        ' the current radius to three decimals; a non-positive answer only shows a
                        ' message and leaves the mode on.
                        boolUseRadius = True
                        m_pStatusBar.Message(0) = StringTable.GetString(79165)
                        m_dblRadius = objSelectDlg.getModalResult(StringTable.GetString(79200), FormatNumber(m_dblRadius, 3), StringTable.GetString(6779), False, lenv)
                        If m_dblRadius <= 0 Then
                            MsgBox(StringTable.GetString(79225))
                        Else
                            ' If a typed center is waiting, the circle is built and stored at once
                            ' at that center with the new radius.
                            If boolCircleEsc Then
                                Dim pLocalCircArc As IConstructCircularArc = New CircularArc
                                pLocalCircArc.ConstructCircle(pCircSelpnt, m_dblRadius, False)

                                Dim pLocalCirc As ICircularArc = pLocalCircArc
                                Dim ZFound As Boolean = startDraw(pLocalCirc)
                                boolCircleEsc = False
                            End If
                        End If
                    Case 68 'letter "d"
                        ' Returns to drag mode, so the next mouse down starts a rubber-band
                        ' circle.
                        boolUseRadius = False
                        m_pStatusBar.Message(0) = StringTable.GetString(79278)
                    Case 65 'letter "a" for attribute setting
                        ' Polygon route: the priority is edited and stored as a short. Polyline
                        ' route: the polygon action text is edited. An empty reply keeps the old
                        ' value, but settings are saved either way.
                        If boolMulEnt Then
                            Dim strPriority As String = ArcObjectHelpers.FormatPriority(CStr(SettingsAccess.Settings.Priority))
                            strMsg = editLD.getModalResult(StringTable.GetString(1997), StringTable.GetString(2020), strPriority, lenv, _
                            StringTable.GetString(2051))
                            If Len(strMsg) <= 0 Then

                            Else
                                SettingsAccess.Settings.Priority = CShort(ArcObjectHelpers.ParsePriority(strMsg))
                            End If
                        Else

                            strMsg = SettingsAccess.Settings.Pl_PolygonAction
                            strMsg = editLD.getModalResult(StringTable.GetString(79309), StringTable.GetString(1117), strMsg, lenv, _
                            StringTable.GetString(79348))
                            If Len(strMsg) <= 0 Then

                            Else
                                SettingsAccess.Settings.Pl_PolygonAction = strMsg
                            End If
                        End If
                        SettingsAccess.Settings.Save()
                    Case 67 'letter "c" for center point definition
                        ' The prompt is prefilled with the cursor's map coordinates to five
                        ' decimals, read through the application display's transformation.
                        refpolypoint = AppContext.MxApplication.Display.DisplayTransformation.ToMapPoint(x0, y0)
                        lenv = refpolypoint.Envelope
                        lenv.Expand(1.1, 1.1, True)
                        strMsg = modaldialogresult.getModalResult(StringTable.GetString(79427), FormatNumber(refpolypoint.X, 5), FormatNumber(refpolypoint.Y, 5), _
                        StringTable.GetString(79446), StringTable.GetString(79449), StringTable.GetString(6779), StringTable.GetString(6779), True, True, lenv)
                        If Len(strMsg) <= 0 Then
                            MsgBox(StringTable.GetString(79452))
                            boolCircleEsc = False
                        Else
                            ' Both fields must be numeric; otherwise the pending center is
                            ' cancelled.
                            If Not IsNumeric(Split(strMsg, StringTable.GetString(12021))(0)) Or Not IsNumeric(Split(strMsg, StringTable.GetString(12021))(1)) Then
                                Dim response = MsgBox(StringTable.GetString(25775))
                                boolCircleEsc = False
                            Else
                                Dim tmpX As Double = CDbl(Split(strMsg, StringTable.GetString(12021))(0))
                                Dim tmpY As Double = CDbl(Split(strMsg, StringTable.GetString(12021))(1))

                                refpolypoint = New ESRI.ArcGIS.Geometry.Point
                                refpolypoint.PutCoords(tmpX, tmpY)
                                ' The typed center is kept for the next circle and marked in red
                                ' on screen.
                                pCircSelpnt = refpolypoint
                                GraphicsDrawing.drawPnt(refpolypoint, System.Drawing.Color.Red)
                                boolCircleEsc = True
                            End If
                        End If
                        ' With radius mode on and a positive radius, the typed center produces a
                        ' circle immediately; for example, radius 25 and center (100, 200) store a
                        ' circle of radius 25 there. Otherwise the center waits for r or a mouse
                        ' down.
                        If boolCircleEsc = True AndAlso boolUseRadius = True AndAlso m_dblRadius > 0 Then
                            Dim pLocalCircArc As IConstructCircularArc = New CircularArc
                            pLocalCircArc.ConstructCircle(pCircSelpnt, m_dblRadius, False)

                            Dim pLocalCirc As ICircularArc = pLocalCircArc
                            Dim ZFound As Boolean = startDraw(pLocalCirc)
                            boolCircleEsc = False
                        End If
                End Select
            Catch ex As Exception
                Dim response = MsgBox(Err.Description & StringTable.GetString(106), vbOKOnly, Nothing)

            End Try
        End Sub
        Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
            Return
        End Sub

        ''' <summary>
        ''' Each press starts a new feedback centered on the snapped cursor point, or on a pending
        ''' typed center.
        ''' </summary>
        Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Dim l_value As Long

            Dim hitEnvlp As IEnvelope
            Dim hitPnt As IPoint
            Try
                m_pFeedback = New NewCircleFeedback
                m_pFeedback.Display = m_Editor.Display
                pStartPoint = pNewPnt

                If boolCircleEsc Then
                    pStartPoint = pCircSelpnt
                End If
                ' In radius mode the circle is built and stored right here and the feedback is
                ' dropped, so OnMouseUp stores nothing more; with a non-positive radius nothing is
                ' drawn here.
                If boolUseRadius Then
                    If m_dblRadius > 0 Then
                        ' l_value records the last step reached and is appended to the error
                        ' message.
                        l_value = 1
                        Dim pLocalCircArc As IConstructCircularArc = New CircularArc
                        pLocalCircArc.ConstructCircle(pStartPoint, m_dblRadius, False)
                        l_value = 2
                        Dim pLocalCirc As ICurve = pLocalCircArc
                        Dim zBDF As Boolean = startDraw(pLocalCirc)
                        l_value = 3
                        m_pFeedback = Nothing
                        l_value = 4
                    End If
                Else
                    ' Drag mode: the rubber band starts at the center and follows later mouse
                    ' moves.
                    m_pFeedback.Start(pStartPoint)
                End If
                l_value = 5
            Catch ex As Exception
                Dim response = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(79487) & l_value)
            Finally

                hitPnt = Nothing
                hitEnvlp = Nothing
            End Try

        End Sub
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

            Try
                ' The pixel position is kept for OnKeyUp's dialog envelope.
                x0 = X
                y0 = Y
                ' The agent drawn on the previous move is inverted again to erase it before a new
                ' one is drawn.
                If m_bCanDraw Then
                    m_Editor.InvertAgent(pNewPnt, 0)
                End If
                m_bCanDraw = True
                pNewPnt = m_pDisplayTrans.ToMapPoint(X, Y)
                ' SnapPoint adjusts pNewPnt in place to the snap environment, so the feedback, the
                ' agent and the later stored circle all use the snapped position.
                Dim snapped As Boolean = m_psnapenv.SnapPoint(pNewPnt)
                m_Editor.InvertAgent(pNewPnt, 0)

                ' While dragging, the status bar shows the distance from the center to the snapped
                ' cursor as the radius; for example, center (0, 0) and cursor (3, 4) give 5, which
                ' also becomes m_dblRadius and the prefill for the r prompt.
                If Not m_pFeedback Is Nothing Then
                    m_pFeedback.MoveTo(pNewPnt)
                    If Not m_pStatusBar Is Nothing Then
                        Dim pline As ILine = New Line
                        pline.PutCoords(pStartPoint, pNewPnt)

                        m_pStatusBar.Message(0) = StringTable.GetString(79560) & FormatNumber(pline.Length, 10)
                        m_dblRadius = pline.Length
                    End If
                End If

                ' Radius mode preview: the first move builds a circle polygon at the view's center
                ' (or at the cursor if no center is returned) and records the map scale; later
                ' moves drag that outline to the cursor.
                If boolUseRadius Then
                    If m_bFirstMove = False Then
                        Dim lenv As IEnvelope = m_pActiveView.Extent

                        Dim refpolypoint As IPoint = GeometryTools.getCenterPoint(lenv)

                        If refpolypoint Is Nothing Then
                            refpolypoint = pNewPnt
                        End If
                        Dim tmpPolyGeom As IPolygon = GeometryBuilder.CreateCircle(refpolypoint, m_dblRadius)
                        If Not tmpPolyGeom Is Nothing Then

                            m_pMoveFeedback = New MoveGeometryFeedback
                            With m_pMoveFeedback
                                .Display = m_pScreenDisplay
                                .AddGeometry(tmpPolyGeom)
                                .Start(refpolypoint)
                            End With
                            m_bFirstMove = True
                            m_dMapScale = CType(m_pActiveView, IMap).MapScale
                        End If
                    Else
                        If Not m_pMoveFeedback Is Nothing Then
                            m_pMoveFeedback.MoveTo(pNewPnt)
                        End If
                    End If
                End If
            Catch ex As Exception
                Dim response = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(79577))
            End Try
        End Sub

        ''' <summary>
        ''' The rubber band is moved to the last snapped point, and the curve returned by Stop is
        ''' stored; a pending typed center is consumed whether or not a circle was made.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
            Dim pCircle As ICurve
            Dim L_Value As Long
            Dim ZBool As Boolean
            Try
                If Not m_pFeedback Is Nothing Then
                    m_pFeedback.MoveTo(pNewPnt)
                    pCircle = m_pFeedback.Stop
                    If Not pCircle Is Nothing Then
                        ZBool = startDraw(pCircle)
                    End If
                    m_pFeedback = Nothing
                End If
                boolCircleEsc = False
            Catch ex As Exception
                Dim response = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(79646) & L_Value)
            Finally
                m_pFeedback = Nothing
                pCircle = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Redraws the cursor agent on the given device context. A preview built at a different map
        ''' scale is discarded so that the next mouse move rebuilds it at the current view's center.
        ''' </summary>
        Public Overrides Sub Refresh(ByVal hDC As Int32)
            m_Editor.InvertAgent(pNewPnt, hDC)
            If m_pMoveFeedback Is Nothing Then Exit Sub

            If m_dMapScale <> CType(m_pActiveView, IMap).MapScale Then
                m_pMoveFeedback.ClearGeometry()
                m_pActiveView.Refresh()
                m_bFirstMove = False
                m_pMoveFeedback = Nothing
                Exit Sub
            End If
            m_pMoveFeedback.Refresh(hDC)
        End Sub

        Public Overrides Sub OnDblClick()
        End Sub

        ''' <summary>
        ''' Turns a finished circle curve into a stored feature and returns whether the storing call
        ''' succeeded; the callers ignore the result.
        ''' </summary>
        Private Function startDraw(ByVal bgcurve As ICurve) As Boolean
            Dim bUsingTrueArcs As Boolean
            Dim boolcFromMxDoc As Boolean
            Dim lngFC As Integer
            Dim L_Value As Long
            Dim pMap As IMap = Nothing
            Dim boolSuccess As Boolean
            Dim dblDenTol2 As Double
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim dblDenTol1 As Double
            Dim strDefltQuickAction As String = StringTable.GetString(2122)
            Dim sPolygonAction As String
            Dim shPriority As Short
            Dim strDefQA As Boolean
            Dim pEditLayers As IEditLayers
            Dim pLayer As IFeatureLayer
            Dim pFeatclass As IFeatureClass
            Dim pGeoData As IGeoDataset
            Dim pTargetSpRef As ISpatialReference
            Dim curveforpoly As ISegment
            Dim polycurv As ISegmentCollection
            Dim polycurve As IPolycurve2
            Dim pinvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
            Try
                bUsingTrueArcs = SettingsAccess.Settings.True_Arcs
                ' The polygon route needs only the priority. The polyline route maps the saved
                ' polygon action to a flag and a quick action, where some actions share a quick
                ' action and differ only in the flag; an unmatched action leaves the flag False
                ' with the string 2122 default.
                If boolMulEnt Then
                    shPriority = SettingsAccess.Settings.Priority
                Else
                    sPolygonAction = SettingsAccess.Settings.Pl_PolygonAction
                    Select Case sPolygonAction
                        Case StringTable.GetString(2122)
                            strDefQA = True
                            strDefltQuickAction = StringTable.GetString(2122)
                        Case StringTable.GetString(3029)
                            strDefQA = False
                            strDefltQuickAction = StringTable.GetString(3029)
                        Case StringTable.GetString(3040)
                            strDefQA = True
                            strDefltQuickAction = StringTable.GetString(3029)
                        Case StringTable.GetString(8948)
                            strDefQA = False
                            strDefltQuickAction = StringTable.GetString(8948)
                        Case StringTable.GetString(8959)
                            strDefQA = True
                            strDefltQuickAction = StringTable.GetString(8948)
                    End Select
                End If
                dblDenTol1 = SettingsAccess.Settings.DenTol1
                dblDenTol2 = SettingsAccess.Settings.DenTol2
                ' Only when both saved tolerances are zero do both become 0.1; a single zero is
                ' kept as is.
                If dblDenTol2 = 0 And dblDenTol1 = 0 Then
                    dblDenTol2 = 0.1
                    dblDenTol1 = 0.1
                End If
                Dim tmpapp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
                pMxDoc = tmpapp.Document
                pMap = pMxDoc.FocusMap
                pEditLayers = m_Editor
                pLayer = pEditLayers.CurrentLayer
                pFeatclass = pLayer.FeatureClass
                pGeoData = pLayer
                pTargetSpRef = pGeoData.SpatialReference
                ' The circle curve becomes the only segment of a new polygon, so the stored shape
                ' is closed.
                curveforpoly = bgcurve
                polycurv = New Polygon
                polycurv.AddSegment(curveforpoly)
                polycurve = polycurv
                pinvalidArea = New ESRI.ArcGIS.Carto.InvalidArea

                ' True arcs are kept only when the layer's geometry type name matches string 19950
                ' and the True_Arcs setting is on; in every other case the circle is densified
                ' into straight segments using the two tolerances.
                If LayerUtilities.GetGeometryTypeName(pFeatclass) = StringTable.GetString(19950) Then
                    If bUsingTrueArcs Then
                        boolcFromMxDoc = False
                    Else
                        boolcFromMxDoc = True
                    End If
                Else
                    boolcFromMxDoc = True
                End If
                If boolcFromMxDoc Then
                    polycurve.Densify(dblDenTol1, dblDenTol2)
                    If polycurve Is Nothing Then Return False
                End If
                ' The polygon is tagged with the map's spatial reference and then projected into
                ' the layer's, so it is stored in layer coordinates.
                polycurve.SpatialReference = pMap.SpatialReference
                polycurve.Project(pTargetSpRef)
                Dim polymod As IPolygon = polycurve
                Dim pTopoOp As ITopologicalOperator2 = polymod
                'Ensure geometry is simple
                pTopoOp.IsKnownSimple = False
                pTopoOp.Simplify()
                ' The count of features found by this geometry is passed on to the polyline route.
                lngFC = LayerUtilities.ET_GetFeatureCountByGeometry(polymod, pFeatclass, pTargetSpRef, StringTable.GetString(266))
                ' The write happens inside one edit operation; on success it is closed under a
                ' named entry, and on any exception it is aborted and rethrown to the outer
                ' handler, which shows the error and returns False.
                m_Editor.StartOperation()
                Try
                    Dim boolOver As Boolean = SettingsAccess.Settings.AddressOver
                    If boolMulEnt Then
                        boolSuccess = PolygonEditor.ET_AddPolygon(pLayer, polymod, shPriority, pinvalidArea)
                    Else
                        boolSuccess = PolygonEditor.ET_PolygonAsPolyline(pLayer, polymod, pinvalidArea, lngFC, strDefQA, strDefltQuickAction, boolOver)
                    End If
                    m_Editor.StopOperation(StringTable.GetString(79719))
                Catch
                    m_Editor.AbortOperation()
                    Throw
                End Try

                ' After the operation, the layer's table is refreshed and the area collected by
                ' the storing helpers is invalidated on the editor display, so the new geometry is
                ' redrawn.
                TableWindowHelper.ET_RefreshTable(pLayer)
                pinvalidArea.Display = m_Editor.Display
                pinvalidArea.Invalidate(-2)
            Catch ex As Exception
                Dim response = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(79746) & L_Value)
                boolSuccess = False
            Finally
                ' The document and map references are released whether or not the write succeeded.
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                pEditLayers = Nothing
                pLayer = Nothing
                pGeoData = Nothing
                pTargetSpRef = Nothing
                pFeatclass = Nothing
                pinvalidArea = Nothing
                curveforpoly = Nothing
                polycurv = Nothing
                polycurve = Nothing
            End Try
            Return boolSuccess

        End Function

    End Class
End Namespace
