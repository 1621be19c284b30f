' Provides an ArcMap tool that selects every feature in a target layer that intersects a
' rubber-band line the user draws, adding to the existing selection when Shift is held. The target
' layer comes from the saved setting SettingsAccess.Settings.Selection_Layer. OnKeyUp lets the
' user pick it with S or reset it with D to the sentinel string 96755, which means the editor's
' current layer. OnMouseMove records the cursor position so the S prompt can be given an envelope
' around it. OnMouseDown resolves the layer, tracks the line, runs the spatial query and refreshes
' the view, relying on AppContext.MxApplication having been set by OnCreate.
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.IO
Imports CogoTools

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs

Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt

Namespace CytaRen
<ComClass(ETSelectByPolyline.ClassId, ETSelectByPolyline.InterfaceId, ETSelectByPolyline.EventsId)> _
<ProgId("CytaRen.ETSelectByPolyline")> _
Public NotInheritable Class ETSelectByPolyline
    Inherits BaseTool

#Region "COM GUIDs"
    Public Const ClassId As String = "4643be63-4f98-4fd5-883b-ad825c6bb294"
    Public Const InterfaceId As String = "d2a77b4e-3300-41e9-8bf4-47c07b5a51c4"
    Public Const EventsId As String = "b6b3dd56-40f2-4c98-9079-bc8ca8b14022"
#End Region

    'Application Important Variables
    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As Editor
    Private isOKtoStartQuery As Boolean = False
    ''' <summary>
    ''' Last cursor position in screen pixels, written by OnMouseMove; both values stay 0 until the
    ''' mouse moves with the tool active.
    ''' </summary>
    Private currMouseX, currMouseY As Integer

    ''' <summary>
    ''' Caption, message, tooltip and name come from the string table, while the bitmap and cursor
    ''' come from embedded resources.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.m_category = StringTable.GetString(71)    'localizable text 
        Me.m_caption = StringTable.GetString(97739)   'localizable text
        Me.m_message = StringTable.GetString(97739) 'localizable text
        Me.m_toolTip = StringTable.GetString(97776)    'localizable text 
        Me.m_name = StringTable.GetString(97887)
        'HelpContextID
        m_helpID = 1026
        'HelpFile
        m_helpFile = AppContext.HelpFilePath
        'Bitmap
        m_bitmap = ToolImageResources.select_by_line
        ' The cursor is built from embedded bytes; any failure is swallowed, so construction still
        ' succeeds with m_cursor left unset.
        Try
            Dim pMem As MemoryStream
            Dim strbC As Byte()
            strbC = ToolImageResources.Select_Rect_ET
            pMem = New MemoryStream(strbC)
            m_cursor = New System.Windows.Forms.Cursor(pMem)
        Catch ex As Exception
        End Try
    End Sub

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
        Dim strSuffix As String
        strSuffix = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(strSuffix)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim strSuffix As String
        strSuffix = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(strSuffix)
    End Sub
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            Dim ival As Integer
            StringTables.Initialize()
            ' Same weighted-sum check as the other commands: unless the sum is 28 the tool is
            ' disabled before the editor is looked up.
            ival = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (2 * StringTables.IntTableA(8))
            Select Case ival
                Case 28
                    'OK
                Case Else
                    m_enabled = False
                    Exit Sub
            End Select
            If hook Is Nothing Then
                Exit Sub
            ElseIf TypeOf hook Is IMxApplication Then
                AppContext.MxApplication = CType(hook, IMxApplication)
                ' The editor is cached here, and m_enabled takes isOKtoStartQuery, which is
                ' declared False.
                m_pEditor = EditorAccess.GetEditor()
                m_pEditorEvents = CType(m_pEditor, Editor)
                m_enabled = isOKtoStartQuery
            Else
                m_enabled = False
            End If
            Exit Sub
        Catch ex As Exception
            Dim Response As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            Exit Sub
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = True
        End Get
    End Property

    ''' <summary>
    ''' Key codes are virtual-key values: 83 is S and 68 is D. Any other key falls through to the
    ''' Save below, so the settings are written on every key release that does not throw.
    ''' </summary>
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim newEnvelope As IEnvelope = Nothing
        Dim strSaveMode As String
        Dim pFeatureLayerName As String
        Dim promptForm As ComboPromptWithFlagsForm
        Dim pScreenDisplay As IScreenDisplay = Nothing
        Dim pPoint As IPoint = Nothing
        pPoint = Nothing
        Try
            Select Case keyCode
                Case 83 ' KEY - S , Change featurelayer
                    pFeatureLayerName = SettingsAccess.Settings.Selection_Layer
                    promptForm = New ComboPromptWithFlagsForm
                    pScreenDisplay = AppContext.MxApplication.Display
                    ' Converts the last recorded pixel position to map coordinates; if the mouse
                    ' has not moved yet, this is pixel (0,0).
                    pPoint = pScreenDisplay.DisplayTransformation.ToMapPoint(currMouseX, currMouseY)
                    newEnvelope = pPoint.Envelope
                    ' With asRatio True, the point's envelope is scaled by 1.1 in each direction
                    ' about its centre.
                    newEnvelope.Expand(1.1, 1.1, True)
                    strSaveMode = promptForm.getModalResult(StringTable.GetString(96707), StringTable.GetString(96720), pFeatureLayerName, newEnvelope, StringTable.GetString(69472), True, True)
                    ' A non-empty answer becomes the saved layer name; an empty answer resets the
                    ' setting to the sentinel, which OnMouseDown reads as using the editor's
                    ' current layer.
                    If Len(strSaveMode) > 0 Then
                        SettingsAccess.Settings.Selection_Layer = strSaveMode
                    Else
                        SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                    End If
                    Exit Select
                ' Resetting to the sentinel makes the next selection use the editor's current
                ' layer, which requires an edit session.
                Case 68 ' Set to LAYER_DONT_SELECT
                    SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                Case Else
            End Select
            SettingsAccess.Settings.Save()
        Catch ex As Exception
            ' An exception before Save leaves any in-memory change to Selection_Layer unsaved.
            Dim Response As MsgBoxResult = MsgBox(Err.Description + StringTable.GetString(96796), MsgBoxStyle.OkOnly)
        Finally
            pScreenDisplay = Nothing
            pPoint = Nothing
            newEnvelope = Nothing
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Return
    End Sub

    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        ' Returning True tells ArcMap the right click was handled, so no default context menu
        ' appears while this tool is active.
        Return True
    End Function

    ''' <summary>
    ''' Resolves the target layer, lets the user draw a line, and selects the intersecting features
    ''' in that layer. Every early exit leaves the current selection untouched.
    ''' </summary>
    Public Overrides Sub OnMouseDown(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        Dim pDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pActiveView As IActiveView = Nothing
        Dim pEditLayers As IEditLayers
        Dim pFeatureLayer As IFeatureLayer

        Dim ipRubberband As IRubberBand
        Dim ipNewLine As IPolyline
        Dim pFClass As IFeatureClass

        Dim pFeatureSelection As IFeatureSelection
        Dim gQueryFilter As ISpatialFilter
        Dim pGeoDataSet As IGeoDataset

        Dim pEditor As IEditor
        Dim newEnvelope As IEnvelope

        Dim pVariantID As UID
        Dim pSRSpatialReference As ISpatialReference

        pVariantID = New UID

        Dim pSelectionSet As ISelectionSet
        Dim pSelectionEvents As ISelectionEvents

        Dim pLayer As IFeatureLayer

        Try
            pEditor = EditorAccess.GetEditor()
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pDoc = CType(pApp.Document, IMxDocument)
            pMap = pDoc.FocusMap
            pActiveView = pMap
            pEditLayers = CType(pEditor, IEditLayers)
            pFeatureLayer = pEditLayers.CurrentLayer
            Dim layerName As String
            layerName = SettingsAccess.Settings.Selection_Layer
            ' The sentinel means the editor's current layer, and this case only proceeds while an
            ' edit session is active.
            Select Case layerName
                Case StringTable.GetString(96755)
                    If pEditor.EditState <> esriEditState.esriStateEditing Then
                        MsgBox(StringTable.GetString(96841), MsgBoxStyle.OkOnly, Nothing)
                        Exit Sub
                    End If
                    pLayer = pFeatureLayer
                Case Else
                    ' If a named layer is not found in the map, the setting is reset to the
                    ' sentinel and saved. The code then falls back to the editor's current layer,
                    ' this time without checking the edit state.
                    pLayer = LayerUtilities.GetFeatureLayerByName(layerName)
                    If pLayer Is Nothing Then
                        SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                        SettingsAccess.Settings.Save()
                        If pFeatureLayer Is Nothing Then
                            Dim noLayerResponse As MsgBoxResult = MsgBox(StringTable.GetString(96841), MsgBoxStyle.OkOnly, Nothing)
                            Exit Sub
                        Else
                            pLayer = pFeatureLayer
                        End If
                    End If
            End Select
            ' An invisible layer is refused before any line is tracked.
            If pLayer.Visible = False Then
                Dim Response As MsgBoxResult = MsgBox(StringTable.GetString(96900), MsgBoxStyle.OkOnly)
                Return
            End If

            pFClass = pLayer.FeatureClass
            pGeoDataSet = pFClass
            ' The feature class's spatial reference is needed so the drawn line can be projected
            ' into the layer's coordinate system before querying.
            pSRSpatialReference = pGeoDataSet.SpatialReference

            'Make it into the class we want.
            ipRubberband = New RubberLineClass
            ' The user draws on the active view's screen display; if TrackNew returns Nothing, no
            ' query runs and the selection is unchanged.
            ipNewLine = ipRubberband.TrackNew(pActiveView.ScreenDisplay, Nothing)
            If (ipNewLine Is Nothing) Then
                Exit Sub
            End If

            Dim addToSelection As Integer
            ' Shift is a bit mask, and only the exact value 1 (Shift alone) adds to the selection.
            ' For example, Shift with Ctrl passes 3 and starts a new selection.
            If Shift = 1 Then
                addToSelection = 1
            Else
                addToSelection = 0
            End If

            ' The line is tagged with the map's spatial reference, and its envelope is read before
            ' projection while the line is still in map coordinates. That envelope is what the
            ' final geography refresh uses.
            ipNewLine.SpatialReference = pMap.SpatialReference
            newEnvelope = ipNewLine.Envelope
            ipNewLine.Project(pSRSpatialReference)


            ' CREATE QUERY
            gQueryFilter = New SpatialFilter
            With gQueryFilter
                .GeometryField = pFClass.ShapeFieldName
                ' Returned shapes are given the layer's own spatial reference, matching the
                ' projected query line.
                .OutputSpatialReference(.GeometryField) = pSRSpatialReference
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .Geometry = ipNewLine
            End With

            ' This refresh, made before the selection changes, redraws the old selection area; the
            ' two refreshes after selecting redraw the new selection and the geography within the
            ' line's envelope.
            pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            ' Cast from the feature layer so its selection can be replaced or extended by the
            ' spatial filter.
            pFeatureSelection = pLayer
            ' Handles shift addToSelection
            If addToSelection = 1 Then
                ' SelectionResultEnum
                pFeatureSelection.SelectFeatures(gQueryFilter, esriSelectionResultEnum.esriSelectionResultAdd, False)
            Else
                pFeatureSelection.SelectFeatures(gQueryFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
            End If

            ' Raises the map's SelectionChanged event so that selection listeners learn of the new
            ' result.
            pSelectionEvents = pMap
            pSelectionEvents.SelectionChanged()

            pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, newEnvelope)

            Exit Sub
        Catch ex As Exception
            ' The trailing string-table fragment differs per method, which tells apart where the
            ' error arose.
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(97249), MsgBoxStyle.OkOnly, Nothing)
        Finally
            ' The document, map and active view COM references are released explicitly;
            ' pActiveView is the map itself seen through IActiveView. The remaining references are
            ' only cleared.
            ArcObjectHelpers.ET_ReleaseObject(CObj(pDoc))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMap))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pActiveView))
            pEditor = Nothing
            pEditLayers = Nothing
            pLayer = Nothing
            pFeatureLayer = Nothing
            pFClass = Nothing
            pSRSpatialReference = Nothing
            pGeoDataSet = Nothing
            pSelectionSet = Nothing
            pFeatureSelection = Nothing
            gQueryFilter = Nothing
            newEnvelope = Nothing
        End Try
    End Sub

    Public Overrides Sub OnMouseMove(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        Try
            ' Kept for OnKeyUp, which turns the position into a map point for the layer prompt.
            currMouseX = X
            currMouseY = Y
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(97318), MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(Button As Integer, Shift As Integer, X As Integer, Y As Integer)
        ' The whole selection completes within OnMouseDown, so releasing the button needs no
        ' action.
        Return
    End Sub

End Class
End Namespace
