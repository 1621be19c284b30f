' Implements an ArcMap tool that lets the user drag a rectangle over the current edit layer and
' passes the features found there to PolylineOperations.ET_RemoveRedundantNodes inside one editor
' operation. OnCreate hooks the application and subscribes to editor start and stop events, and
' those handlers set m_bEditable, the only value the Enabled property reports. OnClick must run
' before AfterDraw can do anything, because it caches the active view and attaches
' m_pActiveViewEvents to the focus map. OnMouseDown does the work on each drag: it tracks the
' rectangle, projects it, counts and searches features, edits them, redraws, and then refreshes
' the attribute table.
Imports System.Math
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports CogoTools
Namespace CytaRen
''' <summary>
''' The ComClass attribute registers the class for COM under the three GUID constants below and the
''' ProgId, so ArcMap can create the tool by ID; changing a GUID turns it into a different COM
''' class.
''' </summary>
<ComClass(ETRemoveRedundant.ClassId, ETRemoveRedundant.InterfaceId, ETRemoveRedundant.EventsId), _
 ProgId("CytaRen.ETRemoveRedundant")> _
Public NotInheritable Class ETRemoveRedundant
    Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "87a8b83b-09d9-418a-8782-7deb24fdc7d7"
    Public Const InterfaceId As String = "a6e72aab-c7a4-4dea-8a84-a8b9d56948e1"
    Public Const EventsId As String = "8b774085-2e24-416f-954b-f98b4941bd49"
#End Region


    Private m_pEditor As IEditor
    ''' <summary>
    ''' Typed as the Editor coclass and declared WithEvents; assigning m_pEditor to it in OnCreate
    ''' is what connects IsRunning and IsRunning2.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Set to the focus map in OnClick, which connects the AfterDraw handler; before that first
    ''' click no draw events reach this tool.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Holds the result of the edit-layer check made when editing starts or stops; Enabled returns
    ''' it directly, so it stays False until the first editing event.
    ''' </summary>
    Private m_bEditable As Boolean
    ''' <summary>
    ''' Compared in AfterDraw with table string 94 to decide whether one extra refresh is due.
    ''' </summary>
    Private m_sOpCode As String
    Private m_pActiveView As IActiveView
    Private m_pDispTrans As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_intX As Integer
    Private m_intY As Integer
    Private m_bBracketsDown As Boolean


    Public Sub New()
        MyBase.New()

        ' Every caption and message is looked up in StringTable by numeric key rather than written
        ' inline.
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(76353)
        m_message = StringTable.GetString(93302)
        m_toolTip = StringTable.GetString(93466)
        m_name = StringTable.GetString(93782) ' unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        m_helpID = 1006
        m_helpFile = CogoTools.AppContext.HelpFilePath

        m_bitmap = ToolImageResources.remove_redundant_nodes1

        ' If the cursor cannot be built from the resource bytes, the exception is swallowed and
        ' m_cursor is left unset.
        Try
            'Retrieve the bitmap from the resource file and create a cursor
            Dim ioBitmapStream As System.IO.MemoryStream = New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            m_cursor = New Windows.Forms.Cursor(ioBitmapStream)

        Catch ex As Exception

        End Try
    End Sub


#Region "Component Category Registration"

    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registry key comes from formatting table string 1 with the class GUID, so register
        ' and unregister work on the same key.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region


    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            ' The string tables are loaded first because every later lookup reads them; if the
            ' weighted sum of four IntTableA entries is not 28, the tool disables itself and never
            ' hooks the application.
            StringTables.Initialize()
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + StringTables.IntTableA(8) * 2 = 28 Then

            Else
                m_enabled = False
                Exit Sub
            End If


            If Not hook Is Nothing Then

                ' Only an ArcMap application hook is accepted. The editor reference taken here is
                ' what delivers the start and stop editing events.
                If TypeOf hook Is IMxApplication Then

                    ' Set the hook
                    CogoTools.AppContext.MxApplication = hook
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = m_pEditor
                    ' No editing event has run at this point, so m_bEditable still holds its
                    ' default of False.
                    m_enabled = m_bEditable
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
        End Try
    End Sub


    ''' <summary>
    ''' Returns the cached m_bEditable instead of m_enabled, so availability follows the most recent
    ''' editing event.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEditable
        End Get

    End Property

    ''' <summary>
    ''' Runs when editing starts. The tool becomes usable only if IsValidEditLayer accepts the layer
    ''' kind named by table string 3024, and any exception disables it.
    ''' </summary>
    Private Sub IsRunning() Handles m_pEditorEvents.OnStartEditing
        'Update command enabled status based on the presence of an open Edit Session.
        Try
            m_bEditable = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            m_bEditable = False
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4492), vbOKOnly)
        End Try
    End Sub


    ''' <summary>
    ''' Runs when editing stops and repeats the same layer check.
    ''' </summary>
    Private Sub IsRunning2() Handles m_pEditorEvents.OnStopEditing
        'Update command enabled status based on the presence of an open Edit Session.
        Try
            m_bEditable = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4575), vbOKOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Fires after each draw phase of the map attached in OnClick. When m_sOpCode holds string 94,
    ''' it refreshes once and switches m_sOpCode to string 101, so the redraw caused by that refresh
    ''' does not trigger another refresh.
    ''' </summary>
    Private Sub pActiveViewEvents_AfterDraw(ByVal Display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_sOpCode = StringTable.GetString(94) Then
                m_pActiveView.Refresh()
                m_sOpCode = StringTable.GetString(101)
            End If
        Catch ex As Exception

            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4644), MsgBoxStyle.OkOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Each time the tool is selected, it caches the current focus map as the active view, along
    ''' with its display transformation and screen display, and rebinds the map events to that map.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim app As IApplication = CogoTools.AppContext.MxApplication
        Dim doc As IMxDocument = CType(app.Document, IMxDocument)
        m_pActiveView = doc.FocusMap
        m_pDispTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
        Me.m_pActiveViewEvents = doc.FocusMap
        m_pScreenDisplay = m_pActiveView.ScreenDisplay
    End Sub
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Each press starts a rubber-band rectangle. Nothing is edited if no envelope comes back or if
    ''' the value counted inside the rectangle is 1 or less.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        'Get a reference to the Editor.
        Dim pEditor As IEditor
        Dim rtnDataEM As Boolean
        Dim vIntBufferMapUnitsTol As Integer 'the tolerance in map units
        Dim pGeoDataset As IGeoDataset 'used to determine if the spatial references are the same... yes this is confusing
        Dim pSpatialReference As ISpatialReference  'the spatial reference object
        Dim pEnv As IEnvelope 'user drawn rubberband polygon envelope used to search for selected nodes

        Dim pEditLayers As IEditLayers
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeatureClass As IFeatureClass

        Dim pActiveView As IActiveView

        Dim pRubber As IRubberBand
        Dim pArea As IArea
        Dim pMxDocument As IMxDocument = Nothing
        Dim pMap As IMap = Nothing

        Dim invArea As IInvalidArea

        Dim bool As Boolean
        Dim pMouseCursor As IMouseCursor
        Dim bOperationOpen As Boolean = False

        Try

            pEditor = EditorAccess.GetEditor()

            m_bBracketsDown = True
            rtnDataEM = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)
            'check for critical errors first
            Dim pApp As IApplication = CogoTools.AppContext.MxApplication

            pMxDocument = CType(pApp.Document, IMxDocument)
            '****************************************************************************************
            pMap = pMxDocument.FocusMap
            '****************************************************************************************
            pActiveView = CType(pMap, IActiveView)
            pEditLayers = pEditor
            '****************************************************************************************
            pRubber = New RubberEnvelope
            ' TrackNew returns the dragged envelope in map coordinates once the drag ends; Nothing
            ' means no rectangle was drawn, and the method returns before any edit.
            pEnv = pRubber.TrackNew(pMxDocument.ActiveView.ScreenDisplay, Nothing)
            m_bBracketsDown = False
            If pEnv Is Nothing Then Exit Sub
            '****************************************************************************************
            pFeatLayer = pEditLayers.CurrentLayer
            pFeatureClass = pFeatLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference
            ' The map's spatial reference is set on the envelope before Project so that the
            ' conversion into the feature class's coordinate system has a known source.
            pEnv.SpatialReference = pMap.SpatialReference
            pEnv.Project(pSpatialReference)

            ' The result is compared with 1. For example, 0 or 1 exits with no operation opened,
            ' while 2 or more continues and is passed on to ET_RemoveRedundantNodes.
            vIntBufferMapUnitsTol = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureClass, pSpatialReference, StringTable.GetString(266))
            If vIntBufferMapUnitsTol <= 1 Then
                Exit Sub
            End If

            pArea = pEnv
            ' Collects the screen areas touched by the removal. Giving it the editor's display
            ' lets Invalidate redraw those areas.
            invArea = New InvalidArea
            invArea.Display = pEditor.Display

            ' Once bOperationOpen is True, the catch block knows an operation is open and aborts
            ' it, discarding partial edits.
            pEditor.StartOperation()
            bOperationOpen = True


            ' The search uses the same projected envelope and the same string key 266 as the count
            ' above.
            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureClass, pSpatialReference, StringTable.GetString(266), StringTable.GetString(474))
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            bool = PolylineOperations.ET_RemoveRedundantNodes(pFeatureClass, pFeatureCursor, pSpatialReference, pEnv, vIntBufferMapUnitsTol, invArea, CType(CogoTools.AppContext.MxApplication, AppRef))

            ' Invalidating before StopOperation redraws everything collected in invArea across all
            ' screen caches; StopOperation then labels the undo entry with table string 93257.
            invArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            pEditor.StopOperation(StringTable.GetString(93257))
            bOperationOpen = False

            ' Refreshes any open attribute table for the layer so it reflects the changed rows.
            TableWindowHelper.ET_RefreshTable(pFeatLayer)


        Catch ex As Exception

            ' Only an operation opened by this call is aborted. The message then combines the
            ' error number, description and source with table strings.
            If bOperationOpen Then
                bOperationOpen = False
                pEditor.AbortOperation()
            End If
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(1214), MsgBoxStyle.OkOnly)
        Finally
            'Be sure to release objects from memory.

            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ' The finally block runs on every exit, including the early Exit Sub paths, and
            ' releases the COM references to the document, map and cursor.
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)


            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubber = Nothing
            pEditLayers = Nothing
            pFeatLayer = Nothing
            pFeatureClass = Nothing
            pSpatialReference = Nothing
            invArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try


    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            ' Records only the latest pointer position.
            m_intX = X
            m_intY = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4754), MsgBoxStyle.OkOnly)

        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub
End Class
End Namespace
