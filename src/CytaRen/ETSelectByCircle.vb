' Provides an ArcMap tool that selects features of one layer with a circle the user drags on the
' map. OnCreate ties the tool to the hosting application and the editor through AppContext and
' EditorAccess. OnMouseMove records the cursor position, and OnKeyUp uses it to open a layer
' chooser that writes the target layer name into the shared settings. OnMouseDown reads that name
' back and resolves it to a feature layer or to the editor's current layer. It then tracks the
' circle and runs a spatial filter against that layer's selection.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports System.Drawing
Imports System.Windows.Forms
Imports CogoTools

Namespace CytaRen

    <ComClass(ETSelectByCircle.ClassId, ETSelectByCircle.InterfaceId, ETSelectByCircle.EventsId), _
     ProgId("CytaRen.ETSelectByCircle")> _
    Public NotInheritable Class ETSelectByCircle
        Inherits BaseTool

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "64fc4f71-d1ae-418e-b76b-b92086fff75b"
        Public Const InterfaceId As String = "5e077df8-f758-4b45-9ed0-b95748632f8d"
        Public Const EventsId As String = "d561158c-61db-4c3a-9736-7a1c076438aa"
#End Region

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

        ''' <summary>
        ''' Builds the registry key by formatting a string table entry with the class GUID, then
        ''' adds it to the MxCommands component category so ArcMap lists the tool.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim sKeyDoc As String
            sKeyDoc = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Register(sKeyDoc)
        End Sub

        ''' <summary>
        ''' Removes the same key that ArcGISCategoryRegistration added, so the two must use the same
        ''' string table entry.
        ''' </summary>
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKeyDoc As String
            sKeyDoc = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Unregister(sKeyDoc)

        End Sub
#End Region

        ''' <summary>
        ''' Editor reference set in OnCreate; OnMouseDown fetches its own editor again rather than
        ''' using this field.
        ''' </summary>
        Private m_pEditor As IEditor
        Private WithEvents m_pEditorEvents As Editor

        Private m_ToolEnabled As Boolean
        ''' <summary>
        ''' Last mouse position in device pixels, written by OnMouseMove and read by OnKeyUp to
        ''' place the layer chooser's search envelope.
        ''' </summary>
        Dim m_x As Integer
        Dim m_y As Integer

        Public Sub New()

            MyBase.m_category = StringTable.GetString(71)      'localizable text
            MyBase.m_caption = StringTable.GetString(97387)   'localizable text 
            MyBase.m_message = StringTable.GetString(97387)       'localizable text
            MyBase.m_toolTip = StringTable.GetString(97420)         'localizable text
            MyBase.m_name = StringTable.GetString(97527) 'unique id, non-localizable (e.g. "MyCategory_MyCommand")

            'Einsprungpunkt für das HilfesystemId
            MyBase.m_helpID = 1026
            ' The help file path comes from the shared AppContext, so it must be set before any
            ' tool is constructed.
            MyBase.m_helpFile = AppContext.HelpFilePath

            'hier einen IconString aus einer Ressource erzeugen
            MyBase.m_bitmap = ToolImageResources.select_by_circle

            ' A missing or unreadable cursor resource is swallowed here, and the tool then keeps
            ' the default cursor.
            Try
                Dim memStream As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
                m_cursor = New Cursor(memStream)


            Catch ex As Exception

            End Try
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try

                'Enterprise Lizenzcode prüfen
                '**********Enterprise******************************
                StringTables.Initialize()
                ' If the weighted sum of these four table entries is not 28, the tool is disabled
                ' and returns before any hook or editor state is set.
                If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                    'Lizenzversletzung
                    m_enabled = False
                    Return
                End If

                ' A null hook leaves every field unset and m_enabled untouched.
                If Not hook Is Nothing Then
                    'an den Haken wird die Application gehängt

                    If TypeOf hook Is IMxApplication Then

                        ' Stores the application globally, because OnKeyUp and OnMouseDown read it
                        ' from AppContext, not from the hook.
                        AppContext.HookApplication = CType(hook, IMxApplication)

                        m_pEditor = EditorAccess.getEditor()
                        m_pEditorEvents = CType(m_pEditor, Editor)


                        m_enabled = m_ToolEnabled

                    Else
                        m_enabled = False
                    End If
                End If


            Catch ex As Exception
                ' Any failure during setup is reported with the category text as the box title,
                ' and the tool is left half initialised.
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            End Try

        End Sub

        ''' <summary>
        ''' Reports the tool as enabled in every state, whatever OnCreate assigned to m_enabled.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Enabled = True
            End Get
        End Property

        ''' <summary>
        ''' Key 83 ('S') opens a chooser for the selection layer, and key 68 ('D') resets the choice
        ''' to the entry that means the current edit layer. Settings are saved after every key
        ''' release, including keys that change nothing.
        ''' </summary>
        Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal Shift As Integer)

            Dim pEnv As IEnvelope = Nothing
            Dim pOrigin As IPoint
            Dim pScreenDisplay As IScreenDisplay = Nothing

            pOrigin = Nothing

            Try

                If keyCode = 83 Then

                    Dim FoundLayer As String

                    Dim curSelectionLayer As String = SettingsAccess.Settings.Selection_Layer
                    Dim cls As New ComboPromptWithFlagsForm

                    pScreenDisplay = AppContext.HookApplication.Display
                    ' Converts the last recorded pixel position into map coordinates; if the mouse
                    ' has not moved over the map yet, m_x and m_y are still 0.
                    pOrigin = pScreenDisplay.DisplayTransformation.ToMapPoint(m_x, m_y)
                    pEnv = pOrigin.Envelope
                    ' The envelope is expanded as a ratio (True), so its size scales with its
                    ' current width and height rather than by fixed map units.
                    pEnv.Expand(1.1, 1.1, True)

                    'Modaldialog anzeigen
                    FoundLayer = cls.getModalResult(StringTable.GetString(96707), StringTable.GetString(96720), curSelectionLayer, pEnv, StringTable.GetString(69472), True, True)

                    'Wert aus Formular in Konfigurationsvariable übertragen
                    If Len(FoundLayer) > 0 Then
                        ' An empty result is not kept; it falls through to the edit-layer entry
                        ' that OnMouseDown recognises.
                        SettingsAccess.Settings.Selection_Layer = FoundLayer
                    Else
                        'falls kein Layer zugewiesen wurde, interessiert der aktive Editierlayer
                        SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                    End If


                ElseIf keyCode = 68 Then

                    'vorhandene Selection purge
                    'momentan wird der aktive Editierlayer benötigt 
                    SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)

                End If
                'Konfigurationsparameter speichern
                SettingsAccess.Settings.Save()

            Catch ex As Exception
                ' The error text is combined with a string table suffix; the result of the box is
                ' not used.
                Dim rc As MsgBoxResult = MsgBox(Err.Description & StringTable.GetString(96796))
            Finally
                pScreenDisplay = Nothing
                pOrigin = Nothing
                pEnv = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' All work happens in OnMouseDown, because TrackNew there holds control until the circle
        ''' is finished.
        ''' </summary>
        Public Overrides Sub OnClick()
        End Sub

        Public Overrides Sub OnMouseDown(ByVal Button As Integer, _
                                         ByVal Shift As Integer, _
                                         ByVal X As Integer, _
                                         ByVal Y As Integer)
            Dim pActiveView As IActiveView = Nothing
            Dim pEditor As ESRI.ArcGIS.Editor.IEditor
            Dim pEnvelope As IEnvelope
            Dim pFC As IFeatureClass
            Dim pFeatureSelection As ESRI.ArcGIS.Carto.IFeatureSelection
            Dim pFLayer As IFeatureLayer
            Dim pGDS As IGeoDataset
            Dim pID As UID = New UID
            Dim pMap As IMap = Nothing
            Dim pMxDoc As IMxDocument = Nothing
            Dim pSpatialReference As ISpatialReference
            Dim selSet As ISelectionSet
            Dim selEvent As ISelectionEvents
            Dim pEditLayers As IEditLayers
            Dim pCurLayer As IFeatureLayer
            Dim pSpFilter As ISpatialFilter
            Dim iSelType As Integer
            Dim pMxApplication As IApplication
            Dim pCircArc As ICircularArc
            Dim pPGon As IPolygon
            Dim pRubberC As IRubberBand
            Dim pSegColl As ISegmentCollection
            Dim pSelLayer As String

            Try
                ' Only pMxDoc, pMap and pActiveView are released in Finally; the other references
                ' are just cleared.
                pEditor = EditorAccess.getEditor()
                pMxApplication = CType(AppContext.HookApplication, IApplication)
                pMxDoc = CType(pMxApplication.Document, IMxDocument)
                pMap = pMxDoc.FocusMap

                ' The focus map is used as the active view, so drawing and refreshes target the
                ' data frame rather than a layout.
                pActiveView = pMap

                'Aktiven Layer für Selektion bestimmen
                pEditLayers = pEditor
                pCurLayer = pEditLayers.CurrentLayer

                'Selection Layer auslesen
                pSelLayer = SettingsAccess.Settings.Selection_Layer

                ' The setting holds either the edit-layer entry or a layer name. The edit-layer
                ' entry requires an active edit session; a name is looked up among the map's
                ' layers.
                Select Case pSelLayer

                    Case StringTable.GetString(96755)

                        If pEditor.EditState = ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then
                            pFLayer = pCurLayer

                        Else
                            Dim rc As MsgBoxResult = MsgBox(StringTable.GetString(96841), MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If

                    Case Else
                        pFLayer = LayerUtilities.getFeatureLayerByName(pSelLayer)

                        ' A stale layer name is replaced by the edit-layer entry and saved, so the
                        ' next click skips the failed lookup. This click falls back to the current
                        ' edit layer if there is one.
                        If pFLayer Is Nothing Then
                            SettingsAccess.Settings.Selection_Layer = StringTable.GetString(96755)
                            SettingsAccess.Settings.Save()
                            If pCurLayer Is Nothing Then
                                Dim rc As MsgBoxResult = MsgBox(StringTable.GetString(96841), MsgBoxStyle.OkOnly)
                                Exit Sub
                            Else
                                ' This fallback does not check the edit state, unlike the
                                ' edit-layer branch above.
                                pFLayer = pCurLayer
                            End If
                        End If
                End Select

                ' Hidden layers are refused with a message, so no selection is made on data the
                ' user cannot see.
                If Not pFLayer.Visible() Then
                    Dim rc As MsgBoxResult = MsgBox(StringTable.GetString(96900), MsgBoxStyle.OkOnly)
                    Exit Sub
                End If

                pFC = pFLayer.FeatureClass
                pGDS = pFC


                pSpatialReference = pGDS.SpatialReference

                pRubberC = New RubberCircle

                ' TrackNew returns Nothing when the user cancels the drag, and the click then ends
                ' without changing the selection.
                pCircArc = pRubberC.TrackNew(pActiveView.ScreenDisplay, Nothing)
                If pCircArc Is Nothing Then
                    Exit Sub
                End If


                ' A single circular arc added to a new polygon closes it, giving a round selection
                ' shape.
                pSegColl = New Polygon
                pSegColl.AddSegment(pCircArc)
                pPGon = pSegColl

                ' Shift value 1 is the Shift key alone; Shift combined with Ctrl or Alt gives
                ' another value and so starts a new selection.
                If Shift = 1 Then
                    iSelType = esriSelectionResultEnum.esriSelectionResultAdd
                Else
                    iSelType = esriSelectionResultEnum.esriSelectionResultNew
                End If

                'get the data frame's extent in world coordinates
                pPGon.SpatialReference = pMap.SpatialReference
                ' The circle is drawn in the map's spatial reference and projected into the
                ' feature class's, so the filter geometry matches the data. The envelope for the
                ' redraw is taken first, so it stays in the map's coordinates.
                pEnvelope = pPGon.Envelope
                pPGon.Project(pSpatialReference)


                'create spatial filter
                pSpFilter = New SpatialFilter
                ' Setting the output spatial reference on the shape field makes returned
                ' geometries use the layer's own coordinates.
                With pSpFilter
                    .GeometryField = pFC.ShapeFieldName
                    .OutputSpatialReference(.GeometryField) = pSpatialReference

                    'spatial relationship property of the spatial filter
                    Select Case Button
                        Case 2
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                        Case Else 'esriSpatialRelIntersects'
                            .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                    End Select

                    .Geometry = pPGon

                End With

                'telling the active view to refresh the selected features
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

                'select feature that fall within the spatial filter and highlight them on the screen
                pFeatureSelection = pFLayer
                ' iSelType is 1 only when the Shift branch above stored the add result; every
                ' other case replaces the selection.
                If iSelType = 1 Then
                    pFeatureSelection.SelectFeatures(pSpFilter, esriSelectionResultEnum.esriSelectionResultAdd, False)
                Else
                    pFeatureSelection.SelectFeatures(pSpFilter, esriSelectionResultEnum.esriSelectionResultNew, False)
                End If

                ' Raising SelectionChanged on the map lets attribute tables and other selection
                ' listeners update after the direct SelectFeatures call.
                selEvent = pMap
                selEvent.SelectionChanged()

                'telling the active view to refresh the selected features
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)
                ' Redraws the geography only inside the circle's envelope, taken in map
                ' coordinates before projection.
                pActiveView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, pEnvelope)

            Catch ex As Exception
                ' The message combines the error number, description and source with string table
                ' separators.
                Dim rc As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(97249))
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                ArcObjectHelpers.ET_ReleaseObject(pActiveView)
                pEditor = Nothing
                pEditLayers = Nothing
                pFLayer = Nothing
                pCurLayer = Nothing
                pFC = Nothing
                pSpatialReference = Nothing
                pGDS = Nothing
                selSet = Nothing
                pFeatureSelection = Nothing
                pSpFilter = Nothing
                pEnvelope = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Only stores the position, with no drawing, so OnKeyUp can work from where the cursor was
        ''' last seen.
        ''' </summary>
        Public Overrides Sub OnMouseMove(ByVal Button As Integer, _
                                         ByVal Shift As Integer, _
                                         ByVal X As Integer, _
                                         ByVal Y As Integer)
            Try
                m_x = X
                m_y = Y

            Catch ex As Exception
                MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(97318))
            End Try
        End Sub

        ''' <summary>
        ''' Left empty, because the circle drag ends inside TrackNew during OnMouseDown.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        End Sub

    End Class

End Namespace
