' Implements an ArcMap editor tool that builds a Bezier curve from mouse clicks and saves it as a
' new polyline or polygon feature in the editor's current layer. OnCreate binds the tool to the
' editor and its snap environment. OnClick caches the active view, display transformation and
' layer geometry kind. OnMouseMove snaps the cursor into m_pmOp and draws the editor agent there,
' each OnMouseDown adds that snapped point to a shared curve feedback, and a double click hands
' off to DrawFeature, which densifies, projects and writes the geometry inside one edit operation.
' The S and A keys open dialogs that change the saved densify tolerances, polygon priority or
' polyline action that DrawFeature reads.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
<ComClass(ETDrawSpline.ClassId, ETDrawSpline.InterfaceId, ETDrawSpline.EventsId)> _
Public NotInheritable Class ETDrawSpline
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "136b4081-2a65-40a9-9c45-9bde903cf232"
    Public Const InterfaceId As String = "d54586f8-f0e1-41b6-83b0-55f7037b56c8"
    Public Const EventsId As String = "a5fea82a-7c17-4dea-bddb-b3667de53fb2"
#End Region

    ''' <summary>
    ''' Editor from EditorAccess; it is also used as the edit-layer source and, through m_pSnapEnv,
    ''' as the snapping environment.
    ''' </summary>
    Dim m_editor As ESRI.ArcGIS.Editor.IEditor
    ''' <summary>
    ''' Declared WithEvents so the class can receive editor events once OnCreate assigns it.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Value reported by Enabled; it is set only when a valid edit layer is found during editing.
    ''' </summary>
    Private m_bEnabled As Boolean
    ''' <summary>
    ''' Draw state read by ET_RefreshTable, which refreshes only while this equals "REFRESH" and
    ''' then switches it to "DRAW".
    ''' </summary>
    Private m_sShow As String
    Private m_pActiveView As ESRI.ArcGIS.Carto.IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last screen X and Y seen by OnMouseMove; OnKeyUp turns them back into a map point to place
    ''' its dialogs.
    ''' </summary>
    Private m_pX As Integer
    Private m_pY As Integer
    Private m_bFlash As Boolean
    ''' <summary>
    ''' Curve feedback that exists only between the first click and the end of DrawFeature; Nothing
    ''' means no curve is in progress.
    ''' </summary>
    Private m_pLineFeedback As INewBezierCurveFeedback
    ''' <summary>
    ''' Vertex from the first click, added again at the end so that polygon curves close.
    ''' </summary>
    Private m_pFirstPoint As IPoint
    Private m_pStatusBar As IStatusBar
    Private m_pEnvelope As IEnvelope
    ''' <summary>
    ''' Number of clicks in the current curve; DrawFeature creates a feature only when this is above
    ''' 2.
    ''' </summary>
    Private m_pClickCounter As Long
    Private m_pSnapEnv As ISnapEnvironment
    ''' <summary>
    ''' Latest snapped cursor position in map units; mouse clicks use this point rather than their
    ''' own X and Y.
    ''' </summary>
    Private m_pmOp As IPoint
    ''' <summary>
    ''' True once the agent has been drawn at m_pmOp, so the next move knows there is an earlier
    ''' agent to erase.
    ''' </summary>
    Private m_bInitX As Boolean
    ''' <summary>
    ''' True for polygon layers and False for polyline layers; it decides closure, priority prompts
    ''' and which add routine DrawFeature calls.
    ''' </summary>
    Private m_bPolyFeature As Boolean


    Public Sub New()

        ' Caption, message and name all share the same resource string.
        Me.m_category = msg_catalog_string
        Me.m_caption = spline_draw_cap
        Me.m_message = spline_draw_cap
        Me.m_toolTip = spline_draw_tt
        Me.m_name = spline_draw_cap
        Me.m_helpID = 1014
        Me.m_helpFile = AppContext.HelpFilePath
        Me.m_bitmap = ToolImageResources.draw_spline1
        Dim oStream As IO.MemoryStream
        ' If the cross cursor resource cannot be loaded, the error is swallowed and the tool keeps
        ' the default cursor.
        Try
            oStream = New IO.MemoryStream(ToolImageResources.CROSS02)
            m_cursor = New System.Windows.Forms.Cursor(oStream)
        Catch ex As Exception

        End Try
    End Sub

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Runs during COM registration so ArcMap lists the class among its commands.
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces produce literal braces, giving a key such as
        ' HKEY_CLASSES_ROOT\CLSID\{guid}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            StringTables.Initialize()
            ' If this sum of entries in the integer table does not come to 28, OnCreate returns
            ' early, m_bEnabled stays False and the editor is never hooked.
            Dim iSumA As Integer = (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8))
            If Not iSumA = 28 Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                ' Only an ArcMap application hook is accepted; for any other hook the tool gets no
                ' editor.
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    m_editor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)
                    ' The tool is enabled only if an edit session is already running when it is
                    ' created and the current layer passes one of the two layer checks.
                    If m_editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                        m_bEnabled = LayerUtilities.IsValidEditLayer(AUT_EDITOR_ADVANCED) Or LayerUtilities.IsValidEditLayer(AUT_EDITOR, False, False)
                    End If
                    m_pmOp = New ESRI.ArcGIS.Geometry.Point
                    ' The editor object also implements the snapping interface, so OnMouseMove can
                    ' snap through this reference.
                    m_pSnapEnv = m_editor
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            Dim retVal As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, msg_catalog_string)
        End Try
    End Sub

    Public Overrides Function Deactivate() As Boolean
        ' Returning True always lets ArcMap switch to another tool, even while a curve is in
        ' progress.
        Deactivate = True
        Exit Function
    End Function

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True marks the right click as handled, so no context menu appears while
        ' drawing.
        Return True
    End Function

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return Me.m_bEnabled
        End Get
    End Property
    ''' <summary>
    ''' Rechecks whether the tool may be enabled and sets the polygon flag from the current layer.
    ''' Polyline layers give False and polygon layers give True; any other shape type leaves the
    ''' flag as it was.
    ''' </summary>
    Private Sub ET_Get_FeatureData()
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(AUT_EDITOR_ADVANCED) Or LayerUtilities.IsValidEditLayer(AUT_EDITOR, False, False)
            If m_bEnabled Then
                Dim m_pEditor As IEditLayers = m_editor
                Dim m_pSearchFeatureClass As IFeatureClass = m_pEditor.CurrentLayer.FeatureClass
                Select Case m_pSearchFeatureClass.ShapeType
                    Case esriGeometryType.esriGeometryPolyline
                        m_bPolyFeature = False
                    Case Else
                        If m_pSearchFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then m_bPolyFeature = True
                End Select
            End If
        Catch ex As Exception
            m_bEnabled = False
            Dim nRet As MsgBoxResult = MsgBox( _
                              "Error Number: " & Err.Number & _
                              ebCrLf & "Description: " & Err.Description & _
                              ebCrLf & "Source: " & Err.Source & _
                              ebCrLf & "Function:ET_Get_FeatureData")
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same enable check and polygon-flag update as ET_Get_FeatureData, but leaves
    ''' m_bEnabled unchanged if an error occurs.
    ''' </summary>
    Private Sub ET_GetEditdblDensifyValues()
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(AUT_EDITOR_ADVANCED) Or LayerUtilities.IsValidEditLayer(AUT_EDITOR, False, False)
            If m_bEnabled Then
                Dim m_pEditor As IEditLayers = m_editor
                Dim m_pSearchFeatureClass As IFeatureClass = m_pEditor.CurrentLayer.FeatureClass()
                Select Case m_pSearchFeatureClass.ShapeType
                    Case esriGeometryType.esriGeometryPolyline
                        m_bPolyFeature = False
                    Case Else
                        If m_pSearchFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then m_bPolyFeature = True
                End Select
            End If
        Catch ex As Exception
            Dim nRet As MsgBoxResult = MsgBox("Error Number: " & Err.Number & _
                              ebCrLf & "Description: " & Err.Description & _
                              ebCrLf & "Source: " & Err.Source & _
                              ebCrLf & "Function:ET_GetEditdblDensifyValues")
        End Try
    End Sub

    Private Sub ET_RefreshTable(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase)
        Try
            ' Refreshes the whole active view once, then clears the request by moving the state to
            ' "DRAW".
            If m_sShow = "REFRESH" Then
                m_pActiveView.Refresh()
                m_sShow = "DRAW"
            End If
        Catch ex As Exception
            Dim nRet As MsgBoxResult = MsgBox("Error Number: " & Err.Number & _
                                              ebCrLf & "Description: " & Err.Description & _
                                              ebCrLf & "Source: " & Err.Source & _
                                              ebCrLf & "Function:ET_RefreshTable")
        End Try

    End Sub


    Public Overrides Sub OnClick()
        Dim ETUIApp As ESRI.ArcGIS.Framework.IApplication
        ETUIApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        Dim ETMxD As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(ETUIApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Try
            ' Caches the focus map's view, screen display and transformation; the mouse handlers
            ' use them and fail if the tool was never clicked.
            m_pActiveView = CType(ETMxD.FocusMap, ESRI.ArcGIS.Carto.IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            m_pActiveViewEvents = CType(ETMxD.FocusMap, ESRI.ArcGIS.Carto.Map)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
            'Get the Statusbar
            m_pStatusBar = ETUIApp.StatusBar
            ' Starting with zero clicks and no agent drawn keeps OnMouseMove from erasing an agent
            ' that was never drawn on this display.
            m_pClickCounter = 0
            m_bInitX = False

            Dim m_pEditor As IEditLayers = m_editor
            Dim pFeatureClass As IFeatureClass = m_pEditor.CurrentLayer.FeatureClass

            ' Any other shape type leaves m_bPolyFeature unchanged; errors here are silently
            ' ignored.
            If pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                m_bPolyFeature = False
            ElseIf pFeatureClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                m_bPolyFeature = True
            End If

        Catch
        Finally
            ArcObjectHelpers.ET_ReleaseObject(ETMxD)
        End Try
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim ETPromptForm As New ComboPromptOptionsForm
        Try
            ' Rebuilds the map point under the last cursor position and expands its envelope by a
            ' factor of 1.1; this envelope is passed to the dialogs.
            Dim tmpPoint As IPoint = m_pDisplayTransformation.ToMapPoint(m_pX, m_pY)
            Dim pEnvelope As IEnvelope = tmpPoint.Envelope
            pEnvelope.Expand(1.1, 1.1, True)
            Dim OpRet As String
            Dim sDefault As String

            Select Case keyCode
                ' Key code 83 (S) edits the two densify tolerances that DrawFeature passes to
                ' Densify.
                Case 83
                    'Densify values
                    Dim lDens1 As Double
                    Dim lDens2 As Double
                    Dim FileTmpDest As New InputDialog2
                    lDens1 = SettingsAccess.Settings.DenTol1
                    lDens2 = SettingsAccess.Settings.DenTol2
                    OpRet = FileTmpDest.getModalResult("Please input the required densify properties! ", CStr(lDens1), CStr(lDens2), "Densify :", "&Done", , , False, False, pEnvelope)
                    ' The dialog result is a delimited pair; a non-numeric first or second field
                    ' is treated as a cancel and changes no settings.
                    If Not IsNumeric(Split(OpRet, ebListDelim)(0)) Then
                        Dim retVal As MsgBoxResult = MsgBox("Function Cancelled", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    lDens1 = CDbl(Split(OpRet, ebListDelim)(0))
                    If Not IsNumeric(Split(OpRet, ebListDelim)(1)) Then
                        Dim retVal As MsgBoxResult = MsgBox("Function Cancelled", MsgBoxStyle.OkOnly)
                        Exit Sub
                    End If
                    lDens2 = CDbl(Split(OpRet, ebListDelim)(1))
                    ' The first tolerance must be above zero and the second may be zero. For
                    ' example, 5 and 0 are saved, while 0 and 1 are rejected.
                    If lDens1 <= 0.0# Or lDens2 < 0.0# Then
                        Dim retVal As MsgBoxResult = MsgBox("Invalid value for the densify properties! ", MsgBoxStyle.OkOnly)
                        Exit Sub
                    Else
                        SettingsAccess.Settings.DenTol1 = lDens1
                        SettingsAccess.Settings.DenTol2 = lDens2
                        SettingsAccess.Settings.Save()

                    End If
                ' Key code 65 (A) edits a per-layer-type setting: the priority for polygon layers
                ' or the action text for polyline layers.
                Case 65
                    If m_bPolyFeature Then
                        Dim sDefVal As Short = SettingsAccess.Settings.Priority
                        sDefault = ArcObjectHelpers.FormatPriority(sDefVal)
                        OpRet = ETPromptForm.getModalResult("Priority: (for Update From to work!) ", "Priority :", sDefault, pEnvelope, "&Done")
                        ' An empty response keeps the stored value, but the settings are still
                        ' saved afterwards.
                        If Len(OpRet) > 0 Then
                            sDefVal = ArcObjectHelpers.ParsePriority(OpRet)
                            SettingsAccess.Settings.Priority = sDefVal
                        End If
                    Else
                        sDefault = SettingsAccess.Settings.Pl_PolylineAction
                        OpRet = ETPromptForm.getModalResult("This action determines the closure of the polygon!", "Polygon Closure Action :", sDefault, pEnvelope, "&Done")
                        If Len(OpRet) > 0 Then
                            SettingsAccess.Settings.Pl_PolylineAction = OpRet
                        End If
                    End If
                    SettingsAccess.Settings.Save()

            End Select
        Catch ex As Exception
            Dim nRet As MsgBoxResult = MsgBox(Err.Description & ebCrLf)
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim m_pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim ETMxD As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Try
            Dim pPoint As IPoint
            Dim pFirstTime As IPoint

            ' Both variables point to the snapped point from the last OnMouseMove, so a click with
            ' no prior move uses the empty point created in OnCreate.
            pPoint = m_pmOp
            pFirstTime = m_pmOp

            ' The first click creates the feedback on the cached screen display and anchors the
            ' curve there; later clicks add vertices to the same curve.
            If m_pLineFeedback Is Nothing Then
                m_pLineFeedback = New NewBezierCurveFeedback
                m_pLineFeedback.Display = m_pScreenDisplay
                m_pLineFeedback.Start(pPoint)
                m_pFirstPoint = pFirstTime
                m_pClickCounter = 1
            Else
                m_pLineFeedback.AddPoint(pPoint)
                m_pClickCounter = m_pClickCounter + 1
            End If
        Catch ex As Exception
            Dim nRet As MsgBoxResult = MsgBox( _
                                "Error Number: " & Err.Number & _
                                ebCrLf & "Description: " & Err.Description & _
                                ebCrLf & "Source: " & Err.Source & _
                                ebCrLf & "Function: Sub OnMouseDown")
        Finally

        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_pX = X
            m_pY = Y
            ' The agent is drawn by inversion, so drawing it again at the old point erases it; the
            ' flag stops this on the first move, when nothing has been drawn yet.
            If m_bInitX = True Then
                m_editor.InvertAgent(m_pmOp, 0)
            End If
            m_bInitX = True
            ' The raw cursor point is converted to map units and then snapped in place, so the
            ' agent, the rubber-band curve and later clicks all use the snapped position.
            m_pmOp = m_pDisplayTransformation.ToMapPoint(X, Y)
            m_pSnapEnv.SnapPoint(m_pmOp)
            m_editor.InvertAgent(m_pmOp, 0)
            If m_pLineFeedback IsNot Nothing Then m_pLineFeedback.MoveTo(m_pmOp)

        Catch ex As Exception
            Dim nRet As MsgBoxResult = MsgBox( _
                            "Error Number: " & Err.Number & _
                            ebCrLf & "Description: " & Err.Description & _
                            ebCrLf & "Source: " & Err.Source & _
                            ebCrLf & "Function: Sub OnMouseMove")
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub


    Public Overrides Sub Refresh(ByVal hDC As Integer)
        Dim ETUIApp As ESRI.ArcGIS.Framework.IApplication
        ETUIApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        Dim ETMxD As ESRI.ArcGIS.ArcMapUI.IMxDocument = CType(ETUIApp.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
        Try
            ' Redraws the agent and the curve in progress on the device context ArcMap supplies,
            ' then re-caches the view and display in case the focus map changed.
            m_editor.InvertAgent(m_pmOp, hDC)
            If m_pLineFeedback IsNot Nothing Then m_pLineFeedback.Refresh(hDC)
            m_pActiveView = CType(ETMxD.FocusMap, ESRI.ArcGIS.Carto.IActiveView)
            m_pScreenDisplay = m_pActiveView.ScreenDisplay
        Catch ex As Exception
        Finally
            ArcObjectHelpers.ET_ReleaseObject(ETMxD)
        End Try

    End Sub

    Public Overrides Sub OnDblClick()
        ' A double click completes the curve that the preceding clicks started.
        DrawFeature()
    End Sub

    ''' <summary>
    ''' Finishes the curve in progress and writes it to the current layer: it reads the settings,
    ''' stops the feedback, densifies, projects into the layer's spatial reference, and adds the
    ''' feature inside one undoable edit operation. The feedback is cleared in Finally on every
    ''' path, so the next click always starts a new curve.
    ''' </summary>
    Private Sub DrawFeature()
        Dim bAppend As Boolean
        Dim sPl_SplineAction As String
        Dim ETMxD As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim ETMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim ETEditLayer As ESRI.ArcGIS.Editor.IEditLayers
        Dim ETDataLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim ETFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim ETDataSet As ESRI.ArcGIS.Geodatabase.IGeoDataset

        Dim ETSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim ETInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim ETBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = Nothing
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim sDescriptIon As String = spline_tr
        Dim pCurve As IPolycurve2
        Dim bOpStarted As Boolean = False
        Try
            Dim m_pMxApplication As ESRI.ArcGIS.Framework.IApplication
            Dim lDens1 As Double
            Dim lDens2 As Double

            Dim etEditor As ESRI.ArcGIS.Editor.IEditor = EditorAccess.GetEditor()
            Dim sPriority As Short
            ' Polygons need only the priority. Polylines map the stored action to an append flag
            ' and a description, and an unrecognised action leaves bAppend False with the default
            ' description.
            If m_bPolyFeature Then
                sPriority = SettingsAccess.Settings.Priority
            Else
                sPl_SplineAction = SettingsAccess.Settings.Pl_PolylineAction

                Select Case sPl_SplineAction
                    Case spline_tr
                        bAppend = True
                        sDescriptIon = spline_tr
                    Case "New"
                        bAppend = False
                        sDescriptIon = "New"
                    ' "Append" appends like the default action, but uses the description "New".
                    Case "Append"
                        bAppend = True
                        sDescriptIon = "New"
                End Select
            End If

            lDens1 = SettingsAccess.Settings.DenTol1
            lDens2 = SettingsAccess.Settings.DenTol2

            m_pMxApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            ETMxD = m_pMxApplication.Document
            ETMap = ETMxD.FocusMap
            ETEditLayer = etEditor

            ETDataLayer = ETEditLayer.CurrentLayer
            ETFeatureClass = ETDataLayer.FeatureClass
            ' The layer's XY tolerance sets the decimal places used to compare vertices below.
            Dim dblPrecision As Double = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(ETFeatureClass)
            Dim lScale As Integer = ArcObjectHelpers.GetDecimalDigits(dblPrecision)
            ETDataSet = ETDataLayer
            ETSpatialReference = ETDataSet.SpatialReference

            ' Returning here still runs Finally, so a double click without a curve in progress has
            ' no effect.
            If m_pLineFeedback Is Nothing Then Exit Sub
            ' Adding the first vertex again before Stop closes the curve for polygon layers.
            If m_bPolyFeature Then m_pLineFeedback.AddPoint(m_pFirstPoint)

            Dim pGeometry As IGeometry

            pGeometry = m_pLineFeedback.Stop()

            If Not pGeometry Is Nothing Then
                ' With two clicks or fewer the curve is discarded; Finally still clears the
                ' feedback.
                If m_pClickCounter > 2 Then

                    pCurve = pGeometry
                    Dim pPointCollection As IPointCollection = pCurve
                    ' For a three-vertex curve, each vertex is rounded to the tolerance's decimal
                    ' places, and densifying happens only if all three are still distinct. For
                    ' example, with 3 places, X values 1.0001 and 1.0004 both become 1.000, so the
                    ' count drops to 2 and Densify is skipped.
                    If pPointCollection.PointCount = 3 Then
                        Dim arr As List(Of String) = New List(Of String)()
                        Dim pPointTest As IPoint
                        Dim sPointTests As String
                        For iPntCount As Integer = 0 To pPointCollection.PointCount - 1
                            pPointTest = pPointCollection.Point(iPntCount)
                            sPointTests = FormatNumber(pPointTest.X, lScale) & ebListDelim & FormatNumber(pPointTest.Y, lScale)
                            If Not arr.Contains(sPointTests) Then
                                arr.Add(sPointTests)
                            End If
                        Next
                        If arr.Count = pPointCollection.PointCount Then pCurve.Densify(lDens1, lDens2)
                    Else
                        pCurve.Densify(lDens1, lDens2)
                    End If

                    ' The area to redraw is recorded before projection, while the curve is still
                    ' in map coordinates.
                    ETInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
                    ETInvalidArea.Add(pCurve)
                    ' The curve is first tagged with the map's spatial reference so that Project
                    ' converts it correctly into the layer's reference.
                    pCurve.SpatialReference = ETMap.SpatialReference
                    pCurve.Project(ETSpatialReference)
                    'Create the arguments for the AddPolyline Function
                    Dim pgeom As ESRI.ArcGIS.Geometry.IGeometry
                    If m_bPolyFeature Then
                        pgeom = GeometryTools.ET_MakeValidPolygon(CType(pCurve, IPolyline))
                    Else
                        pgeom = pCurve
                    End If

                    Dim GraphicType As Integer
                    Dim bOK As Boolean
                    ' bOpStarted tracks whether the operation is open, so the error handler aborts
                    ' it only in that case and never aborts an operation it did not start.
                    etEditor.StartOperation()
                    bOpStarted = True
                    If m_bPolyFeature Then
                        bOK = PolygonEditor.ET_AddPolygon(ETDataLayer, pgeom, sPriority, ETInvalidArea)
                    Else
                        Dim bWhereTo As Boolean = SettingsAccess.Settings.AddressOver
                        ' For polylines, the count of existing features that the new geometry
                        ' touches is passed to ET_AddPolyline together with the append flag and
                        ' the description.
                        GraphicType = LayerUtilities.ET_GetFeatureCountByGeometry(pgeom, ETFeatureClass, ETSpatialReference, spline_tr)
                        bOK = PolygonEditor.ET_AddPolyline(ETDataLayer, pgeom, ETInvalidArea, GraphicType, bAppend, sDescriptIon, bWhereTo, CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.AppRef))
                    End If
                    ' The operation is stopped whatever the add routines return, so the new
                    ' feature can be undone as one step named after the tool caption.
                    etEditor.StopOperation(spline_draw_cap)
                    bOpStarted = False
                    TableWindowHelper.ET_RefreshTable(ETDataLayer)

                    ' Invalidating all screen caches over the recorded area redraws the new
                    ' feature on the editor's display.
                    ETInvalidArea.Display = etEditor.Display
                    ETInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

                End If
            End If

        Catch ex As Exception
            If bOpStarted Then EditorAccess.GetEditor().AbortOperation()
            Dim nRec As MsgBoxResult = MsgBox( _
                                "Error Number: " & Err.Number & _
                                ebCrLf & "Description: " & Err.Description & _
                                ebCrLf & "Source: " & Err.Source & _
                                ebCrLf & "Function: Sub DrawFeature")
        Finally
            ArcObjectHelpers.ET_ReleaseObject(ETMxD)
            ArcObjectHelpers.ET_ReleaseObject(ETMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            ArcObjectHelpers.ET_ReleaseObject(ETBuffer)

            ETEditLayer = Nothing
            ETDataLayer = Nothing
            ETDataSet = Nothing
            ETSpatialReference = Nothing
            ETFeatureClass = Nothing
            ' Clearing the feedback ends the curve in progress whether or not a feature was
            ' written.
            m_pLineFeedback = Nothing
        End Try
    End Sub
End Class
End Namespace
