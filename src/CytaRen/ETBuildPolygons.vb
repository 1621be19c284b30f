' Implements an ArcMap editor command that builds polygons into the layer currently being edited,
' using a source layer chosen in a dialog. Enablement is cached from the editor's start and stop
' editing events through LayerUtilities.IsValidEditLayer, so OnCreate must hook the editor before
' those events can arrive. OnClick resolves a default source layer name from the settings and lets
' the user confirm or change it. It then reads that layer's XY tolerance and runs
' PolygonEditor.ET_BuildPolygonRun inside a single edit operation. Afterwards it repaints the
' changed area and refreshes the edit layer's table windows.
Option Explicit On
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports CogoTools

Namespace CytaRen
<ComClass(ETBuildPolygons.ClassId, ETBuildPolygons.InterfaceId, ETBuildPolygons.EventsId), _
 ProgId("CytaRen.ETBuildPolygons")> _
Public NotInheritable Class ETBuildPolygons
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand


#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "72e040b1-5ecc-4845-993d-4dd08b542324"
    Public Const InterfaceId As String = "86e919a4-282c-4d35-b473-d98e9ae53ad7"
    Public Const EventsId As String = "354ad4bd-8fa0-4c89-a2d5-24ceaba75c6f"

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

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Dim m_pEditor As IEditor
    ''' <summary>
    ''' Declared WithEvents so that assigning the editor in OnCreate subscribes the StartEditing and
    ''' StopEditing handlers.
    ''' </summary>
    Dim WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Written only by the editing event handlers; it stays False until the first such event.
    ''' </summary>
    Dim ETBoolean_EnableState As Boolean


    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71) 'localizable text
        m_caption = StringTable.GetString(13117) 'localizable text
        m_message = StringTable.GetString(24739)
        m_toolTip = StringTable.GetString(24739)
        m_name = "ET_BuildPolygons"
        m_helpID = 1002
        m_helpFile = AppContext.HelpFilePath
        m_checked = False

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'disable if the extension is not licensed
            StringTables.Initialize()
            ' Same weighted-sum gate as the other commands; on a mismatch the command stays
            ' disabled and the editor is never hooked.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    'get the hook to the app
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    'get the hook to the editor
                    m_pEditor = EditorAccess.GetEditor()
                    'register the editor with the event sink
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    ' At this point the flag holds whatever the last editing event set, and False
                    ' if none has fired.
                    m_enabled = ETBoolean_EnableState
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As System.Exception
            Dim res_box As Microsoft.VisualBasic.MsgBoxResult
            res_box = MsgBox(Err.Description, , StringTable.GetString(71))
        End Try
    End Sub


    ''' <summary>
    ''' Returns the cached flag without re-checking layers, so enablement changes only when editing
    ''' starts or stops.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return ETBoolean_EnableState
        End Get
    End Property

    Private Sub ETBuildPolygons_StartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            'enable command
            ETBoolean_EnableState = LayerUtilities.IsValidEditLayer("ET_FeatureClass_Temp_Polygons", False, False)

        Catch ex As Exception
            ETBoolean_EnableState = False
            Dim Msgbox_Result As MsgBoxResult
            Msgbox_Result = MsgBox("AN ERROR has occurred!" & vbCrLf & _
    "Error Number : " & Err.Number & "     " & vbCrLf & _
    "Description    : " & Err.Description & "     " & vbCrLf & _
    "Source   : " & Err.Source & "     ", , Nothing)
        End Try


    End Sub

    Private Sub ETBuildPolygons_StopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            'disable command
            ETBoolean_EnableState = LayerUtilities.IsValidEditLayer("ET_FeatureClass_Temp_Polygons", False, False)
        Catch ex As Exception
            MsgBox("AN ERROR has occurred!" & vbCrLf & _
            "Error Number : " & Err.Number & "     " & vbCrLf & _
            "Description    : " & Err.Description & "     " & vbCrLf & _
            "Source   : " & Err.Source & "     ", , Nothing)
        End Try


    End Sub

    Public Overrides Sub OnClick()
        Dim pEditLayers As IEditLayers = Nothing
        Dim pIndividualFence As IEnvelope

        Dim pFeatLayer As IFeatureLayer
        Dim pFeatClass As IFeatureClass
        Dim pGeoDataSet As IGeoDataset
        Dim pMap As IMap = Nothing
        Dim pMxDoc As IMxDocument = Nothing

        Dim pMouseC As IMouseCursor
        Dim Msgbox_Result As MsgBoxResult

        Dim AppHk As IApplication

        Dim pInvArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim bool_OperationStarted As Boolean = False
        Try
            AppHk = CType(AppContext.MxApplication, IApplication)

            pMxDoc = CType(AppHk.Document, IMxDocument)

            Dim pSpatRef As ISpatialReference
            Dim pTemp_SpatialRef As ISpatialReference
            pMap = pMxDoc.FocusMap
            pTemp_SpatialRef = pMap.SpatialReference

            'use the visible extent as fence
            pIndividualFence = pMxDoc.ActiveView.Extent
            pEditLayers = CType(m_pEditor, IEditLayers)
            'get the layer being edited
            pFeatLayer = pEditLayers.CurrentLayer 'is the working layer active?
            pFeatClass = pFeatLayer.FeatureClass

            Dim boll_DrawRect As Boolean

            boll_DrawRect = False
            Select Case pFeatClass.ShapeType
                Case esriGeometryType.esriGeometryPolygon
                    boll_DrawRect = True
            End Select
            pGeoDataSet = CType(pFeatClass, IGeoDataset)
            pSpatRef = pGeoDataSet.SpatialReference


            Dim dbl_Count As Double 'total number of polygons

            Dim ET_Layer_Name_Polygons As String
            Dim ET_UseSizeCriterion_Polygons As Short
            Dim ETBoolean_ResultsOK As Boolean

            Dim ETBuildPoly As ComboPromptWithFlagsForm
            ETBuildPoly = New ComboPromptWithFlagsForm

            Dim Temp_Layer_Name As String
            Dim pFeatLayerCat As IFeatureLayer
            Dim pFeatLayerTarget As IFeatureLayer
            Dim pFeatClassCat As IFeatureClass
            ' The default source name comes from the Source_Layer setting; "NONE" or a name with
            ' no matching layer falls back to string-table entry 24661.
            Temp_Layer_Name = SettingsAccess.Settings.Source_Layer
            If Temp_Layer_Name = "NONE" Then
                Temp_Layer_Name = StringTable.GetString(24661)
            End If
            pFeatLayerCat = LayerUtilities.GetFeatureLayerByName(Temp_Layer_Name)
            If pFeatLayerCat Is Nothing Then
                Temp_Layer_Name = StringTable.GetString(24661)
            End If

            ' The dialog starts with the default name and returns the layer name the user
            ' confirms.
            ET_Layer_Name_Polygons = CStr(ETBuildPoly.getModalResult("Polygone erstellen", StringTable.GetString(9579), Temp_Layer_Name, pIndividualFence, "Originalfläche belassen?", False, True))

            ' An empty result skips this check and is caught by the lookup below.
            If Len(ET_Layer_Name_Polygons) > 0 Then
                pFeatLayerTarget = LayerUtilities.GetFeatureLayerByName(ET_Layer_Name_Polygons)
                If pFeatLayerTarget Is Nothing Then
                    Exit Sub
                End If
            End If
            If Temp_Layer_Name = "NONE" Then
                Msgbox_Result = MsgBox("Es wurde kein Source-Layer für die Polygonumringerstellung angegeben!", MsgBoxStyle.OkOnly, Nothing)
                Exit Sub
            End If
            ' pFeatLayerCat is re-resolved from the dialog's choice, so the run uses the confirmed
            ' layer rather than the default; an empty or unknown name shows the message and exits
            ' before any edit starts.
            pFeatLayerCat = LayerUtilities.GetFeatureLayerByName(ET_Layer_Name_Polygons)
            If pFeatLayerCat Is Nothing Then
                Msgbox_Result = MsgBox("Die Layerdefinition im Extension-Menue ist ungültig!", MsgBoxStyle.OkOnly, Nothing)
                Exit Sub
            End If
            pFeatClassCat = pFeatLayerCat.FeatureClass
            ' Despite its name, dbl_Count holds the chosen layer's XY tolerance and is passed to
            ' the build as that value.
            dbl_Count = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeatClassCat)
            ' The Priority setting is passed to the build as the size criterion.
            ET_UseSizeCriterion_Polygons = SettingsAccess.Settings.Priority

            ' The invalid area is bound to the editor's display, and the build can add its own
            ' regions to it.
            pInvArea = New InvalidArea
            pInvArea.Display = m_pEditor.Display
            pMouseC = New MouseCursor
            pMouseC.SetCursor(2)
            ' Wrapping the build in one edit operation makes it a single undo step; the flag lets
            ' the Catch abort only an operation that is still open.
            m_pEditor.StartOperation()
            bool_OperationStarted = True
            ETBoolean_ResultsOK = PolygonEditor.ET_BuildPolygonRun(pFeatLayer, pFeatLayerCat, dbl_Count, ET_UseSizeCriterion_Polygons, pInvArea, CType(AppContext.MxApplication, AppRef))
            ' The whole extent of the edit layer's dataset is added, and -2 invalidates all screen
            ' caches, so every changed feature is redrawn.
            pInvArea.Add(pGeoDataSet.Extent)
            pInvArea.Invalidate(-2)
            ' The command caption becomes the operation's name in the undo list.
            m_pEditor.StopOperation(StringTable.GetString(13117))
            bool_OperationStarted = False


            ' Runs only after the operation is committed, so open table windows show the new
            ' polygons.
            TableWindowHelper.ET_RefreshTable(pFeatLayer)


        Catch ex As Exception
            ' The flag is cleared before AbortOperation, so an operation already stopped or never
            ' started is not aborted.
            If bool_OperationStarted Then
                bool_OperationStarted = False
                m_pEditor.AbortOperation()
            End If
            Msgbox_Result = MsgBox("AN ERROR has occurred!" & vbCrLf & _
            "Error Number : " & Err.Number & "     " & vbCrLf & _
            "Description    : " & Err.Description & "     " & vbCrLf & _
            "Source   : " & Err.Source & "     ", , Nothing)

        Finally
            ' Runs on every path, releasing the document and map COM references and dropping the
            ' remaining locals.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            pFeatLayer = Nothing
            pInvArea = Nothing
            pMouseC = Nothing
            pFeatClass = Nothing
            pGeoDataSet = Nothing
            pIndividualFence = Nothing
        End Try

    End Sub

End Class
End Namespace
