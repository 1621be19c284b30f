' Lets an editor drag a rectangle over the current edit layer and passes the features inside it to
' PolylineOperations.ET_OffsetDouble, all in one undoable edit operation. OnCreate hooks the
' editor events and sets the starting enabled state, and the editor event handlers keep
' m_blnEnabled current, which is the value Enabled reports. OnClick caches the focus map's view,
' display transformation and screen, and subscribes to the map's draw events. OnMouseMove records
' the pointer position. OnKeyUp needs that position and the transformation cached by OnClick to
' place a prompt that edits the stored offset distance. OnMouseDown reads the distance and join
' settings, projects the rectangle into the layer's spatial reference, finds the features and runs
' the offset, aborting the edit operation if anything throws.
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
''' <summary>
''' The ComClass identifiers and the ProgId expose the tool to COM, and the registration functions
''' below add it to the command category when the assembly is registered.
''' </summary>
<ComClass(ETOffsetDouble.ClassId, ETOffsetDouble.InterfaceId, ETOffsetDouble.EventsId), ProgId("CytaRen.ETOffsetDouble")> _
Public NotInheritable Class ETOffsetDouble
    Inherits BaseTool

#Region "Class Constants"
    ''' <summary>
    ''' These three GUIDs identify the COM class, interface and events interface, so changing any of
    ''' them registers the tool as a different COM class.
    ''' </summary>
    Public Const ClassId As String = "a5d9b564-861e-4b1e-aeac-f5b679da89a1"
    Public Const InterfaceId As String = "8e1b01b3-5587-43cb-84b1-ac060ac8e3c6"
    Public Const EventsId As String = "d3b8b0b3-740f-48b1-b574-17c13bb2ca0b"
#End Region

#Region "Class Members"
    Dim m_Editor As ESRI.ArcGIS.Editor.IEditor
    ''' <summary>
    ''' Holds the same object as m_Editor, cast to the Editor class so that the WithEvents handlers
    ''' below are wired to it.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick, which also subscribes m_pActiveViewEvents_AfterDraw to the focus map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' This is the value the Enabled property returns; it stays False until a layer check succeeds.
    ''' </summary>
    Dim m_blnEnabled As Boolean
    ''' <summary>
    ''' Compared in m_pActiveViewEvents_AfterDraw to decide whether the view needs one extra
    ''' refresh.
    ''' </summary>
    Dim m_strSketchStatus As String
    Dim m_pActview As IActiveView
    Dim m_Transform As IDisplayTransformation
    Dim m_Screen As IScreenDisplay
    ''' <summary>
    ''' The last pointer position in screen pixels, written by OnMouseMove and converted to map
    ''' units in OnKeyUp.
    ''' </summary>
    Dim m_MouseX As Integer
    Dim m_MouseY As Integer
    ''' <summary>
    ''' Set to True just before the rubber band starts and back to False once tracking returns.
    ''' </summary>
    Dim m_DoSketch As Boolean
#End Region

#Region "Class Functions"
    Public Sub New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(90459)
        MyBase.m_message = StringTable.GetString(90494)
        MyBase.m_toolTip = StringTable.GetString(90638)
        MyBase.m_name = StringTable.GetString(91078)
        ' The captions are already set at this point, so if loading the bitmap or cursor fails the
        ' error is swallowed and the tool keeps its default image and cursor.
        Try
            MyBase.m_helpID = 1032
            MyBase.m_helpFile = AppContext.HelpFilePath
            MyBase.m_bitmap = ToolImageResources.offset_multi1
            ' The cursor is built from resource bytes wrapped in a memory stream.
            Dim strmCursor As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(strmCursor)
        Catch ex As Exception
        End Try

    End Sub

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is built by putting the type's GUID into a format string, and unregistration
        ' uses the same format so both act on the same key.
        Dim strRegKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(strRegKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim strRegKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(strRegKey)
    End Sub
#End Region

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' Must run before the check below reads IntTableA.
            StringTables.Initialize()

            ' If this weighted sum of table entries is not 28, the tool is disabled and the editor
            ' is never hooked.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28) Then
                MyBase.m_enabled = False
                Return
            End If

            ' With no hook the enabled state is left as it was.
            If Not hook Is Nothing Then
                Dim pMxApp As IMxApplication = TryCast(hook, IMxApplication)
                ' Editor
                If Not pMxApp Is Nothing Then
                    AppContext.MxApplication = DirectCast(hook, IMxApplication)
                    m_Editor = EditorAccess.GetEditor()
                    m_pEditorEvents = DirectCast(m_Editor, Editor)
                    ' The layer check only runs if an edit session is already open when the tool
                    ' is created; otherwise m_blnEnabled keeps its False default until
                    ' OnStartEditing fires.
                    If m_Editor.EditState = esriEditState.esriStateEditing Then
                        m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    End If
                    MyBase.m_enabled = m_blnEnabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch
            ' Any error is shown in a message box and creation simply ends.
            Dim strErrDes As String = Err.Description
            Dim Answer As MsgBoxResult = MsgBox(strErrDes, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Enabled reports m_blnEnabled, not MyBase.m_enabled. It is recomputed whenever editing starts
    ''' or the editor creates a feature.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_blnEnabled
        End Get
    End Property

    ''' <summary>
    ''' Runs when editing starts and re-checks the edit layer; if the check throws, the tool is
    ''' disabled before the error is reported.
    ''' </summary>
    Private Sub FrmETOffsetDoubleLoad() Handles m_pEditorEvents.OnStartEditing
        Try
            m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            m_blnEnabled = False
            Dim sA As String
            Dim Answer As MsgBoxResult
            sA = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492)
            Answer = MsgBox(sA)
        End Try
    End Sub

    ''' <summary>
    ''' Re-checks the edit layer each time the editor creates a feature; unlike the start-editing
    ''' handler, a failure here keeps the previous enabled value.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCreateFeature() Handles m_pEditorEvents.OnCreateFeature
        Try
            m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            Dim sA As String
            Dim Answer As MsgBoxResult
            sA = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575)
            Answer = MsgBox(sA)
        End Try
    End Sub

    'reset the sketch when the map view changes
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal pDisplay As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refresh causes another draw, so the status is changed first so that the next
            ' AfterDraw does not refresh again.
            If m_strSketchStatus = StringTable.GetString(94) Then
                m_pActview.Refresh()
                m_strSketchStatus = StringTable.GetString(101)
            End If

        Catch
            Dim sA As String
            Dim Answer As MsgBoxResult
            sA = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644)
            Answer = MsgBox(sA)
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pMxdoc As IMxDocument
        pApp = DirectCast(AppContext.MxApplication, IApplication)
        pMxdoc = DirectCast(pApp.Document, IMxDocument)
        ' The focus map is cached as the active view so that later keyboard and mouse handlers can
        ' reuse its display.
        m_pActview = DirectCast(pMxdoc.FocusMap, IActiveView)
        m_Transform = m_pActview.ScreenDisplay.DisplayTransformation 'used to convert screen coordinates to map units
        ' Assigning the WithEvents field subscribes AfterDraw to the current focus map; each click
        ' moves that subscription to whichever map has focus then.
        m_pActiveViewEvents = DirectCast(pMxdoc.FocusMap, Map)
        m_Screen = m_pActview.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim user_dist As Double
        Dim ap As New NumericPromptForm
        Try
            Dim pPoint As IPoint
            Dim pEnv As IEnvelope
            ' Turns the last pointer pixel position into a map point, then expands that point's
            ' envelope by a factor of 1.1 and passes it to the prompt.
            pPoint = m_Transform.ToMapPoint(m_MouseX, m_MouseY)
            pEnv = pPoint.Envelope
            pEnv.Expand(1.1, 1.1, True)
            Select Case keyCode
                ' Only key code 83 opens the distance prompt, and every other key is ignored.
                Case 83

                    user_dist = SettingsAccess.Settings.OffDist
                    user_dist = ap.getModalResult(StringTable.GetString(90275), CStr(user_dist), StringTable.GetString(6779), False, pEnv)
                    ' A result of zero or less leaves the stored distance unchanged; a positive
                    ' value is saved at once as the new default.
                    If user_dist > 0 Then
                        SettingsAccess.Settings.OffDist = user_dist
                        SettingsAccess.Settings.Save()
                    End If
            End Select
        Catch
            Dim Answer As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing happens on key down, because keys are handled in OnKeyUp.
    ''' </summary>
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' The user drags a rectangle, and every feature of the current edit layer that the search
    ''' finds inside it is offset by the configured distance and join type as one named edit
    ''' operation.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pEditor As IEditor
        Dim pActView As IActiveView
        Dim pEditLayer As IEditLayers
        Dim pEnvelope As IEnvelope
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim pDT As IGeoDataset
        Dim pInSpatRef As ISpatialReference
        Dim pWaitCursor As IMouseCursor
        Dim pInvalidArea As IInvalidArea
        Dim pRubberBand As IRubberBand
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pDelFCursor As IFeatureCursor = Nothing
        Dim t_pApp As NumericPromptForm = New NumericPromptForm()
        ' Records whether StartOperation has run without a matching StopOperation, so the error
        ' handler aborts only an operation that is actually open.
        Dim bOperationOpen As Boolean = False
        Try

            Dim Answer As MsgBoxResult
            pEditor = EditorAccess.GetEditor()
            Me.m_DoSketch = True
            Dim editorReady As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)
            Dim pApp As IApplication = DirectCast(AppContext.MxApplication, IApplication)
            pMxDoc = DirectCast(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            Dim pOutSpatRef As ISpatialReference = pMap.SpatialReference
            pActView = DirectCast(pMap, IActiveView)
            pEditLayer = DirectCast(pEditor, IEditLayers)

            'User sketches the selection rectangle
            pRubberBand = New RubberEnvelopeClass()
            ' TrackNew returns only after the drag is finished; if no rectangle comes back the
            ' method exits before any edit starts, and the Finally block still runs.
            pEnvelope = DirectCast(pRubberBand.TrackNew(pActView.ScreenDisplay, Nothing), IEnvelope)
            m_DoSketch = False
            If pEnvelope Is Nothing Then Exit Sub
            'Get the Layer with the Select Features
            pFeatLayer = pEditLayer.CurrentLayer
            pFeatClass = pFeatLayer.FeatureClass
            Dim dDist As Double
            Dim bParallelOffsetEach As Boolean
            dDist = SettingsAccess.Settings.OffDist
            bParallelOffsetEach = SettingsAccess.Settings.OffParEach
            ' When per-click prompting is on, the stored distance is offered as the default; for
            ' example, if it is 5 and the user enters 2.5, this offset uses 2.5 and 2.5 becomes
            ' the new stored default, while zero or a negative value cancels the click.
            If bParallelOffsetEach = True Then
                dDist = t_pApp.getModalResult(StringTable.GetString(90275), CStr(dDist), StringTable.GetString(6779), False, pEnvelope)
                If dDist <= 0 Then
                    Answer = MsgBox(StringTable.GetString(90306))
                    Exit Sub
                End If
                SettingsAccess.Settings.OffDist = dDist
                SettingsAccess.Settings.Save()
            End If
            Dim JoinType As Short
            ' The first of OffMit, OffBev and OffRound that is True decides the join code, so with
            ' OffMit False and OffBev True the code is 4; if all three are False the user is told
            ' and nothing is edited.
            If SettingsAccess.Settings.OffMit = True Then
                JoinType = 2
            ElseIf SettingsAccess.Settings.OffBev = True Then
                JoinType = 4
            ElseIf SettingsAccess.Settings.OffRound = True Then
                JoinType = 8
            Else
                Answer = MsgBox(StringTable.GetString(90377))
                Exit Sub
            End If
            pDT = DirectCast(pFeatClass, IGeoDataset)
            pInSpatRef = pDT.SpatialReference
            ' The rectangle comes back in the map's spatial reference, so it is tagged with that
            ' reference and then projected into the feature class's reference before it is used to
            ' count and search.
            pEnvelope.SpatialReference = pOutSpatRef
            pEnvelope.Project(pInSpatRef)
            Dim featurecount As Integer
            ' An empty rectangle exits here before any edit operation is opened; the count is also
            ' passed to the offset routine.
            featurecount = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatClass, pInSpatRef, StringTable.GetString(266))
            If featurecount <= 0 Then Exit Sub
            Dim pSelArea As IArea = DirectCast(pEnvelope, IArea)
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pEditor.Display
            Dim b_isshift As Boolean
            ' Only a Shift value of exactly 1 sets the flag, so any other value, including Shift
            ' combined with other modifier keys, gives False.
            If Shift = 1 Then
                b_isshift = True
            Else
                b_isshift = False
            End If
            'Get the Selected Features
            If LayerUtilities.GetGeometryTypeName(pFeatClass) = StringTable.GetString(19950) Then
                pDelFCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatClass, pInSpatRef, StringTable.GetString(266), StringTable.GetString(287))
            Else
                pDelFCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatClass, pInSpatRef, StringTable.GetString(266), StringTable.GetString(474))
            End If
            ' The operation starts only after every check that can exit early, so those exits
            ' never leave an operation open.
            pEditor.StartOperation()
            bOperationOpen = True
            pWaitCursor = New MouseCursorClass()
            pWaitCursor.SetCursor(2)
            ' The offset routine adds the areas it changes to pInvalidArea and receives both
            ' spatial references so it can convert between the layer and the map.
            Dim DiffErrorCode As Boolean = PolylineOperations.ET_OffsetDouble(pFeatClass, pDelFCursor, featurecount, JoinType, dDist, b_isshift, pInvalidArea, pInSpatRef,
                                                           pOutSpatRef, DirectCast(AppContext.MxApplication, AppRef))
            ' Redraws only the area collected during the offset, not the whole view.
            pInvalidArea.Invalidate(-2)
            ' Closes the operation under the name from the string table, so the whole batch is
            ' undone as one step.
            pEditor.StopOperation(StringTable.GetString(90426))
            bOperationOpen = False
            TableWindowHelper.ET_RefreshTable(pFeatLayer)

        Catch
            Dim sA As String
            Dim Answer As MsgBoxResult
            sA = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214)
            ' The open operation is aborted before the message box is shown, so none of the
            ' partial edits are kept.
            If bOperationOpen Then pEditor.AbortOperation()
            Answer = MsgBox(sA)
        Finally
            ' The document, map and cursor are released explicitly; the other references are only
            ' set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pDelFCursor)

            pEditor = Nothing
            pActView = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing
            pEditLayer = Nothing
            pFeatLayer = Nothing
            pFeatClass = Nothing
            pInSpatRef = Nothing
            pInvalidArea = Nothing
            pWaitCursor = Nothing
            pDT = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Only stores the position; OnKeyUp reads it later to place its prompt.
            m_MouseX = X
            m_MouseY = Y
        Catch ex As Exception
            Dim sA As String = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754)
            Dim Answer As MsgBoxResult = MsgBox(sA)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is needed here because the rectangle is tracked inside OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

#End Region
End Class
End Namespace
