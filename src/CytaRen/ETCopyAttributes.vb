' A map tool that copies attribute values between two feature layers picked in a shared attribute
' editor form. Selecting the tool caches the focus map's view, display transformation and status
' bar, and opens the form if it does not exist yet. Each mouse down then shows the form and finds
' the source and target layers by the names in the form's two combo boxes. A left click pastes the
' grid's checked field values onto the target features under the cursor; any other button fills
' the grid's value column from the first source feature there. Editor events keep the target combo
' box in step with the editor's current layer, and Enabled rescans the focus map on every query.
' AppContext.ModuleHost is shared state, created by whichever of OnClick or ShowAttributeForm runs
' first.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Carto

Imports System.Runtime.InteropServices

Imports CogoTools

Namespace CytaRen
''' <summary>
''' The three GUID constants below feed the ComClass attribute, so the tool is exposed to COM under
''' fixed identities, and ProgId gives it its registered name.
''' </summary>
<ComClass(ETCopyAttributes.ClassId, ETCopyAttributes.InterfaceId, ETCopyAttributes.EventsId), ProgId("CytaRen.ETCopyAttributes")> _
Public NotInheritable Class ETCopyAttributes
    Inherits BaseTool

    '#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Called during COM registration; it passes the type on to the category helper so the host
        ' lists the tool among its commands.
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' Mirror of RegisterFunction, called when the assembly is unregistered from COM.
    ''' </summary>
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is built by formatting a string-table template with the class GUID, so
        ' registration and unregistration produce the same key for the same type.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub
    '#End Region

    Public Const ClassId As String = "a6a64f44-ebe8-40fb-8ce5-f6873a9ace2a"
    Public Const InterfaceId As String = "27c4cde5-962a-4390-8cbb-5e19322a9227"
    Public Const EventsId As String = "4a184e2e-293d-43ad-8f18-47400bbb3310"

    Private pEditor1 As IEditor
    ''' <summary>
    ''' Declared WithEvents so the editor's current-layer, selection and start/stop editing events
    ''' reach the handlers below; it is assigned in OnCreate.
    ''' </summary>
    WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Assigned in OnClick from the focus map, so AfterDraw is handled for whichever map was in
    ''' focus when the tool was last selected.
    ''' </summary>
    WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Cached answer of the Enabled property; checkFeatureLayer4Attribute recomputes it on every
    ''' query.
    ''' </summary>
    Private m_enableState As Boolean

    ''' <summary>
    ''' Compared in AfterDraw against one string-table entry and switched to another entry after a
    ''' refresh.
    ''' </summary>
    Private m_EventName As String
    Private m_pActiveView As IActiveView
    Private m_pDisplayTransformation As IDisplayTransformation
    Private m_screenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last mouse position in screen pixels, written by OnMouseMove and read by OnKeyUp.
    ''' </summary>
    Private m_XP As Integer
    Private m_YP As Integer

    Private m_PasteLayerSR As Boolean
    Private m_pMouseStartMapPt As IPoint
    Private m_pBar As IStatusBar
    Private m_pSelectEnvelope As IEnvelope
    Private m_FeatureLayerID As Long
    Private m_inProgress As Boolean

    ''' <summary>
    ''' Captions, category, name and tooltip come from the string table. The cursor is loaded from
    ''' an embedded resource stream; if that fails, the exception is swallowed and m_cursor stays
    ''' unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(517)
        m_message = StringTable.GetString(517)
        m_toolTip = StringTable.GetString(588)
        m_name = StringTable.GetString(1052)
        m_helpID = 1039
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.drop_att

        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs once when the host creates the tool. It records the application, checks the string
    ''' tables, subscribes to the editor's events and, if an edit session is already running, asks
    ''' whether the edit layer is valid. Any exception is shown in a message box rather than passed
    ''' on to the host.
    ''' </summary>
    Overrides Sub OnCreate(ByVal hook As Object)
        Try

            Dim currentEditState As Integer
            Dim iCount As Integer

            'Get the ArcMap application 
            If Not hook Is Nothing Then

                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                End If

            End If

            ' The tables must be initialized before the IntTableA sum below reads them.
            StringTables.Initialize()

            ' This is a weighted sum of four table entries. Any total other than 28 disables the
            ' tool and exits before the editor is hooked up, so no editor events are handled in
            ' that case.
            iCount = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If iCount <> 28 Then
                m_enabled = False
                m_enableState = False
                Exit Sub
            End If

            If Not hook Is Nothing Then

                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    ' Get the editor
                    pEditor1 = EditorAccess.GetEditor()
                    ' Storing the editor in the WithEvents field, cast to the Editor coclass, is
                    ' what subscribes the handlers below.
                    m_pEditorEvents = CType(pEditor1, Editor)
                    currentEditState = pEditor1.EditState
                    'Is the edit state in an edit session
                    If currentEditState = 1 Then
                        ' This runs only when the edit state equals 1, the editing value of
                        ' esriEditState. Otherwise m_enableState stays at its default until
                        ' Enabled recomputes it.
                        m_enableState = LayerUtilities.IsValidEditLayer(StringTable.GetString(64))
                    End If
                Else
                    ' A hook that is not the ArcMap application leaves the tool disabled.
                    m_enabled = False
                End If
            End If
        Catch ex As System.Exception
            Dim response As Microsoft.VisualBasic.MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub
    Public Overrides Function Deactivate() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returning True reports the right-click as handled, so the host shows no context menu. The
    ''' right button is then left free for the display-values branch of OnMouseDown.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean

        Return True
    End Function
    ''' <summary>
    ''' The map is rescanned each time the host polls this property, so the result follows layers as
    ''' they are added or removed.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            checkFeatureLayer4Attribute()
            Return m_enableState
        End Get

    End Property
    ''' <summary>
    ''' While editing, the target combo box is locked and set to the name of the editor's current
    ''' layer, so pastes go to the layer being edited. Errors are swallowed so that a missing form
    ''' never breaks the editor event.
    ''' </summary>
    Private Sub m_pEditorEvents_OnCurrentLayerChanged() Handles m_pEditorEvents.OnCurrentLayerChanged
        Try
            Dim pEdit As IEditor = EditorAccess.GetEditor()
            If pEdit.EditState = esriEditState.esriStateEditing Then
                Dim pEditLayers As IEditLayers = CType(pEdit, IEditLayers)
                If pEditLayers.CurrentLayer Is Nothing Then Exit Sub
                Dim m_strlayer As String = pEditLayers.CurrentLayer.Name
                If Not AppContext.ModuleHost Is Nothing Then
                    AppContext.ModuleHost._cmbTarget.Enabled = False
                    AppContext.ModuleHost._cmbTarget.Text = m_strlayer
                End If
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Does the same sync as the current-layer handler but without checking the edit state.
    ''' </summary>
    Private Sub m_pEditorEvents_OnSelectionChanged() Handles m_pEditorEvents.OnSelectionChanged
        Try
            Dim pEdit As IEditor = EditorAccess.GetEditor()
            Dim pEditLayers As IEditLayers = CType(pEdit, IEditLayers)
            If pEditLayers.CurrentLayer Is Nothing Then Exit Sub
            Dim m_strlayer As String = pEditLayers.CurrentLayer.Name
            If Not AppContext.ModuleHost Is Nothing Then
                AppContext.ModuleHost._cmbTarget.Enabled = False
                AppContext.ModuleHost._cmbTarget.Text = m_strlayer
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Bound to both start and stop editing. Clearing and unlocking the target box lets the user
    ''' choose a target freely until a layer event locks it again, and the form switches to its
    ''' second tab.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnStopEditing
        Try
            If Not AppContext.ModuleHost Is Nothing Then
                AppContext.ModuleHost._cmbTarget.Text = String.Empty
                AppContext.ModuleHost._cmbTarget.Enabled = True
                AppContext.ModuleHost.TabControl1.SelectedIndex = 1
            End If
        Catch
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If Me.m_EventName = StringTable.GetString(94) Then
                Me.m_pActiveView.Refresh()
                ' Changing the name after the refresh means the next AfterDraw, including one
                ' raised by this refresh, no longer matches, so the view is refreshed only once.
                Me.m_EventName = StringTable.GetString(101)
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the tool is selected. It caches the active view, display transformation, screen
    ''' display and status bar that the mouse and key handlers read later.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxApp As IApplication
        Dim pMxDoc As IMxDocument
        pMxApp = CType(AppContext.MxApplication, IApplication)
        pMxDoc = CType(pMxApp.Document, IMxDocument)

        Try

            ' Get focus map and pDisplayTransform
            m_pActiveView = CType(pMxDoc.FocusMap, IActiveView)
            m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
            ' Assigning the map to the WithEvents field rewires AfterDraw to the current focus
            ' map; selecting the tool again after a map change retargets it.
            m_pActiveViewEvents = CType(pMxDoc.FocusMap, Map)

            m_screenDisplay = m_pActiveView.ScreenDisplay

            m_pBar = pMxApp.StatusBar

            ' Reset FeatureLayerID, so start edits once mouse button down
            m_FeatureLayerID = 0

            m_inProgress = False

            ' create new instance of form
            If AppContext.ModuleHost Is Nothing Then
                ' The form is created only here or in ShowAttributeForm. An existing form is left
                ' as it is, even if hidden.
                AppContext.ModuleHost = New AttributeEditorForm()
                With AppContext.ModuleHost
                    .Display = AppContext.MxApplication.Display
                    .ActiveDocument = pMxDoc
                    .Show()
                End With
            End If

        Catch
        Finally
            ' The document reference is released in Finally whether or not the setup above failed.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pFilterClass As New ComboPromptOptionsForm
        Try
            Dim pEnv As IEnvelope
            Dim pPt As IPoint = m_pDisplayTransformation.ToMapPoint(m_XP, m_YP)
            pEnv = pPt.Envelope
            pEnv.Expand(1.1, 1.1, True)
        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(106))

        End Try
    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    ''' <summary>
    ''' This is the main action. The click becomes a map point, the form is shown, a search envelope
    ''' is built from the document's search tolerance, and both layers are looked up by name; a
    ''' missing layer stops with a message. bOpStarted records whether an edit operation is open, so
    ''' the Catch can abort it.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pTargetCursor As IFeatureCursor
        Dim pMap As IMap
        Dim pMxDoc As IMxDocument = Nothing
        pTargetCursor = Nothing
        pMap = Nothing
        Dim bOpStarted As Boolean = False
        Try
            Dim bAttributesCopied As Boolean
            Dim dTol As Double
            Dim pActiveView As IActiveView
            Dim pApp As IApplication
            Dim pEnv As IEnvelope
            Dim pSourceFeatureClass As IFeatureClass
            Dim pSourceLayer As IFeatureLayer
            Dim pSourceGeoDataset As IGeoDataset
            Dim pSourceSR As ISpatialReference, pSR As ISpatialReference

            Dim pPt As IPoint = m_screenDisplay.DisplayTransformation.ToMapPoint(X, Y)

            ' Called before the layer lookup so the form exists and its combo boxes can be read
            ' just below.
            ShowAttributeForm(pPt)

            pApp = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)

            'set the search tolerance
            dTol = pMxDoc.SearchTolerance

            'Create new Envelope
            pEnv = pPt.Envelope

            ' With asRatio False the expansion is additive on each side, turning the zero-size
            ' point envelope into a square. For example, a tolerance of 3 around (100, 200) gives
            ' x 97 to 103 and y 197 to 203.
            pEnv.Expand(dTol, dTol, False)

            pMap = pMxDoc.FocusMap

            pActiveView = CType(pMap, IActiveView)

            'Set the coordinate system the same as the data frames.
            pSR = pMap.SpatialReference

            Dim pTargetFeatureClass As IFeatureClass
            Dim pTargetLayer As IFeatureLayer
            Dim pTargetGeoDataset As IGeoDataset
            Dim pTargetSR As ISpatialReference
            Dim bDataChanged As Boolean
            Dim iReturn As Integer
            Dim pNameValues As Dictionary(Of String, String)
            Dim pEditor As IEditor
            Dim pInvalidArea As IInvalidArea
            Dim pEditLayers As IEditLayers

            ' retrieve source layer
            Dim pCombobox1 As System.Windows.Forms.ComboBox = AppContext.ModuleHost._cmbSource
            Dim strLayer As String = pCombobox1.Text
            pSourceLayer = LayerUtilities.GetFeatureLayerByName(strLayer)
            pCombobox1.Text = strLayer
            If pSourceLayer Is Nothing Then
                Dim resp As MsgBoxResult = MsgBox(StringTable.GetString(121))
                Exit Sub
            End If
            pSourceFeatureClass = pSourceLayer.FeatureClass
            pSourceGeoDataset = CType(pSourceLayer, IGeoDataset)
            pSourceSR = pSourceGeoDataset.SpatialReference

            ' retrieve target layer
            Dim pCombobox2 As System.Windows.Forms.ComboBox = AppContext.ModuleHost._cmbTarget
            strLayer = pCombobox2.Text
            pTargetLayer = LayerUtilities.GetFeatureLayerByName(strLayer)
            pCombobox2.Text = strLayer

            If pTargetLayer Is Nothing Then
                Dim resp As MsgBoxResult = MsgBox(StringTable.GetString(166))
                Exit Sub
            End If
            pTargetFeatureClass = pTargetLayer.FeatureClass
            pTargetGeoDataset = CType(pTargetLayer, IGeoDataset)
            pTargetSR = pTargetGeoDataset.SpatialReference

            ' Do the attribute copy. Start by checking if it is a right click
            Select Case Button
                Case 1 ' left click

                    pNameValues = GetCheckedFieldValues()

                    ' GetCheckedFieldValues returns Nothing only when reading the grid threw; an
                    ' empty dictionary still goes on to the search.
                    If pNameValues Is Nothing Then
                        Dim resp As MsgBoxResult = MsgBox(StringTable.GetString(211))
                        Exit Sub
                    End If

                    ' set the spatial reference of the envelope
                    pEnv.SpatialReference = pSR
                    ' reproject the envelope to the spatial reference of the source layer
                    pEnv.Project(pSourceSR)
                    ' Counting first lets a click on empty space end with a beep before any
                    ' cursor, invalid area or edit operation is created.
                    iReturn = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pTargetFeatureClass, pTargetSR, StringTable.GetString(266))

                    If iReturn = 0 Then
                        ' No features found
                        Beep()
                        Exit Sub
                    End If

                    ' Create cursor of the target features in the envelope
                    pTargetCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pTargetFeatureClass, pTargetSR, StringTable.GetString(266), StringTable.GetString(287))

                    pEditor = EditorAccess.GetEditor()
                    pInvalidArea = New InvalidAreaClass()
                    pInvalidArea.Display = pActiveView.ScreenDisplay

                    ' Edits are marked for writing only when a session is active and the target
                    ' layer is editable in it. Otherwise bDataChanged stays False and is passed to
                    ' ET_PasteAttributes that way.
                    If pEditor.EditState = esriEditState.esriStateEditing Then
                        pEditLayers = CType(pEditor, IEditLayers)

                        If pEditLayers.IsEditable(pTargetLayer) = True Then
                            bDataChanged = True
                        Else
                            bDataChanged = False
                        End If

                    Else
                        bDataChanged = False
                    End If

                    If bDataChanged = True Then
                        ' Wrapping the paste in one operation makes it a single undoable step, and
                        ' bOpStarted lets the Catch abort it if the paste throws.
                        pEditor.StartOperation()
                        bOpStarted = True
                    End If

                    bAttributesCopied = AttributeUtilities.ET_PasteAttributes(pTargetLayer, pTargetCursor, pInvalidArea, pNameValues, bDataChanged, CType(AppContext.MxApplication, AppRef))

                    If bDataChanged = True Then
                        pEditor.StopOperation(StringTable.GetString(300))
                        ' Cleared right after StopOperation so that a failure in the table refresh
                        ' does not try to abort a closed operation.
                        bOpStarted = False
                        TableWindowHelper.ET_RefreshTable(pTargetLayer)
                    End If
                    ' The area collected during the paste is redrawn across all screen caches,
                    ' whether or not any edits were written.
                    pInvalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

                ' Any button other than the left one only reads source values into the grid;
                ' nothing is edited.
                Case Else
                    ' display the attributes of the source feature
                    DisplaySourceValues(pEnv, pSourceFeatureClass, pSourceSR, pTargetFeatureClass)

            End Select

        Catch ex As Exception
            ' Aborting keeps a failed paste from leaving an edit operation open in the editor.
            If bOpStarted Then EditorAccess.GetEditor().AbortOperation()
            Dim resp As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(368))
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pTargetCursor)
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            m_XP = X
            m_YP = Y
        Catch ex As System.Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(443))
        End Try
    End Sub
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub
    Public Overrides Sub Refresh(ByVal hDC As Integer)

    End Sub
    Public Overrides Sub OnDblClick()

    End Sub
    ''' <summary>
    ''' Creates the shared form on first use, or shows it again if hidden, passing the document,
    ''' display and click point. An already visible form is left untouched, so its ClickPoint is not
    ''' updated.
    ''' </summary>
    Private Sub ShowAttributeForm(ByVal pClickPt As IPoint)
        Dim bVisible As Boolean
        Dim pAppRef As IApplication
        Dim pMxDoc As IMxDocument

        pAppRef = CType(AppContext.MxApplication, IApplication)
        pMxDoc = CType(pAppRef.Document, IMxDocument)

        Try
            If AppContext.ModuleHost Is Nothing Then
                AppContext.ModuleHost = New AttributeEditorForm
                bVisible = True
            ElseIf AppContext.ModuleHost.Visible = True Then
                bVisible = False
            Else
                bVisible = True
            End If
            If bVisible Then
                With AppContext.ModuleHost
                    .ActiveDocument = pMxDoc
                    .Display = AppContext.MxApplication.Display
                    .ClickPoint = pClickPt
                    .Show()
                End With
            End If
        Catch
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try
    End Sub
    ''' <summary>
    ''' Searches the source class with the envelope and fills column 3 for each grid row whose field
    ''' name in column 0 exists in the first feature found. A checked row gets the trimmed value, or
    ''' a string-table placeholder for null; an unchecked row gets an empty string. Rows naming
    ''' fields that are missing from the source keep their old value.
    ''' </summary>
    Private Sub DisplaySourceValues(ByVal pEnv As IEnvelope, ByVal pLayerFC As IFeatureClass, ByVal pLayerSR As ISpatialReference, ByVal pTargetLayerFC As IFeatureClass)
        Try
            Dim bFeatureCode As Boolean
            Dim pCheckBoxC1 As DataGridViewCheckBoxCell
            Dim iRValue As Integer
            Dim pSourceFeature As IFeature

            Dim pCursor2 As IFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pLayerFC, pLayerSR, StringTable.GetString(266), StringTable.GetString(474))

            pSourceFeature = pCursor2.NextFeature()

            If pSourceFeature IsNot Nothing Then
                Dim rowIndex As Integer = 0
                Dim strT1 As String, strT2 As String
                ' Only the first feature from the cursor is read; any others in the envelope are
                ' ignored.
                For rowIndex = 0 To AppContext.ModuleHost._pFlexGridAtt.RowCount - 1
                    strT1 = AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(0).Value.ToString
                    iRValue = pSourceFeature.Fields.FindField(strT1)
                    If iRValue = -1 Then ' field does not exist in source layer
                        Continue For
                    End If
                    pCheckBoxC1 = CType(AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(2), DataGridViewCheckBoxCell)
                    ' With Option Strict Off, a checkbox value of Nothing converts to False and
                    ' takes the empty-string branch.
                    bFeatureCode = pCheckBoxC1.Value
                    If bFeatureCode = True Then
                        ' access the value of the source feature. If more than one feature is found,
                        ' only the first one counts
                        strT2 = pSourceFeature.Value(iRValue).ToString
                        ' The null test is made on the raw value. DBNull's ToString gives an empty
                        ' string, so the conversion above does not throw for null fields.
                        If Not IsDBNull(pSourceFeature.Value(iRValue)) Then
                            AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(3).Value = Trim(strT2)
                        Else
                            AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(3).Value = StringTable.GetString(487)
                        End If
                    Else
                        AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(3).Value = ""
                    End If

                Next
            End If
            ArcObjectHelpers.ET_ReleaseObject(pCursor2)
            ' RefreshEdit makes a cell that is currently in edit mode show the newly written
            ' value.
            Dim bReturn As Boolean = AppContext.ModuleHost._pFlexGridAtt.RefreshEdit
        Catch
            Dim resp As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(500))
        End Try
    End Sub
    ''' <summary>
    ''' Builds the field-name-to-value map used by the paste. For each row checked in column 2, the
    ''' name comes from column 1 and the value from column 3. Rows with either cell empty, or with a
    ''' name already added, are skipped, so the first checked row for a field wins. Returns Nothing
    ''' only if reading the grid throws, after showing the error.
    ''' </summary>
    Private Function GetCheckedFieldValues() As Dictionary(Of String, String)
        Dim pCheckBox_C1 As DataGridViewCheckBoxCell
        Dim pNameValues As New System.Collections.Generic.Dictionary(Of String, String)
        Try
            Dim rowIndex As Integer
            Dim strFieldName As String
            Dim strFieldValue As String

            ' read all the checked field values

            ' This attempts to refresh any edits made by the user. If there are edit errors, they will get highlighted
            ' in red at this point, rather than during the process call below. In addition, if the user has made a
            ' long edit, but not tabbed out of the cell or clicked elsewhere on the grid, it will capture the edit.
            Dim bReturn As Boolean = AppContext.ModuleHost._pFlexGridAtt.RefreshEdit
            For rowIndex = 0 To AppContext.ModuleHost._pFlexGridAtt.RowCount - 1
                pCheckBox_C1 = CType(AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(2), DataGridViewCheckBoxCell)
                If CBool(pCheckBox_C1.Value) = True Then
                    ' Check if cell value is nothing first
                    If AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(1).Value Is Nothing Then Continue For
                    strFieldName = AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(1).Value.ToString
                    ' Check if cell value is nothing first
                    If AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(3).Value Is Nothing Then Continue For
                    strFieldValue = AppContext.ModuleHost._pFlexGridAtt.Rows(rowIndex).Cells(3).Value.ToString
                    If pNameValues.ContainsKey(strFieldName) Then
                        Continue For
                    Else
                        If strFieldValue IsNot String.Empty Then pNameValues.Add(strFieldName, strFieldValue)
                    End If
                End If

            Next
            Return pNameValues
        Catch
            Dim resp As MsgBoxResult = MsgBox(Err.Description)

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Recomputes m_enableState. It is False when the table sum is not 28, when no feature layer is
    ''' found, or on any error, and True as soon as any feature layer is found. Only the map's
    ''' top-level layers are checked, so a feature layer inside a group layer does not count.
    ''' </summary>
    Private Sub checkFeatureLayer4Attribute()
        Dim i As Integer
        Dim pLayer As ILayer
        Dim pMxDoc As IMxDocument = Nothing

        Try

            ' Runs the same table check as OnCreate, so a failed check also keeps Enabled False on
            ' every later poll.
            StringTables.Initialize()

            Dim iCount As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If iCount <> 28 Then
                m_enableState = False
                Exit Sub
            End If

            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pApp.Document, IMxDocument)
            Dim pMap As IMap = pMxDoc.FocusMap

            ' Reset before the scan so that a map without feature layers ends up disabled.
            m_enableState = False

            'Get list of layers in focusmap
            For i = 0 To pMap.LayerCount - 1
                pLayer = pMap.Layer(i)
                Dim pFeatureLayer As IFeatureLayer = TryCast(pLayer, IFeatureLayer)
                If pFeatureLayer IsNot Nothing Then
                    m_enableState = True
                    Exit Sub
                End If

            Next
        Catch
            m_enableState = False
        Finally
            ' Released in Finally so the document reference is freed on the early exit from the
            ' loop as well.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
        End Try

    End Sub
End Class
End Namespace
