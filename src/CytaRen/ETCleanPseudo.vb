' An ArcMap editing tool that lets the user drag a rectangle and passes the features of the
' current edit layer inside it to PolylineOperations.ET_RemovePseudo, all within one edit
' operation. OnCreate connects the tool to the application and the editor, and the editor's start
' and stop editing events then recompute whether the tool is enabled. OnClick caches the focus
' map's view, display transformation and screen display, and OnMouseMove records the cursor
' position. OnKeyUp uses both to open a prompt that changes the stored PseudoField setting, which
' OnMouseDown later reads to pick the field index. OnKeyUp needs OnClick to have run first,
' because m_pDT is assigned nowhere else.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
''' <summary>
''' Exposed to COM under the three GUIDs in the constants region, so that the registration functions
''' can record the class in the ArcMap command category.
''' </summary>
<ComClass(ETCleanPseudo.ClassId, ETCleanPseudo.InterfaceId, ETCleanPseudo.EventsId), _
 ProgId("CytaRen.ETCleanPseudo")> _
Public NotInheritable Class ETCleanPseudo
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    ''' <summary>
    ''' Editor obtained in OnCreate; OnMouseDown fetches its own editor reference instead of using
    ''' this one.
    ''' </summary>
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    ''' <summary>
    ''' Holds the same editor object as m_pEditor, cast to the event class, so that its start and
    ''' stop editing events reach CheckEditor and CheckEditor2.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned in OnClick to the focus map, which routes that map's AfterDraw events to this tool.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    ''' <summary>
    ''' Value reported by Enabled; it is False until CheckEditor or CheckEditor2 sets it.
    ''' </summary>
    Private m_enabled As Boolean
    ''' <summary>
    ''' Stage flag read only by the AfterDraw handler. When it equals string 94, the view is
    ''' refreshed once and the flag moves to string 101.
    ''' </summary>
    Private mStage2 As String
    Private m_pAV As ESRI.ArcGIS.Carto.IActiveView
    Private m_pDT As ESRI.ArcGIS.Display.IDisplayTransformation
    Private m_pScreendisplay As ESRI.ArcGIS.Display.IScreenDisplay
    ''' <summary>
    ''' Last mouse position in screen pixels, written by OnMouseMove and converted to a map point by
    ''' OnKeyUp.
    ''' </summary>
    Private m_curX As Integer
    Private m_curY As Integer
    ''' <summary>
    ''' Set to True for the duration of the rubber-band drag in OnMouseDown.
    ''' </summary>
    Private m_bgMouse As Boolean

#Region "Class Constants"
    Public Const ClassId As String = "2aee5189-65fd-4a9f-9714-2a53e4cdd286"
    Public Const InterfaceId As String = "ffb6ea78-29cb-4a21-ac13-ff433ffc3aeb"
    Public Const EventsId As String = "a2ebcf60-cec4-4cf7-9bef-bb4334369f8a"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' COM registration adds or removes this class's GUID in the ArcMap command category.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key is made by inserting the type's GUID into the format string held in string table
        ' entry 1.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

    ''' <summary>
    ''' Captions, message, tooltip and name all come from the string table.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(76353)
        MyBase.m_message = StringTable.GetString(77296)
        MyBase.m_toolTip = StringTable.GetString(77476)
        MyBase.m_name = StringTable.GetString(77770)

        MyBase.m_helpID = 1008
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.removePseudo
        ' If the embedded cursor resource cannot be read, the exception is swallowed so the tool
        ' is still built, with m_cursor left unset.
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Dim i As Integer = 0

            StringTables.Initialize()

            ' The tool stays disabled unless this weighted sum of four IntTableA entries equals
            ' 28. The tables must be initialized, as on the line above, before they are read.
            i = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)

            If i <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' Only an IMxApplication hook stores the application and subscribes to editor events.
            ' Any other hook disables the tool, and a Nothing hook leaves the base enabled flag
            ' unchanged.
            If Not hook Is Nothing Then
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim response As MsgBoxResult = MsgBox(Err.Description, Title:=StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the field rather than MyBase.m_enabled, so the editor event handlers, not OnCreate,
    ''' decide the state ArcMap sees.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
    End Property

    ''' <summary>
    ''' When editing starts, the tool is enabled only if LayerUtilities accepts the current edit
    ''' layer under the criterion in string 3024. Any exception disables the tool and is reported.
    ''' </summary>
    Private Sub CheckEditor() Handles m_pEditorEvents.OnStartEditing
        Try
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            m_enabled = False
            Dim response As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description + StringTable.GetString(357) & Err.Source + StringTable.GetString(4492))
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same layer check when editing stops. If that check throws, the previous enabled
    ''' state is kept, unlike in CheckEditor.
    ''' </summary>
    Private Sub CheckEditor2() Handles m_pEditorEvents.OnStopEditing
        Try
            m_enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            Dim response As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description + StringTable.GetString(357) & Err.Source + StringTable.GetString(4575))
        End Try
    End Sub

    ''' <summary>
    ''' AfterDraw fires for every draw phase, so moving the flag off string 94 after the first
    ''' refresh stops each later draw from triggering another refresh.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If mStage2 = StringTable.GetString(94) Then
                Call m_pAV.Refresh()

                mStage2 = StringTable.GetString(101)
            End If

        Catch
            Dim response As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description + StringTable.GetString(357) & Err.Source + StringTable.GetString(4644))
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the tool again after the focus map has changed rebinds all cached view objects and
    ''' the AfterDraw subscription to the new map.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pMxDoc As IMxDocument
        Dim pMxApp As IApplication = AppContext.MxApplication

        pMxDoc = pMxApp.Document

        m_pAV = CType(pMxDoc.FocusMap, IActiveView)
        m_pDT = m_pAV.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
        m_pScreendisplay = m_pAV.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pT As New ComboPromptForm
        Try
            Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
            Dim digPt As ESRI.ArcGIS.Geometry.IPoint

            ' Converts the last recorded cursor pixel to a map point, whose envelope is passed to
            ' the prompt form.
            digPt = m_pDT.ToMapPoint(m_curX, m_curY)
            pEnv = digPt.Envelope
            pEnv.Expand(1.1, 1.1, True)

            Select Case keyCode
                ' Only key code 83 does anything. Other keys stop after the point conversion.
                Case 83
                    Dim sNewFieldName As String
                    Dim sDefaultName As String = SettingsAccess.Settings.PseudoField
                    sNewFieldName = pT.getModalResult(StringTable.GetString(77187), StringTable.GetString(77224), sDefaultName, pEnv)

                    ' An empty answer stores string 23805, the same value OnMouseDown treats as no
                    ' field. For example, an empty entry becomes 23805, and on the next drag
                    ' lngFld is -1.
                    If Len(sNewFieldName) <= 0 Then
                        SettingsAccess.Settings.PseudoField = StringTable.GetString(23805)
                    Else
                        SettingsAccess.Settings.PseudoField = sNewFieldName
                    End If

                    ' Saving persists the choice, so later mouse-downs read the updated
                    ' PseudoField.
                    SettingsAccess.Settings.Save()
            End Select

        Catch
            Dim response As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(106))
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim pFeatCur As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pAV As IActiveView
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pTrackingRubber As IRubberBand
        Dim pEdit As ESRI.ArcGIS.Editor.IEditor
        Dim pFeatLyr As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pDataset As IGeoDataset
        Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim bOpStarted As Boolean = False

        Try
            Dim lngRecCnt As Integer
            Dim pMxApp As IApplication
            Dim lngFld As Integer

            pEdit = EditorAccess.GetEditor()
            m_bgMouse = True
            Dim pOper As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEdit)


            pMxApp = AppContext.MxApplication
            pMxDoc = pMxApp.Document

            pMap = pMxDoc.FocusMap
            pAV = pMap
            pEditLayers = pEdit
            pTrackingRubber = New RubberEnvelope
            ' TrackNew blocks while the user drags and returns the rectangle in map coordinates.
            ' When it returns Nothing, the click ends with no edit.
            pEnv = pTrackingRubber.TrackNew(pAV.ScreenDisplay, Nothing)
            m_bgMouse = False

            If pEnv Is Nothing Then Exit Sub

            ' The editor's current layer is the target, and its feature class spatial reference is
            ' used for both the count and the search.
            pFeatLyr = pEditLayers.CurrentLayer
            pFeatClass = pFeatLyr.FeatureClass
            pDataset = pFeatClass
            pSpatialReference = pDataset.SpatialReference

            'project the map extent to the layer's spatial reference
            pEnv.SpatialReference = pMap.SpatialReference
            pEnv.Project(pSpatialReference)

            'get record count
            lngRecCnt = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatClass, pSpatialReference, StringTable.GetString(266))

            ' Exiting here with zero matches happens before StartOperation, so nothing is added to
            ' the undo stack.
            If lngRecCnt <= 0 Then Exit Sub

            Dim pArea As ESRI.ArcGIS.Geometry.IArea
            pArea = pEnv

            ' Bound to the editor's display, it collects the regions affected by the removal so
            ' they are redrawn together by Invalidate after ET_RemovePseudo returns.
            pInvalidArea = New InvalidArea

            pInvalidArea.Display = pEdit.Display

            pFeatCur = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatClass, pSpatialReference, StringTable.GetString(266), StringTable.GetString(474))

            Dim szOfficialName As String = SettingsAccess.Settings.PseudoField

            ' lngFld is -1 when the setting holds the no-field value; otherwise it is the
            ' FindField result for the named field.
            If szOfficialName = StringTable.GetString(23805) Then
                lngFld = -1
            Else
                lngFld = pFeatClass.FindField(szOfficialName)
            End If

            pCursor = New MouseCursorClass
            pCursor.SetCursor(2)

            ' bOpStarted is set right after StartOperation and cleared after StopOperation. This
            ' way the Catch aborts only an operation that is still open, and a later failure, such
            ' as in the table refresh, does not abort a completed one.
            pEdit.StartOperation()
            bOpStarted = True

            Dim RVal As Boolean = PolylineOperations.ET_RemovePseudo(pFeatLyr, pFeatCur, lngFld, lngRecCnt, pInvalidArea, pEnv, AppContext.MxApplication)
            pInvalidArea.Invalidate(-2)
            pEdit.StopOperation(StringTable.GetString(77267))
            bOpStarted = False

            'Update attribute table
            TableWindowHelper.ET_RefreshTable(pFeatLyr)

        Catch
            If bOpStarted Then pEdit.AbortOperation()
            Dim response As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description + StringTable.GetString(357) & Err.Source + StringTable.GetString(1214))
        Finally
            ' Only the document, map and feature cursor go through ET_ReleaseObject; the remaining
            ' references are simply set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCur)

            pEdit = Nothing
            pAV = Nothing
            pEnv = Nothing
            pTrackingRubber = Nothing
            pEditLayers = Nothing
            pFeatLyr = Nothing
            pFeatClass = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pCursor = Nothing
            pDataset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This handler is the only writer of m_curX and m_curY, so OnKeyUp uses the position from the
    ''' most recent move.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_curX = X
            m_curY = Y
        Catch ex As Exception
            Dim response As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description + StringTable.GetString(357) & Err.Source + StringTable.GetString(4754))
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
End Namespace
