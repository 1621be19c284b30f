Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports CogoTools

Namespace CytaRen
<ProgId("CytaRen.ETSmoothBSplineCommand")> _
<ComClass(ETSmoothBSplineCommand.ClassId, ETSmoothBSplineCommand.InterfaceId, ETSmoothBSplineCommand.EventsId)> _
Public NotInheritable Class ETSmoothBSplineCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

    ''' <summary>
    ''' These GUIDs identify the COM class and its interfaces in the registry; changing them
    ''' registers a new command and leaves the old entry behind.
    ''' </summary>
    Public Const ClassId As String = "36d69998-71b3-475d-872f-8e1731945485"
    Public Const InterfaceId As String = "24424c0c-e8a4-45ec-85d7-4ab854585698"
    Public Const EventsId As String = "a30c236a-75f5-4ee1-a3df-12835ccb6c9a"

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
        ' The doubled braces are escapes, so the key reads
        ' HKEY_CLASSES_ROOT\CLSID\{36d69998-71b3-475d-872f-8e1731945485}.
        Dim strKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(strKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim strKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(strKey)
    End Sub
#End Region

    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As Editor
    Private m_bEnabled As Boolean

    Public Sub New()
        MyBase.New()
        m_category = "ET GeoTools" '  localizable text 
        m_caption = "B-Spline Smoother"  '  localizable text 
        m_message = "Generalizes Edits using a B-spline Smoothing Function"  '  localizable text 
        m_toolTip = "Generalizes Edits using a B-spline Smoothing Function"  '  localizable text 
        m_name = "CytaRen_BSplineGeneralization"   '  unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        m_helpID = 1011

        m_helpFile = AppContext.HelpFilePath
        m_checked = False
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' If this table check fails, the command stays disabled and no editor or event hook is
            ' set up.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If hook Is Nothing Then
            Else
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(m_pEditor, Editor)
                    ' m_bEnabled is still False here, so the command starts disabled until an
                    ' editor event has run the licence check.
                    m_enabled = m_bEnabled
                Else : m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, , "ET GeoTools")
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Enablement follows only the licence result cached by the editor event handlers.
            Return m_bEnabled
        End Get
    End Property

    ''' <summary>
    ''' This runs after every edit operation, including the one this command closes with
    ''' StopOperation, so the licence is rechecked each time.
    ''' </summary>
    Private Sub m_ETEBSmoothInstalled() Handles m_pEditorEvents.OnEndOperation
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer("FETEBSmoothCommand")
        Catch
            ' A failed licence check disables the command rather than leaving its previous state.
            m_bEnabled = False
            MsgBox("Error Number " & Err.Number & ": " & Err.Description & vbNewLine & Err.Source & " Module_ETCommand")
        End Try
    End Sub

    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer("FETEBSmoothCommand")
        Catch
            MsgBox("Error Number " & Err.Number & ": " & Err.Description & vbNewLine & Err.Source & " Module_ETCommand")
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim lock As Integer, conFlag As Boolean
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pEdLayer As IEditLayers = Nothing, pSRC As ISpatialReference, pGDS As IGeoDataset, _
        pFeatLayer As IFeatureLayer, pFeatureClass As IFeatureClass, pFeatureCursor As IFeatureCursor = Nothing, pInvArea As IInvalidArea, pEnv As IEnvelope, pMouse As IMouseCursor
        Dim SmoothNess As Short, Freedom As Short
        Dim InputVals As String
        Dim bOperationOpen As Boolean = False
        Try
            Dim pApp As IApplication = AppContext.MxApplication
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            pSRC = pMap.SpatialReference
            pEnv = pMxDoc.ActiveView.Extent
            pEdLayer = m_pEditor
            pFeatLayer = pEdLayer.CurrentLayer
            pFeatureClass = pFeatLayer.FeatureClass
            pGDS = pFeatureClass
            pSRC = pGDS.SpatialReference
            ' A Nothing cursor means there is no selection on the current edit layer.
            pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(lock, pFeatLayer, "")
            If pFeatureCursor Is Nothing Then
                Dim msgResult As MsgBoxResult = MsgBox("No Features Selected.  Please Pick a Feature Layer, Make A Selection, and Try Again.")
                Exit Sub
            End If
            Dim ET_GeneralOps As New NumericPromptForm
            SmoothNess = SettingsAccess.Settings.BSmoothness
            Freedom = SettingsAccess.Settings.BFreedom
            Dim ET_PopUpForm As New RangePromptForm
            ' The dialog returns "smoothness|freedom" as one "|"-separated string, with allowed
            ' ranges 2 to 20 and 3 to 10.
            InputVals = ET_PopUpForm.getModalResult("Set Tension", SmoothNess, Freedom, "Smoothness", "Freedom", 2, 20, 3, 10, pEnv)
            ' If the string has no "|", reading element 1 below throws, and the Catch reports
            ' the error.
            If IsNumeric(Split(InputVals, "|")(0)) Then
                SmoothNess = CType(Split(InputVals, "|")(0), Short)
            Else
                Dim msgResult As MsgBoxResult = MsgBox("Incorrect Entry.  Setting to Default Values")
                Exit Sub
            End If
            ' Out-of-range values fall back to 5 rather than being clamped, so 25 becomes 5, not
            ' 20.
            If SmoothNess < 2 Or SmoothNess > 20 Then SmoothNess = 5
            If IsNumeric(Split(InputVals, "|")(1)) Then
                Freedom = CType(Split(InputVals, "|")(1), Short)
            Else
                Dim msgResult As MsgBoxResult = MsgBox("Incorrect Entry.  Setting to Default Values")
                Exit Sub
            End If
            If Freedom < 3 Or Freedom > 10 Then Freedom = 5
            ' Both values are saved only after both have parsed, so the next prompt starts from
            ' the last accepted pair.
            SettingsAccess.Settings.BSmoothness = SmoothNess
            SettingsAccess.Settings.BFreedom = Freedom
            SettingsAccess.Settings.Save()
            pInvArea = New InvalidArea
            pInvArea.Display = m_pEditor.Display
            pMouse = New MouseCursor
            pMouse.SetCursor(2)
            ' All feature changes made by ET_SmoothRun are grouped into one undoable "Generalize
            ' B-Spline" step.
            m_pEditor.StartOperation()
            bOperationOpen = True
            conFlag = PolylineOperations.ET_SmoothRun(pFeatureClass, pFeatureCursor, "", SmoothNess, Freedom, lock, pInvArea, pSRC, AppContext.MxApplication)
            ' The whole dataset extent is redrawn because smoothed features can move outside the
            ' selected area.
            pInvArea.Add(pGDS.Extent)
            pInvArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            m_pEditor.StopOperation("Generalize B-Spline")
            bOperationOpen = False
            TableWindowHelper.ET_RefreshTable(pFeatLayer)
        Catch
            If bOperationOpen Then m_pEditor.AbortOperation()
            Dim msgResult As MsgBoxResult = MsgBox("Error Number " & Err.Number & ": " & Err.Description & vbNewLine & Err.Source & " Module_ETCommand")
        Finally
            ' This runs on success and on failure, so the selection cursor and COM references are
            ' always released.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pFeatLayer = Nothing
            pInvArea = Nothing
            pMouse = Nothing
            pFeatureClass = Nothing
            pGDS = Nothing
            pEnv = Nothing
        End Try

    End Sub
End Class
End Namespace
