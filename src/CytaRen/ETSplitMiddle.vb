' Provides an ArcMap editing tool that splits a feature of the current edit layer at the point the
' user clicks. OnCreate and the editor start and stop events decide whether the tool is enabled.
' OnClick caches the focus map's view and display transformation, which OnKeyUp needs. OnMouseDown
' does the work: it builds a search envelope around the click, checks the target, and runs the
' split inside one editor operation so it can be undone as a whole. OnMouseMove records the last
' pixel position for OnKeyUp.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
<ComClass(ETSplitMiddle.ClassId, ETSplitMiddle.InterfaceId, ETSplitMiddle.EventsId), _
ProgId("CytaRen.ETSplitMiddle")> _
Public NotInheritable Class ETSplitMiddle
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' These COM identities tie the registered class to its interface and events, so changing any
    ''' of them orphans existing registrations and toolbar customizations.
    ''' </summary>
    Public Const ClassId As String = "a0ff654d-0dee-4893-86fb-b44ffff00bd2"
    Public Const InterfaceId As String = "5ed512e0-2fb3-497f-b9bf-b90bea3483cd"
    Public Const EventsId As String = "671d0fd7-db0e-42a2-80a4-b33897937edf"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key comes from formatting string 1 of the table with the class GUID;
        ' unregistration builds the identical key so the entry can be found again.
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ' Registering under the MxCommands category is what makes ArcMap list this tool among its
        ' commands.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)

    End Sub

#End Region
    ''' <summary>
    ''' Set in OnCreate and used by OnMouseDown for the current layer, display and operation calls,
    ''' so OnMouseDown relies on OnCreate having run with an ArcMap hook.
    ''' </summary>
    Private m_editor As IEditor
    'Editor events
    Private WithEvents m_pEditorEvents As Editor
    'ActiveView events
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Shadows the base class flag. The Enabled property reads this field, and the editor event
    ''' handlers update it.
    ''' </summary>
    Private m_enabled As Boolean
    ''' <summary>
    ''' Acts as a marker string compared in AfterDraw and is not a parsed time.
    ''' </summary>
    Private m_lastDrawnTime As String
    Private m_pActiveView As IActiveView

    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_screenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pixel position from OnMouseMove; OnKeyUp converts it to map coordinates because key
    ''' events carry no position.
    ''' </summary>
    Private m_xMouseOld As Integer
    Private m_yMouseOld As Integer
    Private m_bSelect As Boolean

    Public Sub New()
        ' Every caption, tooltip and name is looked up by numeric id in the string table.
        MyBase.m_category = StringTable.GetString(71) 'Set the category

        MyBase.m_caption = StringTable.GetString(100441)
        MyBase.m_message = StringTable.GetString(100472)
        MyBase.m_toolTip = StringTable.GetString(100517)

        MyBase.m_name = StringTable.GetString(100847) 'Name of the button

        MyBase.m_helpID = 1009
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.split_middle
        ' If the cursor resource cannot be read, the exception is swallowed and the tool keeps the
        ' default cursor.
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As System.Exception
        End Try


    End Sub


    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'Enable / disable by licensing options
            StringTables.Initialize()
            ' A weighted sum of table entries must equal 28. On any other result, the base flag is
            ' cleared and the method returns before the editor or application hook is touched.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Return
            End If
            If Not hook Is Nothing Then
                'Set the hook
                If TypeOf hook Is IMxApplication Then
                    ' Storing the application globally lets OnClick and OnMouseDown reach the
                    ' document without holding the hook themselves.
                    AppContext.MxApplication = DirectCast(hook, IMxApplication)

                    'Get the editor
                    m_editor = EditorAccess.GetEditor()

                    ' Assigning the WithEvents field subscribes this tool to the editor's start
                    ' and stop editing events.
                    m_pEditorEvents = DirectCast(m_editor, Editor)

                    ' Outside an edit session the private flag keeps its default False, so the
                    ' tool starts disabled.
                    If m_editor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                        'Check services
                        m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    End If

                    ' If the editor is enabled, enable the split in point command
                    MyBase.m_enabled = m_enabled
                    Return
                Else
                    ' A hook that is not an ArcMap application disables the base flag. A Nothing
                    ' hook changes nothing.
                    MyBase.m_enabled = False
                End If
            End If
        Catch
            ' Any failure during setup is reported with the tool category as the message box
            ' title.
            Dim msg As MsgBoxResult = MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' The base flag set in OnCreate is not what ArcMap sees here; only the private field is
    ''' returned.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Enabled() As Boolean

        Get
            Return Me.m_enabled

        End Get
    End Property


    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            ' Enablement is re-evaluated against the layer check whenever editing starts. If the
            ' check fails, the catch disables the tool.
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            m_enabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
        End Try
    End Sub

    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            ' On stop, the same check runs. A failure here only shows a message and leaves the
            ' previous enabled state in place.
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            ' When the marker matches string 94, the view is refreshed once. The marker is then
            ' switched to string 101 so that the redraw caused by Refresh does not trigger another
            ' refresh.
            If m_lastDrawnTime = StringTable.GetString(94) Then
                m_pActiveView.Refresh()
                m_lastDrawnTime = StringTable.GetString(101)
            End If
        Catch
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub


#Region "Overriden Class Methods"

    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        pApp = AppContext.MxApplication
        Dim pMxDoc As IMxDocument
        pMxDoc = pApp.Document
        m_pActiveView = pMxDoc.FocusMap
        ' The cached transformation converts pixels to map units in OnKeyUp. Until OnClick runs it
        ' is Nothing, and OnKeyUp fails into its catch.
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        ' Assigning the focus map to the WithEvents field subscribes AfterDraw for that map.
        m_pActiveViewEvents = pMxDoc.FocusMap
        m_screenDisplay = m_pActiveView.ScreenDisplay

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Will be called when current mouse is in application window
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True tells ArcMap the tool handled the right-click, so the default context
        ' menu is not shown.
        Return True

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' keypressed
    ''' </summary>
    ''' <param name="keyCode"></param>
    ''' <param name="shift"></param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pForm As New NumericPromptForm
        Try
            Dim pNewPoint As IPoint
            ' Uses the position stored by OnMouseMove, since keyboard events give no coordinates.
            pNewPoint = m_pDisplayTransformation.ToMapPoint(m_xMouseOld, m_yMouseOld)
            Dim pEnvelope As IEnvelope = pNewPoint.Envelope
            ' In ratio mode (True) the envelope's width and height are multiplied by 1.1 around
            ' its centre.
            pEnvelope.Expand(1.1, 1.1, True)


            Select Case keyCode
                Case System.Windows.Forms.Keys.S
                    ' Only the S key reaches this branch; other keys fall through the Select
                    ' without action.
                    Dim dblThreshold As Double = ArcObjectHelpers.ComputeExtentTolerance(pEnvelope)

            End Select

        Catch
            Dim msg As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Description of OnMouseDown.
    ''' </summary>
    ''' <param name="Button"></param>
    ''' <param name="Shift"></param>
    ''' <param name="X"></param>
    ''' <param name="Y"></param>
    ''' -----------------------------------------------------------------------------

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pMxDoc As IMouseCursor
        Dim pMxDoc2 As IMxDocument

        Dim pEdit As IEditLayers
        Dim pEditor As IEditor
        Dim pMap As IMap
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope

        ' These are cleared up front so the Finally block can release them even when an early
        ' statement throws.
        pMxDoc2 = Nothing
        pMap = Nothing

        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference

        Dim pInvalidArea As IInvalidArea
        Dim pRubberBand As IRubberBand

        Dim bOpStarted As Boolean = False
        Try

            'Get the editor
            pEditor = EditorAccess.GetEditor()

            m_bSelect = True
            'Get the activeview and the display
            Dim pApp As IApplication
            pApp = AppContext.MxApplication
            pMxDoc2 = pApp.Document
            pMap = pMxDoc2.FocusMap
            Dim pSpatialReferenceMap As ISpatialReference = pMap.SpatialReference
            pActiveView = pMap

            pEdit = m_editor

            ' A positive fuzzy value from settings is used as is. Zero or negative falls back to
            ' the XY tolerance of the current layer's feature class.
            Dim dblFuzzy As Double = SettingsAccess.Settings.Fuzzy
            If dblFuzzy <= 0 Then
                dblFuzzy = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pEdit.CurrentLayer.FeatureClass)

            End If
            'Define the rectangle
            Dim pPnt As IPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnvelope = pPnt.Envelope
            ' False makes the expansion additive rather than a ratio. For example, a click at
            ' (100, 200) with a search tolerance of 5 gives an envelope from 95 to 105 in x and
            ' 195 to 205 in y.
            pEnvelope.Expand(pMxDoc2.SearchTolerance, pMxDoc2.SearchTolerance, False)

            pEdit = m_editor
            pFeatureLayer = pEdit.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass

            pGeoDataset = pFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference
            ' The envelope is tagged with the map's spatial reference before projecting. Without
            ' this, Project into the layer's reference would have no source system to convert
            ' from.
            pEnvelope.SpatialReference = pSpatialReferenceMap
            ' The tolerance is converted while the point is still in map coordinates, before the
            ' point itself is projected below.
            dblFuzzy = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(pPnt, dblFuzzy, pSpatialReference, pSpatialReferenceMap)
            pEnvelope.Project(pSpatialReference)
            ' The split proceeds only when this helper returns exactly 1. Any other result beeps
            ' and exits before an edit operation starts, so nothing needs to be aborted.
            Dim lSearchType As Integer = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClass, pSpatialReference, StringTable.GetString(266))
            'Check if point in or on feature extent
            If lSearchType <> 1 Then
                Beep()
                Exit Sub
            End If
            'Transform point
            pPnt.SpatialReference = pSpatialReferenceMap
            ' The point is projected into the layer's spatial reference so it matches the
            ' coordinates of the features returned by the search.
            pPnt.Project(pSpatialReference)

            ' Collects the screen areas touched by the split so they can be redrawn together
            ' afterwards.
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_editor.Display
            Dim booOverWrite As Boolean = SettingsAccess.Settings.AddressOver
            ' The flag set next lets the catch abort only an operation that was actually started.
            m_editor.StartOperation()
            bOpStarted = True
            'get features
            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClass, pSpatialReference, StringTable.GetString(266), StringTable.GetString(287))
            pMxDoc = New MouseCursor
            pMxDoc.SetCursor(2)

            ' The splitter receives the projected point, the fuzzy tolerance, both spatial
            ' references and the overwrite setting from the settings.
            PolylineSplitter.ET_SplitInPoint2(pFeatureLayer, pFeatureCursor, pPnt, pInvalidArea, StringTable.GetString(24329), dblFuzzy, pSpatialReference, pSpatialReferenceMap, Nothing, AppContext.MxApplication, booOverWrite, 0.0)

            ' Invalidating every screen cache forces the edited area to redraw on all display
            ' layers.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ' Closing the operation with a named label makes the whole split a single undo step.
            m_editor.StopOperation(StringTable.GetString(100410))
            bOpStarted = False
            ' Refreshes the layer's attribute table after the edit.
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)
        Catch
            ' On failure, an open operation is aborted so that a partial split is rolled back
            ' before the error is shown.
            If bOpStarted Then m_editor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4711))
        Finally
            ' close izz cursor
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc2)
            ' The map and document references and the feature cursor are released explicitly. The
            ' remaining locals are only set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pEditor = Nothing
            pActiveView = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing
            pEdit = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pMxDoc = Nothing
            pGeoDataset = Nothing
        End Try
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when the mouse is moved. 
    ''' </summary>
    ''' <param name="Button">Indicates the button pressed. 
    ''' 1=left button, 2=right button, 4=middle button</param>
    ''' <param name="Shift">Indicates the state of the Shift, Ctrl and Alt keys. 
    ''' 1=Shift key is pressed, 2=Ctrl key is pressed, 4=Alt key is pressed</param>
    ''' <param name="X">Mouse-pointer coordinates read in terms of pixel column (X) which is 
    ''' referenced from the left side of the display area.</param>
    ''' <param name="Y">Mouse-pointer coordinates read in terms of pixel row (Y) which is 
    ''' referenced from the top of the display area.</param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            ' Only the position is stored. No drawing or feedback happens while the mouse moves.
            m_xMouseOld = X
            m_yMouseOld = Y

        Catch ex As System.Exception
            Dim msg As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when the mouse-button is released.
    ''' </summary>
    ''' <param name="Button">Indicates the button pressed. 
    ''' 1=left button, 2=right button, 4=middle button</param>
    ''' <param name="Shift">Indicates the state of the Shift, Ctrl and Alt keys. 
    ''' 1=Shift key is pressed, 2=Ctrl key is pressed, 4=Alt key is pressed</param>
    ''' <param name="X">Mouse-pointer coordinates read in terms of pixel column (X) which is 
    ''' referenced from the left side of the display area.</param>
    ''' <param name="Y">Mouse-pointer coordinates read in terms of pixel row (Y) which is 
    ''' referenced from the top of the display area.</param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region


End Class
End Namespace
