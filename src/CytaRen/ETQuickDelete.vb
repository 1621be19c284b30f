' Deletes the features of the current edit layer that fall inside a rectangle the user drags on
' the map. Availability is kept in pEn, which is recomputed from LayerUtilities.IsValidEditLayer
' whenever editing starts or stops; the Enabled property reads it directly. OnClick binds the tool
' to the focus map's active view and subscribes to its AfterDraw event. OnMouseDown does the work:
' it tracks the rectangle, projects it into the layer's spatial reference, then counts and
' searches features with a mode taken from the mouse button. The deletion runs inside one edit
' operation, which is aborted on any error.
Option Strict Off
Option Explicit On

Imports ETGTCommonApp.ETCommon
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ETGTCommonApp.ETConstants
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
<ComClass(ETQuickDelete.ClassId, ETQuickDelete.InterfaceId, ETQuickDelete.EventsId), ProgId("CytaRen.ETQuickDelete")>
Public NotInheritable Class ETQuickDelete
    Inherits BaseTool

    ''' <summary>
    ''' Fixed GUIDs used by the ComClass attribute; changing them registers the tool as a different
    ''' COM class.
    ''' </summary>
    Public Const ClassId As String = "4af4cfa2-d207-422f-afa5-c880edc0db21"
    Public Const InterfaceId As String = "4cc9c16f-a98a-4823-89bf-5c0b4b66aac3"
    Public Const EventsId As String = "90150d0e-199a-4ca1-b48f-122d5428b7aa"

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub
#End Region

#Region "Class part2"

    Private m_editor As IEditor
    ''' <summary>
    ''' Declared WithEvents on the Editor class, so the OnStartEditing and OnStopEditing handlers
    ''' below are attached when OnCreate assigns it.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor

    Private WithEvents m_pActiveViewEvents As Map

    ''' <summary>
    ''' Cached enabled state; it stays False until a start-editing or stop-editing event sets it.
    ''' </summary>
    Private pEn As Boolean
    ''' <summary>
    ''' Used only as a one-shot flag by the AfterDraw handler.
    ''' </summary>
    Private vOldFlachenName As String

    Private m_pActiveView As IActiveView

    Private m_DisplayTransformation As IDisplayTransformation
    Private m_ScreenDisplay As IScreenDisplay

    Private m_SelectRecX1 As Integer
    Private m_SelectRecY1 As Integer

    Private m_MouseClick As Boolean

#End Region

    Sub New()
        MyBase.New()

        Me.m_category = "Special Tools"
        Me.m_caption = "Quick Delete Layer..."
        Me.m_message = "Quick Delete Layer Selected Element(s)"
        Me.m_toolTip = "Quick Delete Layer Selected Element(s)"
        Me.m_name = "ETGeoWorks_QuickDelete"

        'HelpFile
        Me.m_helpID = 1025
        Me.m_helpFile = AppContext.HelpFilePath

        Me.m_bitmap = ToolImageResources.quick_delete1

        ' If the cursor resource cannot be loaded, the error is ignored and the tool keeps the
        ' default cursor.
        Try
            Dim strm As IO.MemoryStream

            strm = New IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            Me.m_cursor = New System.Windows.Forms.Cursor(strm)

        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' Without licence 1000 the tool is disabled and no editor events are attached, so pEn
            ' never changes and Enabled keeps returning False.
            If Licence_ET_GT(1000) = False Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = hook

                    'Editor Instanz
                    m_editor = EditorAccess.GetEditor()
                    ' Assigning the editor to the WithEvents field attaches getVariable and
                    ' changeVariable.
                    m_pEditorEvents = m_editor

                    ' No editor event has set pEn yet at this point, so the tool starts disabled;
                    ' after this, the Enabled property follows pEn.
                    MyBase.m_enabled = pEn
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, MyBase.m_category)
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' ArcMap polls this property, so the value computed in the editor-event handlers takes
            ' effect without touching m_enabled.
            Enabled = pEn
        End Get
    End Property

    Private Sub getVariable() Handles m_pEditorEvents.OnStartEditing
        Try
            ' The tool is available only while the edit-layer check for "ET_GeoWorks" passes; an
            ' error disables it.
            pEn = LayerUtilities.IsValidEditLayer("ET_GeoWorks")
        Catch ex As Exception
            pEn = False
            Dim errN As String = CStr(Err.Number)
            Dim errDesc As String = Err.Description
            Dim errSource As String = Err.Source

            MsgBox("Error # " & errN & ": " & errDesc & " from " & errSource & "Sub_GetETVariable")

        End Try

    End Sub

    Private Sub changeVariable() Handles m_pEditorEvents.OnStopEditing
        Try
            ' Rechecked when editing stops; on error, pEn keeps its previous value, unlike in the
            ' start handler.
            pEn = LayerUtilities.IsValidEditLayer("ET_GeoWorks")
        Catch ex As Exception
            Dim errN As String = CStr(Err.Number)
            Dim errDesc As String = Err.Description
            Dim errSource As String = Err.Source

            MsgBox("Error # " & errN & ": " & errDesc & " from " & errSource & "Sub_GetETVariable")

        End Try
    End Sub

    ''' <summary>
    ''' AfterDraw fires for each draw phase; the flag makes the handler refresh the view only on the
    ''' first call. Refresh causes another draw, so without setting the flag every draw would
    ''' trigger a further refresh.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If vOldFlachenName = "" Then
                m_pActiveView.Refresh()
                vOldFlachenName = "a"
            End If

        Catch ex As Exception
            Dim errN As String = CStr(Err.Number)
            Dim errDesc As String = Err.Description
            Dim errSource As String = Err.Source

            Dim vbresu As MsgBoxResult = MsgBox("Error # " & errN & ": " & errDesc & " from " & errSource & "m_ETMap_MapReplaced")

        End Try

    End Sub

    Public Overrides Sub OnClick()

        Dim m_Application As IApplication
        Dim m_Document As IMxDocument

        m_Application = AppContext.MxApplication
        m_Document = m_Application.Document
        m_pActiveView = m_Document.FocusMap
        m_DisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation

        ' Reassigning the WithEvents field on each click detaches the handler from the previously
        ' bound map and attaches it to the current focus map.
        m_pActiveViewEvents = m_Document.FocusMap

        m_ScreenDisplay = m_pActiveView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Runs the whole delete on button press; TrackNew blocks until the rectangle is finished, so
    ''' OnMouseUp has nothing left to do.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pEditor As IEditor
        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim pRubberBand As IRubberBand
        Dim pFeatureLayer As IFeatureLayer
        Dim pEditLayers As IEditLayers
        Dim pFeatureClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialReference As ISpatialReference

        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim mouseData As IMouseCursor
        Dim del As Boolean

        Dim lKoorTransZeile As Integer
        Dim bOpStarted As Boolean = False
        Try
            pEditor = EditorAccess.GetEditor()

            m_MouseClick = True

            Dim editing As Boolean = ArcObjectHelpers.ET_IsValidCurrEditSession(pEditor)

            '----------------------------
            'Find the active view
            Dim pApp As IApplication
            pApp = AppContext.MxApplication
            pDoc = pApp.Document
            pMap = pDoc.FocusMap
            pActiveView = pMap

            pEditLayers = pEditor


            'Create a new envelope
            pRubberBand = New RubberEnvelope
            ' The rectangle comes back in map coordinates; a Nothing result ends the sub before
            ' any edit begins.
            pEnvelope = pRubberBand.TrackNew(pActiveView.ScreenDisplay, Nothing)
            m_MouseClick = False

            'Check the user selected a rectangle
            If pEnvelope Is Nothing Then Exit Sub

            'get the target layer for the fixed distance rectangle
            pFeatureLayer = pEditLayers.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pSpatialReference = pGeoDataset.SpatialReference

            'Check the SpatialReference of the active featurecalass or 
            pEnvelope.SpatialReference = pMap.SpatialReference
            pEnvelope.Project(pSpatialReference)


            Dim SelectMode As String

            ' The left button (1) selects with Shape_Element_EINSCHLI and any other button with
            ' Shape_Element_INDEM; the same mode goes to both the count and the search, so the two
            ' agree.
            If Button = 1 Then
                SelectMode = Shape_Element_EINSCHLI
            Else
                SelectMode = Shape_Element_INDEM
            End If

            lKoorTransZeile = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClass, pSpatialReference, SelectMode)


            ' With no matching features the sub exits before StartOperation, so no empty operation
            ' is recorded; Finally still releases the COM objects.
            If lKoorTransZeile = 0 Then
                Exit Sub
            End If


            Dim area As IArea = pEnvelope

            ' The invalid area is passed to ET_QuickDelete and then invalidated across all screen
            ' caches once it returns, which redraws the affected region.
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pEditor.Display


            ' bOpStarted records that an operation is open, so the Catch aborts only an operation
            ' this call started.
            pEditor.StartOperation()
            bOpStarted = True



            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClass, pSpatialReference, SelectMode, PF_FeatureCursor)

            'Punkt, Linie oder Flächenlayer
            mouseData = New MouseCursor

            mouseData.SetCursor(2)

            ' Point layers pass pntTypeC; every other geometry type, lines included, passes
            ' fTypeC.
            If LayerUtilities.GetGeometryTypeName(pFeatureClass) = pntTypeC Then
                'Punktlayer
                del = PolygonEditor.ET_QuickDelete(pFeatureCursor, lKoorTransZeile, pInvalidArea, pntTypeC, AppContext.MxApplication)
            Else
                del = PolygonEditor.ET_QuickDelete(pFeatureCursor, lKoorTransZeile, pInvalidArea, fTypeC, AppContext.MxApplication)
            End If

            pInvalidArea.Invalidate(CType(esriScreenCache.esriAllScreenCaches, Short))
            ' Closes the edit operation under this name, making the whole deletion one undoable
            ' step.
            pEditor.StopOperation("Quick Delete Layer...")
            ' Cleared before the table refresh, so a failure there does not abort the operation
            ' that has already stopped.
            bOpStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatureLayer)

        Catch ex As Exception
            ' Rolls back any partial deletions when something fails inside the operation.
            If bOpStarted Then pEditor.AbortOperation()
            Dim errN As String = CStr(Err.Number)
            Dim errDesc As String = Err.Description
            Dim errSource As String = Err.Source

            Dim vbresu As MsgBoxResult = MsgBox("Error # " & errN & ": " & errDesc & " from " & errSource & "Sub_ET_OP_ChangeElementOwner")

        Finally
            ' Finally also runs on each Exit Sub above, so the document, map and cursor are
            ' released on every path, including the early exits.
            ArcObjectHelpers.ET_ReleaseObject((pDoc))
            ArcObjectHelpers.ET_ReleaseObject((pMap))
            ArcObjectHelpers.ET_ReleaseObject((pFeatureCursor))

            pEditor = Nothing
            pActiveView = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing
            pEditLayers = Nothing
            pFeatureLayer = Nothing
            pFeatureClass = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            mouseData = Nothing
            pGeoDataset = Nothing


        End Try

    End Sub


    ''' <summary>
    ''' Only records the latest pointer position in m_SelectRecX1 and m_SelectRecY1; nothing else in
    ''' this class reads them.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)



        Try
            m_SelectRecX1 = X
            m_SelectRecY1 = Y


        Catch ex As Exception
            Dim errN As String = CStr(Err.Number)
            Dim errDesc As String = Err.Description
            Dim errSource As String = Err.Source

            Dim vbresu As MsgBoxResult = MsgBox("Error # " & errN & ": " & errDesc & " from " & errSource & "OnMouseMove")

        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)


    End Sub
End Class
End Namespace
