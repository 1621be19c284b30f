' An ArcMap tool that selects features inside a polygon the user draws on the map. A mouse press
' starts a rubber-band polygon, which is projected into the target layer's spatial reference and
' used as an intersects spatial filter. The target layer comes from the persisted Selection_Layer
' setting; when that setting equals the sentinel string StringTable 96755, the editor's current
' layer is used, but only during an edit session. While the tool is active, S opens a prompt to
' pick the layer and D resets the setting to the sentinel. OnMouseMove records the cursor position
' that OnKeyUp later uses to place the prompt envelope.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Display
Imports System.Windows.Forms
Imports System.IO
Imports CogoTools

Namespace CytaRen
<ComClass(ETSelectByPolygon.ClassId, ETSelectByPolygon.InterfaceId, ETSelectByPolygon.EventsId), ProgId("CytaRen.ETSelectByPolygon")> _
Public NotInheritable Class ETSelectByPolygon
    Inherits BaseTool

    ''' <summary>
    ''' COM identities consumed by the ComClass attribute; changing them changes how ArcMap finds
    ''' and registers the tool.
    ''' </summary>
    Public Const ClassId As String = "32249699-6736-48fd-8f55-367892658f41"
    Public Const InterfaceId As String = "a4234a63-47ba-4d96-98c5-4fa28a374ca3"
    Public Const EventsId As String = "87abeedc-484e-4c9e-963d-1fe1c204e4af"

    Dim m_editor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Dim m_isEnabled As Boolean
#Region "COM Registration Function(s)"
    <ComVisible(False), ComRegisterFunction()> _
     Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)

        Dim regKey As String
        ' The key format comes from StringTable entry 1 with the type GUID inserted, and
        ' registration and unregistration must build the identical key.
        regKey = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)

        Dim regKey As String
        regKey = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region
#End Region

    'A class constructor for creating a toolbar item
    Public Sub New()

        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(97560)
        MyBase.m_message = StringTable.GetString(97560)
        MyBase.m_toolTip = StringTable.GetString(97595)
        MyBase.m_name = StringTable.GetString(97704)
        MyBase.m_helpID = 1026
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.select_by_polygon

        ' The cursor is loaded from embedded resource bytes; if loading throws, the exception is
        ' swallowed and the tool keeps the default cursor.
        Try
            Dim oStream As New MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New Cursor(oStream)
        Catch ex As Exception
        End Try
    End Sub

    '<summary>Occurs when this command is created</summary>
    '<param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The tool stays enabled only when this weighted sum of table entries equals 28;
            ' otherwise it disables itself and returns before storing the hook.
            Dim productCode As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If productCode <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' With a null hook nothing is stored and m_enabled keeps whatever value it already
            ' had.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    ' Later handlers read the display and document through
                    ' AppContext.MxApplication, so OnKeyUp and OnMouseDown depend on OnCreate
                    ' having run with an IMxApplication hook.
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_editor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)
                    MyBase.m_enabled = m_isEnabled
                Else
                    MyBase.m_enabled = False
                End If

            End If
        Catch ex As Exception
            MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' ArcMap queries this to decide whether the tool is clickable; it returns True in every case,
    ''' so the m_enabled values set in OnCreate have no effect on it.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim By_Filter_SQL As String
        Dim pEnv As IEnvelope = Nothing
        Dim pPoint As IPoint = Nothing
        Dim v_Display As ESRI.ArcGIS.Display.IScreenDisplay = Nothing
        pPoint = Nothing

        Try
            If keyCode = Keys.S Then
                Dim Selection_Layer_Name As String
                Selection_Layer_Name = SettingsAccess.Settings.Selection_Layer
                Dim myForm As New ComboPromptWithFlagsForm
                v_Display = AppContext.MxApplication.Display
                ' Converts the last pixel position saved by OnMouseMove into map units. A point's
                ' envelope has zero width and height, so expanding it by a ratio of 1.1 still
                ' leaves a point-sized envelope at the cursor, and that envelope is handed to the
                ' prompt form.
                pPoint = v_Display.DisplayTransformation.ToMapPoint(m_mouseX, m_mouseY)
                pEnv = pPoint.Envelope
                pEnv.Expand(1.1, 1.1, True)
                By_Filter_SQL = myForm.getModalResult(StringTable.GetString(96707), StringTable.GetString(96720), Selection_Layer_Name, pEnv, StringTable.GetString(69472), True, True)
                ' An empty prompt result resets the setting to the sentinel, meaning the current
                ' edit layer; any other returned text is stored as the layer name.
                If Len(By_Filter_SQL) = 0 Then
                    SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                Else
                    SettingsAccess.Settings.Selection_Layer = By_Filter_SQL
                End If
            ElseIf keyCode = Keys.D Then
                SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
            End If

            ' Settings are saved after every key release, including keys other than S and D that
            ' changed nothing.
            SettingsAccess.Settings.Save()

        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(96796), , Nothing)
        Finally
            v_Display = Nothing
            pPoint = Nothing
            pEnv = Nothing
        End Try
    End Sub

    Public Overrides Sub OnClick()
    End Sub
    ''' <summary>
    ''' Returning True tells ArcMap the right click was handled, so no context menu is shown while
    ''' this tool is active.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim v_doc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim v_Av As ESRI.ArcGIS.Carto.IActiveView = Nothing
        Dim v_Map As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim v_EditLayers As ESRI.ArcGIS.Editor.IEditLayers
        v_Map = Nothing
        v_Av = Nothing

        Dim v_uid As UID = New UIDClass
        Dim v_Editor As IEditor
        Dim v_SelectionSet As ISelectionSet
        Dim v_SelectionEvents As ISelectionEvents

        Dim EditLayer As ESRI.ArcGIS.Carto.IFeatureLayer = Nothing
        Dim currentEditLayer As ESRI.ArcGIS.Carto.IFeatureLayer = Nothing

        Dim l_FeatureClass As IFeatureClass
        Dim Target_Spatial_Reference As ISpatialReference
        Dim v_GeoDataset As IGeoDataset
        Dim v_FeatureSelection As IFeatureSelection
        Dim crossSpatialFilter As ISpatialFilter
        Dim Env_Exp As IEnvelope

        Try
            v_Editor = EditorAccess.GetEditor()
            Dim v_App As IApplication = CType(AppContext.MxApplication, IApplication)
            v_doc = CType(v_App.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            v_Map = v_doc.FocusMap
            v_Av = CType(v_Map, IActiveView)

            ' The editor is cast to IEditLayers only to read its current layer, which is read
            ' whether or not an edit session is running.
            v_EditLayers = v_Editor
            currentEditLayer = v_EditLayers.CurrentLayer
            Dim Selection_Layer_Name As String
            Selection_Layer_Name = SettingsAccess.Settings.Selection_Layer


            ' The sentinel means "use the current edit layer", which is accepted only while
            ' editing; otherwise the user is told and nothing is selected.
            If Selection_Layer_Name = StringTable.GetString(96755) Then
                If v_Editor.EditState = esriEditState.esriStateEditing Then
                    EditLayer = currentEditLayer
                Else
                    Dim result As MsgBoxResult = MsgBox(StringTable.GetString(96841), , Nothing)
                    Exit Sub
                End If
            Else
                ' If the named layer is not in the map, the setting falls back to the sentinel and
                ' is saved, and the current edit layer is used if one exists, without checking the
                ' edit state.
                EditLayer = LayerUtilities.GetFeatureLayerByName(Selection_Layer_Name)
                If EditLayer Is Nothing Then
                    SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                    SettingsAccess.Settings.Save()
                    If currentEditLayer Is Nothing Then
                        Dim result As MsgBoxResult = MsgBox(StringTable.GetString(96841), , Nothing)
                        Exit Sub
                    Else
                        EditLayer = currentEditLayer
                    End If
                End If
            End If

            ' A hidden layer stops the tool before any polygon is drawn.
            If EditLayer.Visible = False Then
                MsgBox(StringTable.GetString(96900), , Nothing)
                Exit Sub
            End If

            l_FeatureClass = EditLayer.FeatureClass
            v_GeoDataset = l_FeatureClass
            ' The feature class's spatial reference is the target both for projecting the drawn
            ' polygon and for the filter's output shapes.
            Target_Spatial_Reference = v_GeoDataset.SpatialReference

            Dim rectangle As New RubberPolygon
            Dim v_nPoly As IPolygon

            ' TrackNew runs the interactive rubber-band drawing on the screen display and returns
            ' Nothing if the user cancels, in which case the selection is left unchanged.
            v_nPoly = rectangle.TrackNew(v_Av.ScreenDisplay, Nothing)

            If v_nPoly Is Nothing Then Exit Sub
            Dim Where_Cond_Num As Integer

            ' The Shift mask is a bit set (1 Shift, 2 Ctrl, 4 Alt), so only Shift alone adds to
            ' the selection; for example Shift+Ctrl gives 3, which makes a new selection.
            If Shift = 1 Then
                Where_Cond_Num = 1
            Else
                Where_Cond_Num = 0
            End If

            ' The tracked polygon is in map coordinates, so it is tagged with the map's reference
            ' before projecting. Env_Exp is captured before the projection so it stays in map
            ' units for the redraw at the end.
            v_nPoly.SpatialReference = v_Map.SpatialReference
            Env_Exp = v_nPoly.Envelope
            v_nPoly.Project(Target_Spatial_Reference)


            'Spatial Filter
            crossSpatialFilter = New SpatialFilter
            With crossSpatialFilter
                .GeometryField = l_FeatureClass.ShapeFieldName
                ' Setting the output reference on the shape field makes geometries returned
                ' through this filter come back in the layer's reference.
                .OutputSpatialReference(.GeometryField) = Target_Spatial_Reference
                .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                .Geometry = v_nPoly
            End With

            'Select by Polygon
            v_Av.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

            v_FeatureSelection = EditLayer
            ' Add merges the intersecting features into the layer's existing selection and New
            ' replaces it; the False argument selects every match rather than just one.
            If Where_Cond_Num = 1 Then
                v_FeatureSelection.SelectFeatures(crossSpatialFilter, esriSelectionResultEnum.esriSelectionResultAdd, False)
            Else
                v_FeatureSelection.SelectFeatures(crossSpatialFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
            End If

            ' Raising SelectionChanged on the map notifies selection listeners before the view
            ' redraws the selection over the whole view and the geography only within the
            ' polygon's envelope.
            v_SelectionEvents = v_Map
            v_SelectionEvents.SelectionChanged()
            v_Av.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
            v_Av.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Env_Exp)

        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(97249), , Nothing)
        Finally

            ' Document, map and view are released through the COM helper; the remaining locals are
            ' only cleared.
            ArcObjectHelpers.ET_ReleaseObject(v_doc)
            ArcObjectHelpers.ET_ReleaseObject(v_Map)
            ArcObjectHelpers.ET_ReleaseObject(v_Av)
            v_Editor = Nothing
            v_EditLayers = Nothing
            EditLayer = Nothing
            currentEditLayer = Nothing
            l_FeatureClass = Nothing
            Target_Spatial_Reference = Nothing
            v_GeoDataset = Nothing
            v_SelectionSet = Nothing
            v_FeatureSelection = Nothing
            crossSpatialFilter = Nothing
            Env_Exp = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Last cursor position in device pixels, updated on every move; before the first move both are
    ''' 0, so an S pressed then places the prompt envelope at the display origin.
    ''' </summary>
    Dim m_mouseX As Integer
    Dim m_mouseY As Integer
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_mouseX = X
            m_mouseY = Y
        Catch ex As Exception
            Dim result As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(97318), , Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' All selection work completes inside OnMouseDown through TrackNew, so nothing remains to do
    ''' on mouse up.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
