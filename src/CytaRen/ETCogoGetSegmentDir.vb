Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcMapUI
Imports CogoTools

Namespace CytaRen
<ComClass(ETCogoGetSegmentDir.ClassId, ETCogoGetSegmentDir.InterfaceId, ETCogoGetSegmentDir.EventsId), _
 ProgId("CytaRen.ETCogoGetSegmentDir")> _
Public NotInheritable Class ETCogoGetSegmentDir : Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "a6290525-670a-471e-9eaf-1bc19da176ba"
    Public Const InterfaceId As String = "4016b9f9-4450-4b22-b32c-eb585819edae"
    Public Const EventsId As String = "ab5a9ef3-712c-42db-92d2-99000d723433"
#End Region

    Private m_editor As IEditor
    Private WithEvents m_pEditorEvents As Editor
    Private WithEvents m_pActiveViewEvents As Map
    Private m_EditEnabled As Boolean
    Private m_MenuName As String
    Private m_pActiveView As IActiveView
    Private m_displayTrans As IDisplayTransformation
    Private m_pScreenDisplay As IScreenDisplay
    Private m_curX As Integer
    Private m_curY As Integer
    Private m_Mouse_Tracking As Boolean

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The registration key is built by formatting the class GUID into a string-table template.
        ' Unregistration must build the same key.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(4914)
        MyBase.m_message = StringTable.GetString(4953)
        MyBase.m_toolTip = StringTable.GetString(4953)
        MyBase.m_name = StringTable.GetString(4914)
        MyBase.m_helpID = 1009
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.select_inverse

        Try
            Dim pStream As New IO.MemoryStream(ToolImageResources.sel_new1)
            ' If the cursor resource fails to load, the error is ignored and the tool keeps the
            ' default cursor.
            m_cursor = New System.Windows.Forms.Cursor(pStream)
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The tool stays disabled unless this weighted sum of table entries equals exactly 28.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Return
            End If

            ' A missing hook leaves the enabled state untouched.
            If Not hook Is Nothing Then
                Dim pMxAppl As IMxApplication = TryCast(hook, IMxApplication)
                If Not pMxAppl Is Nothing Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_editor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)
                    ' When the editor is not editing at creation, m_EditEnabled keeps its default
                    ' False.
                    If m_editor.EditState = esriEditState.esriStateEditing Then
                        m_EditEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
                    End If
                    MyBase.m_enabled = m_EditEnabled
                Else
                    MyBase.m_enabled = False
                End If

            End If
        Catch ex As Exception
            Dim res As MsgBoxResult = MsgBox(Err.Description, , StringTable.GetString(71))
        End Try

    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' The framework's enabled state comes only from m_EditEnabled, which is recomputed at
            ' the start and stop of each edit operation.
            Return m_EditEnabled
        End Get
    End Property

    ''' <summary>
    ''' If the check fails at the start of an operation, the tool is disabled.
    ''' </summary>
    Private Sub pEditorEvents_OnStartOperation() Handles m_pEditorEvents.OnStartOperation
        Try

            m_EditEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            m_EditEnabled = False
            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                                             StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), , Nothing)
        End Try
    End Sub

    Private Sub pEditorEvents_OnStopOperation() Handles m_pEditorEvents.OnStopOperation
        Try
            ' If this check fails, the previous m_EditEnabled value is kept.
            m_EditEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                                             StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), , Nothing)
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_AfterDraw(ByVal Display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            Select Case m_MenuName
                Case StringTable.GetString(94)
                    ' The Refresh raises another AfterDraw. Switching m_MenuName away from the
                    ' matched value keeps that next draw from refreshing again.
                    m_pActiveView.Refresh()
                    m_MenuName = StringTable.GetString(101)
            End Select
        Catch ex As Exception
            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                                             StringTable.GetString(357) & Err.Source & StringTable.GetString(4644), , Nothing)
        End Try
    End Sub


    Public Overrides Sub OnClick()

        Dim pMxApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pDoc As IMxDocument = CType(pMxApp.Document, IMxDocument)
        ' The active view and screen display are cached only here, so AfterDraw relies on the tool
        ' having been clicked first. Hooking the focus map's events also happens at this point.
        m_pActiveView = CType(pDoc.FocusMap, IActiveView)
        m_displayTrans = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pDoc.FocusMap, Map)
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

    End Sub

    Public Overloads Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True marks the right-click as handled, so the framework shows no default
        ' context menu.
        OnContextMenu = True
    End Function

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDoc As IMxDocument = Nothing
        Dim pFLyr As IFeatureLayer
        Dim pMap As IMap = Nothing
        Dim pFeatCls As IFeatureClass = Nothing
        Dim pFeatCursor As IFeatureCursor = Nothing
        Dim pEditor As IEditor
        Dim pActiveView As IActiveView
        Dim pEnv As IEnvelope
        Dim pRubberEnv As IRubberBand
        Dim pEditLayers As IEditLayers
        Dim pGeoDataset As IGeoDataset
        Dim pSpaRefFact As ISpatialReferenceFactory
        Dim pSpatialRef As ISpatialReference
        Dim pInvalidArea As IInvalidArea
        Dim status As Boolean
        Dim sketchStatus As Integer
        Dim pMCursor As IMouseCursor
        Try
            pEditor = EditorAccess.GetEditor()
            m_Mouse_Tracking = True
            Dim pMxApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = CType(pMxApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            Dim pFMapSpaRef As ISpatialReference = pMap.SpatialReference
            pActiveView = CType(pMap, IActiveView)
            pEditLayers = CType(m_editor, IEditLayers)
            Dim pMouse_PointMap As IPoint = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnv = pMouse_PointMap.Envelope
            ' A point's envelope has zero width and height, so a ratio expand would leave it
            ' empty. Expanding by absolute amounts gives a box twice the search tolerance on each
            ' side; for example, a tolerance of 5 gives a 10 by 10 box.
            pEnv.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)
            pEditLayers = CType(m_editor, IEditLayers)
            pFLyr = pEditLayers.CurrentLayer
            pFeatCls = pFLyr.FeatureClass
            pGeoDataset = CType(pFeatCls, IGeoDataset)
            pSpatialRef = pGeoDataset.SpatialReference
            ' project the envelope that we got above to the coordinate reference system used for this feature class

            pEnv.SpatialReference = pFMapSpaRef
            ' The map's spatial reference is assigned first so that Project knows which system it
            ' is converting from. The search then runs in the feature class's own coordinates.
            pEnv.Project(pSpatialRef)

            ' Any status other than 1 beeps and ends the click before the precision fields or the
            ' selection are read.
            sketchStatus = LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatCls, pSpatialRef, StringTable.GetString(266))
            If sketchStatus <> 1 Then
                Beep()
                Return
            End If
            ' The precision text boxes live on the extension host, so without it there is nothing
            ' to read them from.
            If AppContext.ExtensionHost Is Nothing Then Exit Sub

            Dim digprec As Integer
            If IsNumeric(AppContext.ExtensionHost.TxtLPrec.Text) = True Then
                digprec = CType(AppContext.ExtensionHost.TxtLPrec.Text, Integer)
            Else
                digprec = 2
            End If

            Dim angprec As Integer
            ' Text that is not numeric falls back to 2 places. Numeric text with decimals is
            ' rounded to an Integer, so "2.7" becomes 3.
            If IsNumeric(AppContext.ExtensionHost.TxtAPrec.Text) = True Then
                angprec = CType(AppContext.ExtensionHost.TxtAPrec.Text, Integer)
            Else
                angprec = 2
            End If
            pFeatCursor = LayerUtilities.ET_SearchByGeometry(pEnv, pFeatCls, pSpatialRef, StringTable.GetString(266), StringTable.GetString(474))

            ' want only one feature to be selected
            Dim pFeat As IFeature = pFeatCursor.NextFeature
            ' Only the first feature from the cursor is used, and any others under the box are
            ' ignored. ShapeCopy hands the direction function a copy rather than the feature's
            ' stored shape.
            If (pFeat Is Nothing) = False Then
                Dim pResultShp As IGeometry = pFeat.ShapeCopy

                status = CogoFunctions.Cogo_GetSegmentDir(pResultShp, pMouse_PointMap, angprec)
            End If
        Catch ex As Exception
            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                                             StringTable.GetString(357) & Err.Source & StringTable.GetString(4711), , Nothing)
        Finally
            ' This runs on the early Return and Exit Sub paths too, so the document, map and
            ' cursor are released on every exit.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)
            pEditor = Nothing
            pActiveView = Nothing
            pEnv = Nothing
            pRubberEnv = Nothing
            pEditLayers = Nothing
            pFLyr = Nothing
            pFeatCls = Nothing
            pSpatialRef = Nothing
            pInvalidArea = Nothing
            pMCursor = Nothing
            pGeoDataset = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_curX = X
            m_curY = Y

        Catch ex As Exception
            Dim res As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & _
                                             StringTable.GetString(357) & Err.Source & StringTable.GetString(4754), , Nothing)
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pBar As ICommandBar
        Dim pDoc As IDocument
        Dim pUID3 As UID = New UIDClass()
        Try
            Dim pMxApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pDoc = pMxApp.Document
            ' When the named bar does not exist, mouse-up does nothing.
            pBar = CType(pDoc.CommandBars.Find(StringTable.GetString(4813), False, False), ICommandBar)
            If pBar Is Nothing Then Exit Sub

            Dim pcommanditem As ICommandItem
            Dim uid As New UID
            uid.Value = StringTable.GetString(4840)
            pcommanditem = pBar.Find(uid, False)
            ' The item is deleted only if it is found. The bar is then refreshed so the removal
            ' shows at once.
            If Not (pcommanditem Is Nothing) Then
                pcommanditem.Delete()
                CType(pBar, ICommandItem).Refresh()
            End If
        Catch ex As Exception
            MsgBox(Err.Description & StringTable.GetString(4907), , Nothing)
        End Try

    End Sub

    Private Sub CogoGetSegmentDirOnClick()

    End Sub

End Class
End Namespace
