' Provides an ArcMap tool that, on a mouse click, finds the single feature of the editor's current
' layer near the clicked point and passes it with that point to PolylineSplitter.ET_SplitInPoint2
' inside one editor operation. OnCreate hooks the application and editor, and the editor's
' start-editing and stop-editing events keep m_blnEnabled, reported by Enabled, in line with
' IsValidEditLayer. OnClick caches the focus map's active view, display transformation and screen
' display, and it subscribes to the map's AfterDraw event. OnMouseMove stores the latest pointer
' position, which OnKeyUp converts back to map coordinates through the cached transformation, so
' OnKeyUp depends on OnClick having run first.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
<ComClass(ETSplitAllVertices.ClassId, ETSplitAllVertices.InterfaceId, ETSplitAllVertices.EventsId), _
 ProgId("CytaRen.ETSplitAllVertices")> _
Public NotInheritable Class ETSplitAllVertices
    Inherits BaseTool

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and places the tool in the ArcMap commands
    ''' category.
    ''' </summary>
    <ComVisible(False), _
     ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' Removes the tool from the same category on unregistration.
    ''' </summary>
    <ComVisible(False), _
     ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String

        ' Registration and unregistration both build this key from the table pattern and the class
        ' GUID, so the two must stay in step.
        sKey = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String

        sKey = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

#Region "Class ET GeoWizards constants"

    Public Const ClassId As String = "b393528a-5211-45df-bc49-df57d4a4d5ef"
    Public Const InterfaceId As String = "e75a5f68-dc5b-435b-8a6b-acdc3e3a2a5d"
    Public Const EventsId As String = "09dea67f-0430-4b01-b920-1f738439d047"

    ''' <summary>
    ''' Exact number of features the click envelope must hit. Any other count stops the click before
    ''' editing begins.
    ''' </summary>
    Private Const VERTICE_TO_SPLIT As Integer = 1

#End Region

#Region "Class Objects"

    ''' <summary>
    ''' Editor from OnCreate, used in OnMouseDown for the current layer, the display and the edit
    ''' operation.
    ''' </summary>
    Private etEditor As IEditor

#End Region

#Region "Class MouseEvents travel objects"

    ''' <summary>
    ''' Held WithEvents so the start-editing and stop-editing handlers below receive the editor's
    ''' events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Focus map assigned in OnClick, so ET_DrawCascade receives AfterDraw events only after the
    ''' tool has been clicked. Reassigning it moves the subscription to the new map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

#End Region

#Region "Class MouseEvents travel variables"

    'Variable will hold the makeing buttons enabled
    Private m_blnEnabled As Boolean

    ''' <summary>
    ''' Marker string checked in ET_DrawCascade. When it matches, one refresh is triggered and the
    ''' marker is replaced with another table string.
    ''' </summary>
    Private m_pWordPoint As String

    ''' <summary>
    ''' Set in OnClick and tied to the focus map at that moment, along with the display
    ''' transformation and screen display below.
    ''' </summary>
    Private m_pActiveView As IActiveView

    Private m_pDisplayTransform As IDisplayTransformation

    Private pScreenDisplay As IScreenDisplay

    ''' <summary>
    ''' Last pointer position in screen pixels, written by OnMouseMove and read by OnKeyUp.
    ''' </summary>
    Private pScreenXMouse As Integer
    Private pScreenYMouse As Integer
    Private m_PutPoints As Boolean

#End Region

    Public Sub New()
        MyBase.New()

        m_category = StringTable.GetString(71) 'localizable text
        m_caption = StringTable.GetString(32593) 'localizable text
        m_message = StringTable.GetString(99264) 'localizable text 
        m_toolTip = StringTable.GetString(99309) 'localizable text
        m_name = StringTable.GetString(99733) 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        m_helpID = 1009
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.split_all_vertices

        ' The cursor is built from embedded resource bytes. If that fails, the exception is
        ' swallowed and m_cursor stays unset.
        Try
            Dim stream As New IO.MemoryStream(ToolImageResources.sel_new1)
            m_cursor = New System.Windows.Forms.Cursor(stream)
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            StringTables.Initialize()
            ' Same IntTableA check as in the other commands: when the weighted sum is not 28,
            ' m_enabled is set False and the editor is never hooked.
            If (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + _
                 (2 * StringTables.IntTableA(8)) <> 28 Then m_enabled = False : Exit Sub

            If Not hook Is Nothing Then
                'hook = application
                If TypeOf hook Is IMxApplication Then
                    'Get the Application
                    AppContext.MxApplication = CType(hook, IMxApplication)

                    'Get the Editor
                    etEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(etEditor, Editor)

                    ' A tool created during an active edit session computes its availability at
                    ' once. Otherwise m_blnEnabled stays False until OnStartEditing fires.
                    If etEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
                    m_enabled = m_blnEnabled

                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub
    ''' <summary>
    ''' ArcMap polls this property, which returns m_blnEnabled as set by OnCreate and the editing
    ''' events.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = m_blnEnabled
        End Get
    End Property

    ''' <summary>
    ''' When editing starts, availability follows IsValidEditLayer for the table string. An
    ''' exception disables the tool and shows the error details.
    ''' </summary>
    Private Sub ET_Enabled() Handles m_pEditorEvents.OnStartEditing
        Try
            m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            m_blnEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), , Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Repeats the layer check when editing stops. An exception leaves m_blnEnabled unchanged.
    ''' </summary>
    Private Sub ET_Disabled() Handles m_pEditorEvents.OnStopEditing
        Try


            m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), , Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' OnClick sets m_pActiveView before it subscribes this handler, so the view is already
    ''' assigned whenever an AfterDraw event arrives.
    ''' </summary>
    Private Sub ET_DrawCascade(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_pWordPoint = StringTable.GetString(94) Then
                m_pActiveView.Refresh()

                m_pWordPoint = StringTable.GetString(101)

            End If

        Catch
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), , Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the tool is clicked and caches the view objects used by OnKeyUp and
    ''' ET_DrawCascade. Calling it again replaces them with those of the current focus map.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim application As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim docMxD As IMxDocument = CType(application.Document, IMxDocument)

        m_pActiveView = CType(docMxD.FocusMap, IActiveView)

        m_pDisplayTransform = m_pActiveView.ScreenDisplay.DisplayTransformation

        m_pActiveViewEvents = CType(docMxD.FocusMap, Map)

        pScreenDisplay = m_pActiveView.ScreenDisplay
    End Sub

    ''' <summary>
    ''' Returning True tells ArcMap the tool handled the right-click, so the default context menu is
    ''' not shown.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Converts the last mouse position through the transformation cached by OnClick. If OnClick
    ''' has not run, that reference is Nothing and the Catch shows the error.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim etNumForm As New NumericPromptForm
        Try
            Dim pEnvelope As IEnvelope
            Dim etMapPt As IPoint = m_pDisplayTransform.ToMapPoint(pScreenXMouse, pScreenYMouse)
            pEnvelope = etMapPt.Envelope
            pEnvelope.Expand(1.1, 1.1, True)
            ' Key code 83 is the S key.
            If keyCode = 83 Then
                Dim dblValue As Double = ArcObjectHelpers.ComputeExtentTolerance(pEnvelope)
            End If
        Catch
            MsgBox(Err.Description & StringTable.GetString(106), MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)


    End Sub


    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pEnvelope As IEnvelope
        Dim Vertices As Integer

        'Get the Editor
        Dim etCurEditor As IEditor
        Dim pMap As IMap
        Dim etEditLayers As IEditLayers
        Dim dblFuzzyDistance As Double
        Dim pMxDocument As IMxDocument = Nothing
        Dim pFeatLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim soSplitCursor As IFeatureCursor = Nothing
        pMap = Nothing
        pFClass = Nothing

        Dim bOpStarted As Boolean = False
        Try
            etCurEditor = EditorAccess.GetEditor
            m_PutPoints = True

            Dim bSplit, UseExactRecords As Boolean

            Dim pInvalidArea As IInvalidArea

            Dim application As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDocument = CType(application.Document, IMxDocument)

            pMap = pMxDocument.FocusMap

            Dim etRefProj As ISpatialReference = pMap.SpatialReference

            Dim etActiveView As IActiveView = CType(pMap, IActiveView)

            'Get the EditLayers interface in order to have the Current Layer
            etEditLayers = CType(etEditor, IEditLayers)

            ' A positive fuzzy distance from the settings is used as it is. Zero or a negative
            ' value falls back to the XY tolerance of the current layer's feature class.
            dblFuzzyDistance = SettingsAccess.Settings.Fuzzy
            If dblFuzzyDistance <= 0 Then dblFuzzyDistance = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(etEditLayers.CurrentLayer.FeatureClass)

            Dim etActivePt As IPoint = etActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnvelope = etActivePt.Envelope
            ' Additive expansion of the zero-size point envelope by the search tolerance on each
            ' side gives a square. For example, tolerance 3 around (100, 200) yields x from 97 to
            ' 103 and y from 197 to 203, in map units.
            pEnvelope.Expand(pMxDocument.SearchTolerance, pMxDocument.SearchTolerance, False)

            etEditLayers = CType(etEditor, IEditLayers)

            pFeatLayer = etEditLayers.CurrentLayer
            pFClass = pFeatLayer.FeatureClass

            pGeoDataset = CType(pFClass, IGeoDataset)

            pSpatialRef = pGeoDataset.SpatialReference

            ' The envelope is tagged with the map's spatial reference so that Project knows the
            ' source system. The fuzzy tolerance is recomputed from the click point and both
            ' spatial references before the envelope is moved into the layer's reference.
            pEnvelope.SpatialReference = etRefProj
            dblFuzzyDistance = ArcObjectHelpers.ET_Calculate_Point_FuzzyTolerance(etActivePt, dblFuzzyDistance, pSpatialRef, etRefProj)
            pEnvelope.Project(pSpatialRef)

            Vertices = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFClass, pSpatialRef, StringTable.GetString(266))
            ' Counting first means a click that hits no feature, or several, beeps and returns
            ' before any edit operation starts.
            If Vertices <> VERTICE_TO_SPLIT Then Beep() : Exit Sub

            ' The click point is projected the same way, so the split point shares the layer's
            ' coordinates with the searched features.
            etActivePt.SpatialReference = etRefProj
            etActivePt.Project(pSpatialRef)

            pInvalidArea = New InvalidArea

            pInvalidArea.Display = etEditor.Display

            ' The AddressOver setting is forwarded to the splitter as UseExactRecords.
            UseExactRecords = SettingsAccess.Settings.AddressOver

            ' The search and the split run inside one operation, so a single undo restores the
            ' original feature.
            etEditor.StartOperation()
            bOpStarted = True

            ' Uses the same envelope and first filter string as the count above.
            soSplitCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFClass, pSpatialRef, StringTable.GetString(266), StringTable.GetString(287))

            Dim etMouseCursor As IMouseCursor
            etMouseCursor = New MouseCursor

            etMouseCursor.SetCursor(2)

            bSplit = PolylineSplitter.ET_SplitInPoint2(pFeatLayer, soSplitCursor, etActivePt, pInvalidArea, StringTable.GetString(24342), dblFuzzyDistance, pSpatialRef, etRefProj, Nothing, AppContext.MxApplication, UseExactRecords, 0)

            ' The invalid area handed to the splitter is redrawn in every screen cache.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            ' Commits the operation under a table-string name. The flag is cleared so the Catch
            ' cannot abort a committed operation.
            etEditor.StopOperation(StringTable.GetString(99221))
            bOpStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatLayer)

            ' An Exit Sub inside Try still runs Finally, so the releases below also happen on
            ' success.
            Exit Sub

        Catch
            ' Aborting happens only once the operation is open. A failure earlier, such as during
            ' projection, has nothing to roll back.
            If bOpStarted Then etEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & _
             StringTable.GetString(4711), , Nothing)
        Finally
            ' COM references are released on every path out of the method.
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(soSplitCursor)
        End Try
    End Sub

    ''' <summary>
    ''' Only records the pointer position for OnKeyUp, and nothing is drawn while the mouse moves.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            pScreenXMouse = X
            pScreenYMouse = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & CStr(Err.Number) & _
             StringTable.GetString(352) & CStr(Err.Description) & _
             StringTable.GetString(357) & CStr(Err.Source) & _
             StringTable.GetString(4754), , Nothing)
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub
End Class
End Namespace
