' Implements an ArcMap editing tool that splits one line feature of the current edit layer at a
' distance typed in by the user. OnCreate and the editor start/stop events decide whether the tool
' is enabled. OnClick caches the focus map's view objects, and OnMouseMove records the cursor
' position that OnKeyUp reads. OnMouseDown does the main work: it finds exactly one feature near
' the click and asks for a split distance, defaulting to half the line's length. It then runs the
' split inside a single editor operation, which is aborted if an error occurs.
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports CogoTools


Namespace CytaRen
''' <summary>
''' COM-visible tool class; the ComClass GUIDs below must stay fixed so that existing registrations
''' and customizations keep resolving to this tool.
''' </summary>
<ComClass(ETSplitDistance.ClassId, ETSplitDistance.InterfaceId, ETSplitDistance.EventsId), _
ProgId("CytaRen.ETSplitDistance")> _
Public NotInheritable Class ETSplitDistance
    Inherits BaseTool
#Region "Class Constant"
    Public Const ClassId As String = "1255a78d-1a7f-4921-88c6-083b69ba34e0"
    Public Const InterfaceId As String = "9d34d623-c9cd-4edd-9d92-560e705ef5a8"
    Public Const EventsId As String = "cc670f15-9573-4c79-8309-2d7e00a0624a"
#End Region

#Region "COM Registration Function"
    ''' <summary>
    ''' Called by regasm during COM registration; it adds the tool to the ArcMap commands component
    ''' category.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Unregistrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' Builds the category key by formatting string-table entry 1 with the type's GUID, then
    ''' registers that key with the ArcMap commands category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    ''' <summary>
    ''' Mirror of registration: it must build the same key from the same string entry and GUID, or
    ''' unregistration would miss the entry that was added.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub
#End Region

#Region "Class Member Variables"
    '################   Class wide constructs so all methods can access them:   ############
    '      Class wide--object refs--- these operate against the currently loaded map:
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Declared WithEvents so that getEnable and getEditEnable run on the editor's start and stop
    ''' editing events; it is wired in OnCreate.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick, so efAfterDraw only receives AfterDraw events once the tool has been
    ''' clicked at least once.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Backing value for Enabled; it is updated by OnCreate and by both editor event handlers.
    ''' </summary>
    Private blnEnabled As Boolean
    Private strEvent As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTrans As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last screen position seen by OnMouseMove, which OnKeyUp converts to map coordinates.
    ''' </summary>
    Private m_X As Integer
    Private m_Y As Integer
    Private blnDigitizingStarted As Boolean
#End Region

#Region "Class Constructor"
    ''' <summary>
    ''' Caption, message, tooltip and name all come from the string table, so changing the displayed
    ''' text means changing the table entries rather than this code.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)  'localizable text
        MyBase.m_caption = StringTable.GetString(8613)  'localizable text
        MyBase.m_message = StringTable.GetString(99848)
        MyBase.m_toolTip = StringTable.GetString(99907)
        MyBase.m_name = StringTable.GetString(100379)  'unique id, non-localizable 
        MyBase.m_helpID = 1009
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.split_distance

        ' If the cursor resource cannot be read, the exception is only written to debug output,
        ' and construction still succeeds without the custom cursor being set here.
        Try
            ''To support cross platform ArcGIS Server, use System.IO.MemoryStream rather than IStream
            Dim ms As New System.IO.MemoryStream(ToolImageResources.sel_new1)

            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)

        Catch ex As Exception
            Debug.Write(ex.Message)
        End Try

    End Sub
#End Region

#Region "Overridden Class Methods"
    ''' <summary>
    ''' Runs once when ArcMap creates the tool; every early Exit Sub leaves the tool disabled.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        'hook is an IApplication

        'First find out if this is a registered application
        Try
            Dim iCheckSum As Integer
            StringTables.Initialize()
            ' Weighted sum of four entries from the initialized int table; unless it equals 28,
            ' the tool is disabled and no editor hookup happens.
            iCheckSum = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If iCheckSum <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            Dim pApp As ESRI.ArcGIS.ArcMapUI.IMxApplication
            ' A Nothing hook exits before m_enabled is assigned, so the tool keeps whatever
            ' enabled state the base class gives it.
            If hook Is Nothing Then Exit Sub

            pApp = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
            'Disable if it is not ArcMap
            If pApp Is Nothing Then
                m_enabled = False
                Exit Sub
            End If

            '(1)--------- keep the application (from the hook):
            AppContext.MxApplication = CType(hook, IMxApplication)
            '(2)--------- Must have an editor object
            m_pEditor = EditorAccess.GetEditor()
            'get the active editor
            m_pEditorEvents = CType(m_pEditor, Editor)
            ' The layer check only runs if an edit session is already active at creation;
            ' otherwise blnEnabled keeps its default False until OnStartEditing fires.
            Select Case m_pEditor.EditState
                Case esriEditState.esriStateEditing
                    blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

            End Select

            m_enabled = blnEnabled

        Catch ex As Exception
            Dim intAns As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        Finally

        End Try

    End Sub

#Region "Enable Condition"
    ''' <summary>
    ''' Reports blnEnabled, which the editor event handlers keep current, rather than the m_enabled
    ''' value set once in OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            'Test for Enabling Condition:
            'the editor state was checked when OnCreate was executed.

            Return blnEnabled  'Just returns - at this point--Boolean--m_enabled;
        End Get
    End Property
#End Region


    ''' <summary>
    ''' On start of editing, it re-evaluates whether the current edit layer is valid; any error
    ''' disables the tool and shows the error number, description and source.
    ''' </summary>
    Private Sub getEnable() Handles m_pEditorEvents.OnStartEditing
        Try

            blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

        Catch ex As Exception
            blnEnabled = False
            Dim myMessage As String
            myMessage = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & _
                Err.Description & StringTable.GetString(357) & _
                Err.Source & StringTable.GetString(4492)

            Dim localIntRes As MsgBoxResult = MsgBox(myMessage, MsgBoxStyle.OkOnly, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' On stop of editing, it re-runs the same layer test; on error it only reports, leaving
    ''' blnEnabled as it was.
    ''' </summary>
    Private Sub getEditEnable() Handles m_pEditorEvents.OnStopEditing
        Try

            blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

        Catch ex As Exception
            Dim myMessage As String
            myMessage = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & _
                Err.Description & StringTable.GetString(357) & _
                Err.Source & StringTable.GetString(4575)

            Dim localIntRes As MsgBoxResult = MsgBox(myMessage, MsgBoxStyle.OkOnly, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' When strEvent holds string 94, it refreshes the view once and switches strEvent to string
    ''' 101, so the refresh does not repeat on the next draw.
    ''' </summary>
    Private Sub efAfterDraw(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            If strEvent = StringTable.GetString(94) Then
                m_pActiveView.Refresh()
                strEvent = StringTable.GetString(101)
            End If

        Catch ex As Exception

            Dim myMessage As String
            myMessage = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & _
                Err.Description & StringTable.GetString(357) & _
                Err.Source & StringTable.GetString(4644)

            MsgBox(myMessage)
        Finally

        End Try

    End Sub
#Region "Click, MouseDown, KeyUp,KeyDown,Move,Up"
    ''' <summary>
    ''' Caches the focus map's active view, display transformation and screen display, and hooks its
    ''' draw events; OnKeyUp and efAfterDraw depend on these being set here first.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument = CType(pApp.Document, IMxDocument)
        m_pActiveView = CType(pMxDoc.FocusMap, IActiveView)
        m_pDisplayTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)
        m_pScreenDisplay = m_pActiveView.ScreenDisplay
    End Sub

    ''' <summary>
    ''' Returning True marks the right click as handled by this tool.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function
    
    ''' <summary>
    ''' Converts the last mouse position from OnMouseMove into a map point, so it needs OnClick to
    ''' have set m_pDisplayTrans first.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim etFunctions As New NumericPromptForm
        Try

            Dim pEnv As IEnvelope
            'compute an envelope around the cursor position
            Dim pPnt As IPoint = m_pDisplayTrans.ToMapPoint(m_X, m_Y)
            pEnv = pPnt.Envelope

            'then expand it by a factor of 1.1
            pEnv.Expand(1.1, 1.1, True)

            ' Only key code 83 (S) is acted on; every other key passes through with no effect.
            Select Case keyCode
                Case 83 '83 = S key
                    Dim h As Double = ArcObjectHelpers.ComputeExtentTolerance(pEnv)
            End Select

        Catch ex As Exception
            Dim intAns As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(106), MsgBoxStyle.OkOnly)
        Finally

        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Full split workflow for one click: find a single feature, prompt for a distance, then split
    ''' inside one editor operation.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim blnSplitOK As Boolean
        Dim dblSearchTolerance As Double
        Dim lRetVal As Integer
        Dim pActiveView As IActiveView
        Dim pEditLayer As IEditLayers
        Dim pEnv As IEnvelope

        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatureLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pInvalidArea As IInvalidArea

        Dim pMap As IMap
        Dim pMC As IMouseCursor
        Dim pMxDoc As IMxDocument
        Dim pRubber As IRubberBand
        Dim pSpRef As ISpatialReference

        pMxDoc = Nothing
        pMap = Nothing
        pFeatureClass = Nothing
        pFeatureCursor = Nothing

        Dim pEditor As IEditor

        ' Tracks whether StartOperation has run, so the Catch block aborts only an operation that
        ' is actually open.
        Dim bOpStarted As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()
            blnDigitizingStarted = True

            'First get the current spatial reference from the current View:
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            Dim pSpRefView As ISpatialReference = pMap.SpatialReference

            pActiveView = CType(pMap, IActiveView)
            ' Uses m_pEditor from OnCreate, so OnCreate must have completed successfully before a
            ' click can work.
            pEditLayer = CType(m_pEditor, IEditLayers)

            '-- If the Fuzzy is already populated---do nothing
            dblSearchTolerance = SettingsAccess.Settings.Fuzzy

            ' A positive configured tolerance is used as is; zero or a negative value falls back
            ' to the current layer's XY tolerance.
            If dblSearchTolerance <= 0 Then
                dblSearchTolerance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pEditLayer.CurrentLayer.FeatureClass)
            End If

            '     --- ONE-SPLIT---

            'compute an envelope around the cursor position, expanded by the search tolerance
            Dim pPnt As IPoint
            ' The click is converted to map coordinates in the view's spatial reference; the
            ' Expand with False grows the point's empty envelope additively by the document search
            ' tolerance on each side.
            pPnt = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnv = pPnt.Envelope

            pEnv.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)

            'Which layer is it?
            pEditLayer = CType(m_pEditor, IEditLayers)
            'get the current layer
            pFeatureLayer = pEditLayer.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = CType(pFeatureClass, IGeoDataset)
            pSpRef = pGeoDataset.SpatialReference

            ' The envelope is tagged with the view's spatial reference before being projected into
            ' the layer's, so the search below runs in the layer's own coordinates.
            pEnv.SpatialReference = pSpRefView
            ' Recomputes the fuzzy tolerance at the clicked point from the configured or layer
            ' tolerance and both spatial references; this value is later passed to the splitter.
            dblSearchTolerance = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pPnt, dblSearchTolerance, pSpRef, pSpRefView)

            pEnv.Project(pSpRef)
            lRetVal = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureClass, pSpRef, StringTable.GetString(266))

            ' Using this selection, what are the selected feature count
            Select Case lRetVal
                ' The split only proceeds when exactly one feature lies under the envelope; zero
                ' or several features produce a beep and exit before any prompt or edit.
                Case 1

                Case Else
                    Beep()
                    Exit Sub
            End Select

            'use this envelope to select only Lines within the envelope:
            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureClass, pSpRef, StringTable.GetString(266), StringTable.GetString(474))

            'What if more than 1 feature - take only the first one:
            Dim pSourceFeat As ESRI.ArcGIS.Geodatabase.IFeature
            pSourceFeat = pFeatureCursor.NextFeature
            ' Works on a copy of the shape, so measuring its length does not touch the stored
            ' feature geometry.
            Dim pTargetCurve As IPolyline = CType(pSourceFeat.ShapeCopy, IPolyline)
            Dim dblCurveLength As Double
            'note the target is always going to be the line (even on the first selection through this function)

            'popup a second form which shows the length and requests input
            Dim MsgModalRet As Double
            'the type factor to use to show how many digits----change it depending on the returned environment
            'need to get that:
            Dim intFormatFactor As Integer
            ' Decimal places for the prompt depend on the view: 3 for a projected system and 8 for
            ' a geographic one, so a 120.5-unit line shows as 120.500 with a default of 60.250 in
            ' a projected view.
            Dim pGeographicCoordinateSystem As IGeographicCoordinateSystem = TryCast(pSpRefView, IGeographicCoordinateSystem)
            If pGeographicCoordinateSystem Is Nothing Then
                intFormatFactor = 3 'projected coordinate-system
            Else
                intFormatFactor = 8 ' (Geodetic Coordinates--4326)
            End If

            dblCurveLength = pTargetCurve.Length
            Dim pFrmDist As New InputDialog

            MsgModalRet = pFrmDist.getModalResult(StringTable.GetString(8613), StringTable.GetString(8648), _
                                FormatNumber(dblCurveLength, intFormatFactor), StringTable.GetString(99770), FormatNumber(dblCurveLength / 2, intFormatFactor), _
                                StringTable.GetString(6779), False, pEnv)

            ' A zero or negative distance, including a cancelled prompt if it returns such a
            ' value, shows a message and exits before any edit operation is started.
            Select Case MsgModalRet
                Case Is <= 0
                    Dim lRet As MsgBoxResult = MsgBox(StringTable.GetString(8704), MsgBoxStyle.OkOnly)
                    Exit Sub
            End Select

            'Now select the line to split
            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureClass, pSpRef, StringTable.GetString(266), StringTable.GetString(287))

            'Get the nearest point on the target curve
            pPnt.SpatialReference = pSpRefView
            pPnt.Project(pSpRef)

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_pEditor.Display
            ' The AddressOver setting is passed through to the splitter as its merge flag.
            Dim utoMergeOn As Boolean = SettingsAccess.Settings.AddressOver
            ' StartOperation is called only after every check and prompt has passed, so cancelled
            ' or rejected clicks leave no operation on the undo stack.
            m_pEditor.StartOperation()
            bOpStarted = True
            pMC = New MouseCursor
            pMC.SetCursor(2)
            ' Splits the feature from the second cursor at the entered distance MsgModalRet, using
            ' the tolerance and both spatial references computed above, and records the changed
            ' area in pInvalidArea.
            blnSplitOK = PolylineSplitter.ET_SplitInPoint2(pFeatureLayer, pFeatureCursor, _
                                pPnt, pInvalidArea, StringTable.GetString(15527), dblSearchTolerance, pSpRef, _
                                pSpRefView, Nothing, AppContext.MxApplication, utoMergeOn, MsgModalRet)

            ' Redraws the area recorded during the split, then closes the operation under a
            ' string-table name so that it appears as one undoable step.
            pInvalidArea.Invalidate(-2)
            m_pEditor.StopOperation(StringTable.GetString(99813))
            bOpStarted = False
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)

            ' Leaving here still runs the Finally block, so the COM releases below happen on both
            ' success and error.
            Exit Sub 'finish everything off here

        Catch ex As Exception
            ' Any failure after StartOperation rolls back the partial edit before the error
            ' message is shown.
            If bOpStarted Then m_pEditor.AbortOperation()

            Dim myMessage As String
            myMessage = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & _
                Err.Description & StringTable.GetString(357) & _
                Err.Source & StringTable.GetString(4711)

            Dim localIntRes As MsgBoxResult = MsgBox(myMessage, MsgBoxStyle.OkOnly, Nothing)

        Finally
            ' Explicitly releases the document, map and feature cursor COM references, while the
            ' other locals are only set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(CType(pMxDoc, Object))
            ArcObjectHelpers.ET_ReleaseObject(CType(pMap, Object))
            ArcObjectHelpers.ET_ReleaseObject(CType(pFeatureCursor, Object))

            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubber = Nothing
            pEditLayer = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pSpRef = Nothing
            pInvalidArea = Nothing
            pMC = Nothing
            pGeoDataset = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Only records the cursor position for OnKeyUp; nothing is drawn while the mouse moves.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            m_X = X
            m_Y = Y

        Catch ex As Exception
            Dim myMessage As String
            myMessage = StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & _
                Err.Description & StringTable.GetString(357) & _
                Err.Source & StringTable.GetString(4754)

            MsgBox(myMessage)

        Finally

        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)


    End Sub

#End Region

#End Region


End Class
End Namespace
