' An ArcMap editing tool for polyline layers. Dragging a rectangle over the current edit layer
' runs an intersect step and then a dangle-deletion step on the features under it, all inside one
' edit operation. Editor start and stop events decide whether the tool is enabled. OnClick caches
' the focus map's view and display objects. OnMouseMove records the pointer position that OnKeyUp
' turns into a map point. The A key prompts for the dangle tolerance and saves it to the shared
' settings that OnMouseDown reads later.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports CogoTools


Namespace CytaRen
<ComClass("f5294d2f-1fbe-4de5-b15a-24bdbe342836", "751d3ea9-1683-4150-8d84-1e588e0e6fb3", "9667b2a9-194c-42cc-af43-c084344d2d0e"), _
 ProgId("CytaRen.ETCleanDangles")> _
Public NotInheritable Class ETCleanDangles
    Inherits BaseTool

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' These GUIDs repeat the values given to the ComClass attribute above, so the COM class,
    ''' interface and events identities stay in step.
    ''' </summary>
    Public Const ClassId As String = "f5294d2f-1fbe-4de5-b15a-24bdbe342836"
    Public Const InterfaceId As String = "751d3ea9-1683-4150-8d84-1e588e0e6fb3"
    Public Const EventsId As String = "9667b2a9-194c-42cc-af43-c084344d2d0e"
    <ComRegisterFunction(), ComVisibleAttribute(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisibleAttribute(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key comes from the format string in StringTable entry 1, with the class
        ' GUID filled in. Unregistration builds the same key, so the two stay symmetric.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' The editor is captured in OnCreate. The same object is also held through m_pEditorEvents so
    ''' that the start and stop editing handlers receive its events.
    ''' </summary>
    Private m_Editor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' This is assigned in OnClick. Through WithEvents, that assignment connects the AfterDraw
    ''' handler to the current focus map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' The value that the Enabled property reports. It starts False and is changed only by the
    ''' editor start and stop handlers.
    ''' </summary>
    Private m_enabled As Boolean
    Private m_AddPart As String
    Private myActiveView As IActiveView
    Private MyDisplayTransformation As IDisplayTransformation
    Private My_Screen_Display As IScreenDisplay
    ''' <summary>
    ''' The last pointer position in screen pixels, written by OnMouseMove and read by OnKeyUp.
    ''' </summary>
    Private X_Event_Coordinate As Integer
    Private Y_Event_Coordinate As Integer
    Private b_Moved_Correctly As Boolean

    Public Sub New()

        ' Default properties for the tool
        MyBase.m_category = StringTable.GetString(71) ' localizable text 
        ' Caption, message, tooltip and name all come from the localized string table by numeric
        ' key.
        MyBase.m_caption = StringTable.GetString(76353)  'localizable text
        MyBase.m_message = StringTable.GetString(76372)                                             'localizable text 
        MyBase.m_toolTip = StringTable.GetString(76556)                                             'localizable text 
        MyBase.m_name = StringTable.GetString(76886)                                                'unique id, non-localizable (e.g. "MyCategory_MyTool")
        MyBase.m_helpID = 1005
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.CleanDangles1
        Try
            ' The tool cursor is built from embedded resource bytes. If that fails, the exception
            ' is swallowed and the default cursor remains.
            Dim myStream As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(myStream)
        Catch ex As Exception
        End Try
    End Sub

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    ''' <remarks></remarks>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' A weighted sum of IntTableA entries must equal 28, or the tool is left disabled and
            ' the rest of the setup is skipped.
            Dim i_Error_Check As Integer = (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8))
            If i_Error_Check <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' When hook is Nothing, setup ends silently. The editor is then never attached, so no
            ' editing events will arrive.
            If hook Is Nothing Then Exit Sub

            Dim pMxApplication As ESRI.ArcGIS.ArcMapUI.IMxApplication = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

            'Disable if it is not ArcMap
            If pMxApplication Is Nothing Then
                MyBase.m_enabled = False
                Return
            End If
            ' The application is stored globally because OnClick and OnMouseDown later read the
            ' document from AppContext, not from the hook.
            AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
            m_Editor = EditorAccess.GetEditor()
            ' Casting to the Editor class, not the interface, is what lets the WithEvents field
            ' raise OnStartEditing and OnStopEditing here.
            m_pEditorEvents = CType(m_Editor, ESRI.ArcGIS.Editor.Editor)
            ' This copies the private flag into the base class field. At this point the flag is
            ' still False until an editing event updates it.
            MyBase.m_enabled = m_enabled
        Catch ex As Exception
            Dim MyStr As MsgBoxResult
            MyStr = MsgBox(Err.Description, , StringTable.GetString(71))
            Exit Sub
        End Try


    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' This reports the private flag, not MyBase.m_enabled, so only the editor start and
            ' stop handlers control availability.
            Return m_enabled
        End Get
    End Property
    Private Sub m_EditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try

            ' Enabled is recomputed from whether the edit layer passes the check named by
            ' StringTable entry 3024. Any exception disables the tool and shows the error details.
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

        Catch
            m_enabled = False
            Dim MyStr As MsgBoxResult
            MyStr = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), , Nothing)
            Exit Sub
        End Try

    End Sub
    Private Sub m_EditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            ' Stopping an edit session runs the same layer check as starting one, and it also
            ' disables the tool on error.
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            m_enabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), , Nothing)
            Exit Sub
        End Try

    End Sub
    Private Sub m_MapEvents_AfterDraw(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            ' The refresh runs only when m_AddPart holds the table entry 94 value. m_AddPart is
            ' switched to entry 101 straight afterwards, which changes what the next AfterDraw
            ' sees.
            If m_AddPart = StringTable.GetString(94) Then
                myActiveView.Refresh()
                m_AddPart = StringTable.GetString(101)
            End If

        Catch
            Dim MyStr As MsgBoxResult
            MyStr = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), , Nothing)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' The cached view, display transformation and screen display all come from the focus map at
    ''' the moment the tool is activated. If the user changes the focus map later, these references
    ''' go stale until the next click.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pDoc As IMxDocument
        Dim CurrentApp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
        pDoc = CurrentApp.Document
        myActiveView = pDoc.FocusMap
        MyDisplayTransformation = myActiveView.ScreenDisplay.DisplayTransformation
        ' Each reassignment detaches the AfterDraw handler from the previous map and attaches it
        ' to the current one.
        m_pActiveViewEvents = pDoc.FocusMap
        My_Screen_Display = myActiveView.ScreenDisplay
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)


        Dim MyObjectPairsFunctionsClass As New NumericPromptForm
        Dim i_Edit_Type_Selection As Integer
        Dim sWhereClause As String = String.Empty
        Dim pEnv As IEnvelope
        Try

            ' This relies on OnClick having set MyDisplayTransformation and on OnMouseMove having
            ' stored the pointer. Without them the call throws and the Catch shows the message.
            Dim pPtNow As IPoint = MyDisplayTransformation.ToMapPoint(X_Event_Coordinate, Y_Event_Coordinate)
            pEnv = pPtNow.Envelope
            ' The point's envelope is scaled by a ratio of 1.1 about its centre and passed to the
            ' prompt dialog.
            pEnv.Expand(1.1, 1.1, True)
            Select Case keyCode
                Case Asc("S")
                    Dim dNumberOfFeatures As Double
                    dNumberOfFeatures = ArcObjectHelpers.ComputeExtentTolerance(pEnv)


                Case Asc("A")
                    Dim dDangleTolerance As Double

                    dDangleTolerance = SettingsAccess.Settings.DangleTol
                    ' The current setting is offered as the default text. The returned value is
                    ' converted to Double, and a non-numeric reply raises an error that the Catch
                    ' reports.
                    dDangleTolerance = MyObjectPairsFunctionsClass.getModalResult(StringTable.GetString(76261), CType(dDangleTolerance, String), StringTable.GetString(6779), False, pEnv)
                    ' Negative tolerances are clamped. For example, an entry of -3 is stored as 0.
                    If dDangleTolerance < 0 Then
                        dDangleTolerance = 0
                    End If

                    ' Saving right away means the next OnMouseDown, which reads DangleTol from the
                    ' settings, uses the new value.
                    SettingsAccess.Settings.DangleTol = dDangleTolerance
                    SettingsAccess.Settings.Save()


                Case Else

            End Select
        Catch
            MsgBox(Err.Description + StringTable.GetString(106))
            Exit Sub
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)


    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim pRubberEnv As IRubberBand
        Dim pEditor As IEditor
        Dim pActiveView As IActiveView
        Dim pEditLayers As IEditLayers
        Dim pGeometry As IEnvelope
        Dim pFLayer As IFeatureLayer
        Dim pFC As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim MyTempCursor As IMouseCursor
        Dim bOperationOpen As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()
            b_Moved_Correctly = True
            Dim bStartedEditing As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            Dim CurrentApp As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication
            pDoc = CurrentApp.Document
            pMap = pDoc.FocusMap
            pActiveView = pMap
            pEditLayers = pEditor
            pRubberEnv = New RubberEnvelope
            ' TrackNew blocks while the user drags. A rectangle comes back in the map's spatial
            ' reference, and when no envelope is returned the handler exits before anything is
            ' changed.
            pGeometry = pRubberEnv.TrackNew(pActiveView.ScreenDisplay, Nothing)
            b_Moved_Correctly = False
            If pGeometry Is Nothing Then Exit Sub

            pFLayer = pEditLayers.CurrentLayer
            pFC = pFLayer.FeatureClass
            Dim m_fuzzy As Double
            m_fuzzy = SettingsAccess.Settings.Fuzzy
            ' A zero or negative fuzzy setting falls back to the feature class's XY tolerance.
            If m_fuzzy <= 0 Then
                m_fuzzy = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFC)
            End If
            pGeoDataset = pFC
            pSpatialRef = pGeoDataset.SpatialReference
            pGeometry.SpatialReference = pMap.SpatialReference
            ' The envelope is first labelled with the map's spatial reference and then projected
            ' into the feature class's spatial reference, so the search and count run in data
            ' coordinates.
            pGeometry.Project(pSpatialRef)

            Dim i_Selected_Check As Integer
            i_Selected_Check = LayerUtilities.ET_GetFeatureCountByGeometry(pGeometry, pFC, pSpatialRef, StringTable.GetString(266))
            ' When no features fall inside the rectangle, the handler exits before any edit
            ' operation is opened. The Finally block still releases the COM objects.
            If i_Selected_Check <= 0 Then
                Exit Sub
            End If

            Dim pArea As IArea = pGeometry
            ' The fuzzy tolerance is adjusted at the rectangle's centroid using both the data and
            ' map spatial references.
            m_fuzzy = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pArea.Centroid, m_fuzzy, pSpatialRef, pMap.SpatialReference)

            pInvalidArea = New InvalidArea
            ' The invalid area is tied to the editor's display. The intersect step passes it
            ' along, and it is redrawn once the dangles are deleted.
            pInvalidArea.Display = pEditor.Display

            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pGeometry, pFC, pSpatialRef, StringTable.GetString(266), StringTable.GetString(474))

            MyTempCursor = New MouseCursor
            ' The mouse cursor is switched before the edit work begins.
            MyTempCursor.SetCursor(2)

            pEditor.StartOperation()
            ' This flag tracks whether an operation is open, so the Catch aborts only when
            ' StartOperation has succeeded and StopOperation has not yet run.
            bOperationOpen = True
            Dim bTest As Boolean = SettingsAccess.Settings.AddressOver
            Dim bResult As Boolean

            bResult = PolylineOperations.ET_SelectAndIntersect2(pFLayer, pFeatureCursor, i_Selected_Check, pInvalidArea, m_fuzzy, bTest)

            ' When the intersect step reports False, the operation is stopped rather than aborted.
            ' Whatever it changed is kept, and dangle deletion is skipped.
            If bResult = False Then
                pEditor.StopOperation(StringTable.GetString(76298))
                bOperationOpen = False
                TableWindowHelper.ET_RefreshTable(pFLayer)
                Exit Sub
            End If

            Dim dDangleTolerance As Double
            dDangleTolerance = SettingsAccess.Settings.DangleTol
            ' Dangle deletion works within the same projected rectangle and uses the saved
            ' DangleTol, which the A key sets.
            bResult = PolylineOperations.ET_DeleteSelectedDangles(pFC, pSpatialRef, pGeometry, dDangleTolerance, AppContext.MxApplication)
            ' A value of -2 invalidates all screen caches, so the whole affected area is redrawn
            ' before the operation closes.
            pInvalidArea.Invalidate(-2)
            pEditor.StopOperation(StringTable.GetString(76298))
            bOperationOpen = False
            TableWindowHelper.ET_RefreshTable(pFLayer)

            Exit Sub
        Catch
            Dim MyStr As MsgBoxResult
            ' Aborting rolls back both the intersect and the deletion steps as one unit.
            If bOperationOpen Then pEditor.AbortOperation()
            MyStr = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711), , Nothing)
            Exit Sub
        Finally
            ' The document, map and cursor are released explicitly as COM objects. The other
            ' locals are only set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pEditor = Nothing
            pActiveView = Nothing
            pGeometry = Nothing
            pRubberEnv = Nothing
            pEditLayers = Nothing
            pFLayer = Nothing
            pFC = Nothing
            pSpatialRef = Nothing
            pInvalidArea = Nothing
            MyTempCursor = Nothing
            pGeoDataset = Nothing
        End Try

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' The coordinates are only stored here. OnKeyUp converts them to map units when a key
            ' is released.
            X_Event_Coordinate = X
            Y_Event_Coordinate = Y

        Catch ex As Exception
            Dim MyStr As MsgBoxResult
            MyStr = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754), , Nothing)
            Exit Sub
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region
End Class

End Namespace
