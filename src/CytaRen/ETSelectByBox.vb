' Implements an ArcMap tool that selects features in one layer by dragging a rectangle on the map.
' OnCreate attaches the editor, and OnMouseMove records the pointer position. OnKeyUp uses that
' position when the S key opens a prompt for choosing the target layer; the choice is saved in the
' shared settings, and D clears it. OnMouseDown reads that saved layer name, falling back to the
' editor's current layer. It then tracks a rubber-band envelope, projects it into the layer's
' spatial reference and applies it as a spatial filter to the layer's selection before refreshing
' the view.
Imports System.Data


Imports System.Runtime.InteropServices


Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports System.Drawing


Imports System.Windows.Forms

Imports CogoTools

Namespace CytaRen
<ComClass(ETSelectByBox.ClassId, ETSelectByBox.InterfaceId, ETSelectByBox.EventsId), _
 ProgId("CytaRen.ETSelectByBox")> _
Public NotInheritable Class ETSelectByBox
    Inherits BaseTool

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "f302e165-14e3-4977-9f4f-494fc6a0b7ac"
    Public Const InterfaceId As String = "78b6afaf-6612-4ec0-9cd3-6449f72ee73d"
    Public Const EventsId As String = "5f82eb15-da73-4f4d-a7a3-4b3b51efcafc"
#End Region

    ''' <summary>
    ''' Editor fetched in OnCreate; the same object is also held as m_pEditorEvents so its events
    ''' can be handled.
    ''' </summary>
    Dim m_pEditor As ESRI.ArcGIS.Editor.IEditor
    WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Dim bEditing As Boolean
    ''' <summary>
    ''' Last pointer position in screen pixels, written by OnMouseMove and read by OnKeyUp to place
    ''' the layer prompt.
    ''' </summary>
    Dim lMouseX As Integer
    Dim lMouseY As Integer

#Region "Component Category Registration"
    ''' <summary>
    ''' Run during COM registration so the tool is added to the ArcMap command category;
    ''' UnregisterFunction removes it again.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces give literal braces, so the key reads HKEY_CLASSES_ROOT\CLSID\{guid}
        ' for this class's GUID.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub
#End Region

    ''' <summary>
    ''' Sets caption, tooltip, help and bitmap that ArcMap shows for the tool.
    ''' </summary>
    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = "Create Feature with horizontal box"
        MyBase.m_message = "Create Feature with horizontal box"
        MyBase.m_toolTip = "Create feature with horizontal box"
        MyBase.m_name = "ET_Create_Feature_with_box"
        MyBase.m_helpID = 1026


        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.select_by_rect

        ' The cursor is built from embedded resource bytes; if that fails, the exception is
        ' swallowed and the tool keeps the default cursor.
        Try
            Dim stream As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            Me.m_cursor = New System.Windows.Forms.Cursor(stream)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs once when ArcMap creates the tool; it stores the application in AppContext so the other
    ''' handlers can reach the display and document.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)  ' hook can be either ArcGIS.framework.IApplication or ESRI.ArcGIS.Controls.IToolbarController(?)
        Try

            StringTables.Initialize()
            ' If the weighted sum of these table entries is not 28, the tool is disabled and the
            ' editor is never attached.
            If (StringTables.IntTableA(5) * 2) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (StringTables.IntTableA(8) * 2) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub
            End If


            ' With a Nothing hook, m_enabled is left as it was and no application is stored.
            If Not hook Is Nothing Then
                ' TryCast yields Nothing for hosts other than ArcMap, which disables the tool in
                ' the Else branch.
                Dim pMxApp As ESRI.ArcGIS.ArcMapUI.IMxApplication = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                If Not pMxApp Is Nothing Then

                    '   EditorExtension - Attach the editor event handler
                    '
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    m_pEditor = EditorAccess.getEditor()
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)

                    MyBase.m_enabled = bEditing
                Else
                    MyBase.m_enabled = False
                End If
            End If


        Catch ex As Exception
            ' Any failure during setup is shown to the user rather than thrown back to the host.
            MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))

        End Try
    End Sub

    ''' <summary>
    ''' Reports the tool as available in every state.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Dim pEnv As IEnvelope = Nothing ' must create the envelope because  .Expand with value TRUE requires envelope as parameter (versus doubles)
        Dim pPointB As IPoint
        Dim pSD As IScreenDisplay = Nothing
        pPointB = Nothing
        Try


            Select Case keyCode

                Case Asc("S")
                    Dim bFoundLayer As String = SettingsAccess.Settings.Selection_Layer
                    Dim pFeatCalc As New ComboPromptWithFlagsForm

                    pSD = AppContext.MxApplication.Display
                    ' Converts the pixel position recorded by OnMouseMove into map coordinates.
                    pPointB = pSD.DisplayTransformation.ToMapPoint(lMouseX, lMouseY)
                    pEnv = pPointB.Envelope
                    ' With asRatio True, width and height are scaled by 1.1 about the centre
                    ' instead of grown by map units.
                    pEnv.Expand(1.1, 1.1, True)

                    ' The current setting is passed in as the default choice, and the name the
                    ' user picks comes back.
                    bFoundLayer = pFeatCalc.getModalResult(StringTable.GetString(96707), "Select layer to have features autoselected from table:", _
                                                   bFoundLayer, pEnv, _
                                                   "Autoselect Feature", True, True)

                    If Len(bFoundLayer) > 0 Then
                        SettingsAccess.Settings.Selection_Layer = bFoundLayer
                    Else
                        SettingsAccess.Settings.Selection_Layer = "<none>"

                    End If

                Case Asc("D")
                    SettingsAccess.Settings.Selection_Layer = "<none>"
            End Select
            ' Persists the setting after every key release, including keys not handled above.
            SettingsAccess.Settings.Save()

        Catch ex As Exception
            MsgBox(Err.Description & " occurred during Select by Point", MsgBoxStyle.OkOnly, Nothing)
        Finally
            pSD = Nothing
            pPointB = Nothing
            pEnv = Nothing
        End Try

    End Sub


    Public Overrides Sub OnClick()

    End Sub

    ''' <summary>
    ''' Any button press starts a rubber-band drag; the button and Shift state then choose the
    ''' spatial rule and the selection mode.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing

        Dim pMap As IMap = Nothing
        Dim pActiveView As IActiveView = Nothing
        Dim pUID As UID = New UIDClass()



        Dim pEditor As IEditor
        Dim pEditLay As ESRI.ArcGIS.Editor.IEditLayers
        Dim pSelSet As ESRI.ArcGIS.Geodatabase.ISelectionSet
        Dim pFeatCurLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeatSel As ESRI.ArcGIS.Carto.IFeatureSelection
        Dim pSpatialFilter As ISpatialFilter

        Dim pGeoDataset As IGeoDataset
        Dim pSelectEvents As ISelectionEvents
        Dim pSpatRef As ISpatialReference
        Dim pEnvCTracker As IEnvelope
        Dim pRubberBand As IRubberBand
        Dim pFeatureLayer As IFeatureLayer
        Try
            'Get the active view from the ArcMap document
            pEditor = EditorAccess.getEditor()
            Dim bBox As Integer
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)

            pMxDocument = CType(pApp.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            pActiveView = pMap
            pEditLay = CType(pEditor, IEditLayers)
            pFeatureLayer = pEditLay.CurrentLayer

            Dim bFoundLayer As String = SettingsAccess.Settings.Selection_Layer
            Select Case (bFoundLayer)
                Case "<none>"
                    Select Case pEditor.EditState
                        Case ESRI.ArcGIS.Editor.esriEditState.esriStateEditing
                            pFeatCurLayer = pFeatureLayer
                        Case Else
                            MsgBox("Layer to have features autoselected is not available." & vbCr & _
                                    "Autoselect will NOT be performed until available layer is set." & vbCr & _
                                    "Click [Pick Layer] then pick layer to be used for calculating from table.", MsgBoxStyle.OkOnly)
                            Exit Sub
                    End Select

                Case Else
                    pFeatCurLayer = LayerUtilities.GetFeatureLayerByName(bFoundLayer)
                    If pFeatCurLayer Is Nothing Then
                        SettingsAccess.Settings.Selection_Layer = "<none>"
                        SettingsAccess.Settings.Save()
                        If pFeatureLayer Is Nothing Then
                            Dim m As MsgBoxResult = MsgBox("Layer to have features autoselected is not available." & vbCr & _
                                        "Autoselect will NOT be performed until available layer is set." & vbCr & _
                                        "Click [Pick Layer] then pick layer to be used for calculating from table.", MsgBoxStyle.OkOnly)
                            Exit Sub
                        End If
                        pFeatCurLayer = pFeatureLayer
                    End If
            End Select

            ' Selection is refused on a hidden layer so the user cannot select features they
            ' cannot see.
            If Not pFeatCurLayer.Visible Then
                Dim m As MsgBoxResult = MsgBox("Layer containing features is not visible." & vbCr & _
                            "Cannot perform task at this time." & vbCr & _
                            "Make layer visible and click edit tool again.", MsgBoxStyle.OkOnly)

                Exit Sub
            End If

            pFeatClass = pFeatCurLayer.FeatureClass

            'Get the spatial reference of the layer
            pGeoDataset = pFeatClass
            ' The layer's spatial reference is needed both to project the box and as the filter's
            ' output reference.
            pSpatRef = pGeoDataset.SpatialReference

            'Draw/Select Extent box
            pRubberBand = New ESRI.ArcGIS.Display.RubberEnvelope
            ' TrackNew blocks until the drag ends and returns Nothing if it was cancelled, which
            ' ends the handler quietly.
            pEnvCTracker = pRubberBand.TrackNew(pMxDocument.ActiveView.ScreenDisplay, Nothing)
            If pEnvCTracker Is Nothing Then
                Exit Sub
            Else
                ' Shift value 1 (Shift key held) adds to the existing selection; otherwise the
                ' selection is replaced.
                If Shift = 1 Then
                    bBox = 1
                Else
                    bBox = 0
                End If
            End If

            'Set the spatial reference of the envelope coming from the display to be the same as the layer
            pEnvCTracker.SpatialReference = pMap.SpatialReference
            ' A copy is taken in map coordinates before projecting, so the final refresh can use
            ' the box as drawn on the map.
            Dim pMapEnv As IEnvelope = CType(CType(pEnvCTracker, IClone).Clone(), IEnvelope)
            ' Projects in place into the layer's reference so the filter geometry matches the
            ' feature class coordinates.
            pEnvCTracker.Project(pSpatRef)

            'Create a spatial filter and set it's geometry to the extent envelope
            pSpatialFilter = New SpatialFilter
            With pSpatialFilter
                .GeometryField = pFeatClass.ShapeFieldName

                .set_OutputSpatialReference(.GeometryField, pSpatRef)
                ' Button 2 (right button) selects only features wholly inside the box; other
                ' buttons select anything touching it.
                If Button = 2 Then

                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else

                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
                .Geometry = pEnvCTracker
            End With

            ' Invalidates the old selection drawing before it is changed; the second call after
            ' selecting redraws the new one.
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)


            'Select the features based on the spatial filter
            pFeatSel = pFeatCurLayer
            If bBox = 1 Then
                pFeatSel.SelectFeatures(pSpatialFilter, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultAdd, False)
            Else
                pFeatSel.SelectFeatures(pSpatialFilter, ESRI.ArcGIS.Carto.esriSelectionResultEnum.esriSelectionResultNew, False)
            End If

            ' Raises SelectionChanged on the map so listeners such as the editor see the new
            ' selection.
            pSelectEvents = pMap
            pSelectEvents.SelectionChanged()
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeoSelection, Nothing, Nothing)

            ' Redraws geography only within the map-space box copied before projection.
            pActiveView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography, Nothing, pMapEnv)
        Catch ex As Exception

            MsgBox("Error Num " & CStr(Err.Number) & " " & Err.Description & " " & Err.Source & "Occurred While Attempting to create trace feature", MsgBoxStyle.OkOnly, Nothing)
        Finally
            ' Releases the COM references for the document, map and view; the rest are only set to
            ' Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pActiveView)
            pEditor = Nothing
            pEditLay = Nothing
            pFeatCurLayer = Nothing
            pFeatureLayer = Nothing
            pFeatClass = Nothing
            pSpatRef = Nothing
            pGeoDataset = Nothing
            pRubberBand = Nothing
            pSelSet = Nothing
            pFeatSel = Nothing
            pSpatialFilter = Nothing
            pEnvCTracker = Nothing

        End Try
    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try


            ' Only the latest position is kept; OnKeyUp reads it when S is pressed.
            lMouseX = X
            lMouseY = Y

        Catch ex As Exception
            MsgBox("Error Num " & CStr(Err.Number) & " " & Err.Description & " " & Err.Source & "OnMouseMove")
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

End Class
End Namespace
