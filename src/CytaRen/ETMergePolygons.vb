' Implements an ArcMap editing tool that merges polygons of the current edit layer, picked by a
' line the user drags across them. Editor start and stop events decide whether the tool is
' enabled. Clicking the tool caches the focus map's view and display transformation, and the mouse
' handlers draw a rubber-band line from press to release. On release the two end points are
' projected into the layer's spatial reference, and the merge runs only if the feature count along
' that line returns 2. The change is wrapped in one editor operation that is aborted on failure,
' and keys S and A act on a small envelope around the last mouse position.
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF
Imports CogoTools

Namespace CytaRen
''' -------------------------------------------------------------------------------
''' <summary>
''' Class module that represents custom "ET Merge Polygons" tool that does polygon merging.
''' <para>Module: ETMergePolygons.vb </para>
''' <para>Description: Class module that represents custom "ET Merge Polygons" tool that does polygon merging. 
'''  This tool's functionality is similar with functionality of Esri's editor's "Merge" tool. </para>
''' </summary>
''' -------------------------------------------------------------------------------
<ComClass(ETMergePolygons.ClassId, ETMergePolygons.InterfaceId, ETMergePolygons.EventsId), _
ProgId("CytaRen.ETMergePolygons")> _
Public NotInheritable Class ETMergePolygons
    Inherits BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "877cd1f3-7161-46ff-9a2c-c77ac5622939"
    Public Const InterfaceId As String = "13e4ab93-f40d-4aaf-ae12-196cf306e77b"
    Public Const EventsId As String = "5deb0d00-492d-4f21-aa59-41b7d7087690"
#End Region

#Region "Class factory create & unregister functions"
    ' Automatically register and unregister this class with the Map Commands Component Category when this
    ' class is registered and unregistered as a COM component.
    <ComRegisterFunction(), ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support.
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support.
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key is built from a format string in the string table, filled with the
        ' class GUID; unregistration uses the same key.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    ''' <summary>
    ''' The editor is obtained in OnCreate; it supplies the display for the feedback line and the
    ''' operation that wraps each merge.
    ''' </summary>
    Private pEditor As IEditor
    ''' <summary>
    ''' This field shadows the base field of the same name. Enabled returns this one, which stays
    ''' False until an editor start or stop event sets it.
    ''' </summary>
    Private m_enabled As Boolean               ' Da li se menja boja dugmeta/menija
    '
    Private m_pActiveView As IActiveView       ' All data viewing in ArcMap is handled by a class that implements either the IMap or IPageLayout interface (data frame or layout view)
    '
    Private m_pDisplayTransformation As IDisplayTransformation
    ''' <summary>
    ''' The rubber-band line is recreated on every mouse press and stopped on release.
    ''' </summary>
    Private m_pFeedback As INewLineFeedback  ' Line feedback
    Private m_pScreenDisplay As IScreenDisplay
    Private m_sPromena As String
    ''' <summary>
    ''' True between press and release, so mouse moves update the feedback only while dragging.
    ''' </summary>
    Private bTracking As Boolean
    ''' <summary>
    ''' Holds the last mouse position in screen pixels; it is recorded on every move and used by
    ''' OnKeyUp.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    ''' <summary>
    ''' Holds the drag start point in map coordinates, and m_pPt2 holds the end point; both are
    ''' reprojected in place on release.
    ''' </summary>
    Private m_pPt As IPoint
    Private m_pPt2 As IPoint
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick to the focus map, so that map's AfterDraw event reaches MapPaint.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map


    '------------------
    ' INITIALIZE EVENT
    '------------------
    Public Sub New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(89421)
        MyBase.m_message = StringTable.GetString(89450)
        MyBase.m_toolTip = StringTable.GetString(89450)
        MyBase.m_name = StringTable.GetString(89702)
        MyBase.m_helpID = 1038
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.merge_polygons1
        ' If the cursor resource fails to load, only a message is shown; construction continues
        ' with the base cursor.
        Try
            Dim myStream As IO.MemoryStream
            myStream = New IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(myStream)
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(5160), MsgBoxStyle.OkOnly)
        End Try

        '====================================================
    End Sub

    ' *** Overriden Functions ***
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            '================
            'Provera kljuca
            '================
            StringTables.Initialize()
            ' If this weighted sum of StringTables.IntTableA entries differs from 28, the base
            ' flag is cleared and setup stops before the editor is looked up.
            If StringTables.IntTableA(5) * 2 + StringTables.IntTableA(2) + StringTables.IntTableA(9) + StringTables.IntTableA(8) * 2 <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If
            '================
            ' Try getting the application
            '================
            If hook Is Nothing Then Exit Sub
            If TypeOf hook Is IMxApplication Then
                AppContext.MxApplication = CType(hook, IMxApplication)

                ' The editor is then also stored in the WithEvents field, which hooks Provera1 and
                ' Provera2 to its start and stop editing events.
                pEditor = EditorAccess.GetEditor()

                ' Set up interfaces & Events
                m_pEditorEvents = CType(pEditor, Editor)
                '
                MyBase.m_enabled = m_enabled               ' Da li se menja boja dugmeta/menija
            Else : MyBase.m_enabled = False
            End If
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Reports the class's own m_enabled, so the result follows the editing-event handlers rather
    ''' than the base flag set in OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    Private Sub Provera1() Handles m_pEditorEvents.OnStartEditing
        Try
            ' The tool is enabled only when LayerUtilities.IsValidEditLayer accepts the layer
            ' named by a string table entry; any error disables the tool.
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch
            m_enabled = False
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Private Sub Provera2() Handles m_pEditorEvents.OnStopEditing
        Try
            ' Runs the same check when editing stops; unlike the start handler, an error here
            ' leaves m_enabled as it was.
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)
        Catch
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OkOnly)
        End Try
    End Sub
    Private Sub MapPaint(ByVal pDisplay As IDisplay, ByVal DrawPhase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' Refreshes once when the marker matches one string table entry, then sets it to
            ' another, so the draw that this refresh triggers does not refresh again.
            If m_sPromena = StringTable.GetString(94) Then
                m_pActiveView.Refresh()
                m_sPromena = StringTable.GetString(101)
                Exit Sub
            End If
        Catch
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before the mouse and key handlers, which use the view, display transformation and
    ''' screen display cached here; without them those handlers fail into their message boxes.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxApplication As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument = CType(pMxApplication.Document, IMxDocument)
        m_pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        ' Rebinding the WithEvents field moves the AfterDraw subscription to the current focus
        ' map.
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True marks the right click as handled, so no context menu appears.
        OnContextMenu = True
    End Function


    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)  'ViewExtentInput
        Dim env As IEnvelope
        Dim testPoint As IPoint
        Dim action_modal As String
        Dim udFormShow As New ComboPromptOptionsForm
        Dim sl As Double ' širina levo

        Try
            ' Builds a small envelope around the last mouse position that OnMouseMove recorded.
            testPoint = m_pDisplayTransformation.ToMapPoint(m_X, m_Y)
            env = testPoint.Envelope
            env.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case CInt(System.Windows.Forms.Keys.S)
                    ' Pressing S computes an extent tolerance for that envelope.
                    sl = ArcObjectHelpers.ComputeExtentTolerance(env)
                Case CInt(System.Windows.Forms.Keys.A)
                    action_modal = SettingsAccess.Settings.Extend_Action
                    ' Pressing A opens a prompt with the stored Extend_Action value as the
                    ' default. An empty answer counts as cancel and leaves the setting unchanged;
                    ' any other answer is saved and persisted.
                    action_modal = udFormShow.getModalResult(StringTable.GetString(86640), StringTable.GetString(1117), action_modal, env, StringTable.GetString(86671))
                    If Len(action_modal) = 0 Then
                        Exit Sub
                    Else
                        SettingsAccess.Settings.Extend_Action = action_modal
                        SettingsAccess.Settings.Save()
                    End If
            End Select
        Catch
            Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' The position is kept even when not dragging, so key presses can use it.
            m_X = X
            m_Y = Y
            If bTracking Then
                m_pFeedback.MoveTo(m_pDisplayTransformation.ToMapPoint(X, Y))
            End If
            Exit Sub
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443), MsgBoxStyle.OkOnly)
            Exit Sub
        End Try
    End Sub


    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            bTracking = True
            ' Each press creates a fresh feedback line starting at the pressed point, and the same
            ' point is kept as the merge start in map coordinates.
            m_pFeedback = New NewLineFeedback
            m_pFeedback.Display = pEditor.Display
            m_pFeedback.Start(m_pDisplayTransformation.ToMapPoint(X, Y))
            m_pPt = m_pDisplayTransformation.ToMapPoint(X, Y)
        Catch
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711), MsgBoxStyle.OkOnly)
        Finally
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFeatureClassNext As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pCursor As IMouseCursor
        Dim pInvalidArea As IInvalidArea
        Dim pEditLayers As IEditLayers
        Dim pGeodataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference

        Dim m_pFLayer As IFeatureLayer
        Dim bGreska As Boolean
        Dim lngError As Long
        Dim lngErr As Long

        Dim bOpStarted As Boolean = False
        Try
            ' Cleared first, so mouse moves after release no longer drive the stopped feedback.
            bTracking = False
            bGreska = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)
            '=================================================
            ' Active view is the Map or PageLayout in which we are working
            '=================================================
            Dim pMxApplication As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pMxApplication.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pEditLayers = CType(pEditor, IEditLayers)
            m_pFLayer = pEditLayers.CurrentLayer
            pFeatureClassNext = m_pFLayer.FeatureClass
            pGeodataset = CType(m_pFLayer, IGeoDataset)
            pSpatialReference = pGeodataset.SpatialReference

            ' lngError marks the stage reached and is appended to the error message, so a failure
            ' report shows which step threw.
            lngError = 1
            m_pFeedback.MoveTo(m_pDisplayTransformation.ToMapPoint(X, Y))
            Dim pPolyline As IPolyline = m_pFeedback.Stop
            m_pPt2 = m_pDisplayTransformation.ToMapPoint(X, Y)
            pCursor = New MouseCursor
            pCursor.SetCursor(2)
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pEditor.Display

            lngError = 2
            ' The screen points are in the map's spatial reference; projecting them into the
            ' layer's reference keeps the query and the merge in layer coordinates.
            m_pPt.SpatialReference = pMap.SpatialReference
            m_pPt2.SpatialReference = pMap.SpatialReference
            m_pPt.Project(pSpatialReference)
            m_pPt2.Project(pSpatialReference)
            '
            lngError = 3
            '
            Dim pFeedbackLine As IPolyline = New Polyline
            pFeedbackLine.FromPoint = m_pPt
            pFeedbackLine.ToPoint = m_pPt2
            lngError = 4
            ' Only a result of 2 proceeds. Any other result shows a message and exits before an
            ' edit operation starts, so nothing needs aborting, and Finally still releases the
            ' objects.
            lngErr = LayerUtilities.ET_GetFeatureCountByGeometry(pFeedbackLine, pFeatureClassNext, pSpatialReference, StringTable.GetString(266))
            Select Case lngErr
                Case 2
                Case Else
                    Dim result As MsgBoxResult = MsgBox(StringTable.GetString(89246), MsgBoxStyle.OkOnly)
                    Exit Sub
            End Select
            lngError = 5
            pEditor.StartOperation()
            ' Set right after StartOperation, so the Catch aborts only an operation that has
            ' actually begun.
            bOpStarted = True

            lngError = 6
            ' The merge receives the layer, both projected points and the invalid area that is
            ' redrawn below.
            bGreska = PolygonBuilder.ET_MergePolygons(m_pFLayer, m_pPt, m_pPt2, pInvalidArea, CType(AppContext.MxApplication, AppRef))

            lngError = 7
            pEditor.StopOperation(StringTable.GetString(89388))
            ' Cleared after StopOperation, so an error while refreshing the table does not abort
            ' an operation that is already committed.
            bOpStarted = False
            TableWindowHelper.ET_RefreshTable(m_pFLayer)
            ' Redraws the registered area in every screen cache so the merged geometry appears.
            pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
        Catch
            If bOpStarted Then pEditor.AbortOperation()
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(86944) & lngError, MsgBoxStyle.OkOnly)
        Finally
            ' Runs on success, on failure and on the early exit alike, releasing the COM
            ' references taken in this call.
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDoc))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMap))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pFeatureCursor))
            pCursor = Nothing
            pEditLayers = Nothing
            m_pFLayer = Nothing
            pGeodataset = Nothing
            pSpatialReference = Nothing
            pFeatureClassNext = Nothing
        End Try
    End Sub

End Class
End Namespace
