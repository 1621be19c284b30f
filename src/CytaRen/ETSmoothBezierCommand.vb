' Smooths the polylines of the current edit layer with a Bezier function inside one undoable
' ArcMap edit operation. OnCreate runs a table check, stores the application hook and subscribes
' to editor events. The two event handlers keep bEnableIt current, and Enabled reports that flag.
' OnClick gets the edit layer and its cursor, prompts for a smoothness from 2 to 20, saves it to
' settings and hands the work to PolylineOperations.ET_SmoothRun. The edit operation opens only
' after all prompting succeeds, so an early return leaves nothing to abort.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports CogoTools
Namespace CytaRen
''' <summary>
''' The three GUID constants below are the COM class, interface and events identities, and
''' registration is keyed on them.
''' </summary>
<ProgId("CytaRen.ETSmoothBezierCommand"), ComClass(ETSmoothBezierCommand.ClassId, ETSmoothBezierCommand.InterfaceId, ETSmoothBezierCommand.EventsId)> _
Public NotInheritable Class ETSmoothBezierCommand
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "3af5daea-9bf8-4cdb-afa3-ee9f856add38"
    Public Const InterfaceId As String = "2bd7ba43-dbbc-4e7a-97e1-2d29e34a2f6b"
    Public Const EventsId As String = "11679f3b-f41c-4750-89b0-8d9ddcce27a9"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Overloads Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Overloads Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    ''' <summary>
    ''' Builds the CLSID registry key, e.g. "HKEY_CLASSES_ROOT\CLSID\{3af5daea-...}"; the doubled
    ''' braces in the format string emit literal braces around the GUID.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Register(sKey)

    End Sub

    ''' <summary>
    ''' Mirrors the registration routine, so the same key is removed from the ArcMap commands
    ''' category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)

    End Sub

#End Region

    Private pEditor As IEditor
    Private WithEvents m_pEditorEvents As Editor

    ''' <summary>
    ''' Set by the editor event handlers and returned by Enabled; it starts False, so the command
    ''' stays disabled until an editor event sets it.
    ''' </summary>
    Private bEnableIt As Boolean

    Public Sub New()

        ' Basic properties. Consider storing these in a resource file
        ' in order to support localization.
        MyBase.m_category = c_sCategory
        MyBase.m_caption = "Smooth Bezier"  ' localizable text
        MyBase.m_message = "Smooth Bezier selected Polylines based on a Bezier Function..." 'localizable text
        MyBase.m_toolTip = "Smooth Bezier selected Polylines based on a Bezier Function..."  'localizable text
        ' The same name also serves as the layer-validity key, the dialog key and the undo
        ' operation label.
        MyBase.m_name = c_sToolBookSmoothBezier
        MyBase.m_helpID = 1011 ' This is the context id in the .chm file

        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_checked = False

    End Sub
    '************************************************************************************************
    '-------- The IApplication object set here is required in this base class. --------
    '************************************************************************************************
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Takes a weighted sum of four entries of StringTables.IntTableA; if it is not 28, the
            ' method leaves before hooking the editor, so no event handler runs and bEnableIt
            ' stays False.
            Dim iCheckSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If iCheckSum <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            ' Only an IMxApplication hook wires the editor; a null hook is skipped silently.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = hook
                    pEditor = EditorAccess.getEditor() 'StartEditing
                    ' Assigning to the WithEvents field attaches the Handles subs below to this
                    ' editor's events.
                    m_pEditorEvents = pEditor
                    m_enabled = bEnableIt
                Else
                    m_enabled = False
                End If
            End If
        Catch
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, c_sCategory)
        End Try
    End Sub
    ''' <summary>
    ''' Returns bEnableIt rather than m_enabled, so enablement follows the editor events and not the
    ''' values set in OnCreate.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return bEnableIt
        End Get
    End Property
    ''' <summary>
    ''' Runs on the editor's OnSetupChanged event and re-tests whether the current edit layer suits
    ''' this command; any error disables it.
    ''' </summary>
    Private Sub ArcMap_onEditorChanged() Handles m_pEditorEvents.OnSetupChanged
        Try
            bEnableIt = LayerUtilities.IsValidEditLayer(c_sToolBookSmoothBezier)
        Catch
            bEnableIt = False
            MsgBox("Unexpected Error:  " & Err.Number & "   " & Err.Description & vbCrLf & "Source:  " & Err.Source & vbCrLf & "Enablement Error for some QuadaLia", MsgBoxStyle.OkOnly)
        End Try

    End Sub
    ''' <summary>
    ''' Runs on OnStartEditing; on error it reports the problem but keeps the previous bEnableIt
    ''' value.
    ''' </summary>
    Private Sub ArcMap_onSetupChanged() Handles m_pEditorEvents.OnStartEditing
        Try
            bEnableIt = LayerUtilities.IsValidEditLayer(c_sToolBookSmoothBezier)
        Catch
            MsgBox("Unexpected Error:  " & Err.Number & "   " & Err.Description & vbCrLf & "Source:  " & Err.Source & vbCrLf & "Enablement Error for some QuadaLia", MsgBoxStyle.OkOnly)
        End Try
    End Sub
    '************************************************************************************************

    Public Overrides Sub OnClick()

        Dim lFieldIndex As Integer
        Dim bIsOK As Boolean
        Dim pEdLayers As IEditLayers = Nothing
        Dim pEnvelope As IEnvelope
        Dim pPolylineFeatureClass As IFeatureClass
        Dim pPolylineFeatureCursor As IFeatureCursor = Nothing
        Dim pPolyLineLayer As IFeatureLayer
        Dim pGeoDataset As IGeoDataset
        Dim pMap As IMap = Nothing
        Dim pMouseCursor As IMouseCursor
        Dim pMxDoc As IMxDocument = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim bOperationOpen As Boolean = False

        Try
            Dim pETDlgOptions As RangePromptForm
            Dim iSmoothness As Short
            Dim pApp As IApplication
            Dim pSpatRefLayer As ISpatialReference
            Dim pSpatRefMap As ISpatialReference
            Dim sModalResult As String

            pApp = CType(AppContext.MxApplication, IApplication)
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap

            pSpatRefMap = pMap.SpatialReference
            pEnvelope = pMxDoc.ActiveView.Extent()

            pEdLayers = pEditor
            ' Get the layer.
            pPolyLineLayer = pEdLayers.CurrentLayer
            pPolylineFeatureClass = pPolyLineLayer.FeatureClass
            pGeoDataset = pPolylineFeatureClass

            pSpatRefLayer = pGeoDataset.SpatialReference

            ' lFieldIndex is still zero here, and the same variable is later passed to
            ' ET_SmoothRun; a null cursor ends the click with a prompt to pick a target layer.
            pPolylineFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(lFieldIndex, pPolyLineLayer, "")

            If pPolylineFeatureCursor Is Nothing Then
                MsgBox("Please select a Target Layer Data Set in the Topic Manager...")
                Return
            End If

            pETDlgOptions = New RangePromptForm
            iSmoothness = SettingsAccess.Settings.BezierSmoothness
            ' The dialog returns a "|"-separated string whose first field is the entered
            ' smoothness; the stored setting is offered as the default.
            sModalResult = pETDlgOptions.getModalResult(c_sToolBookSmoothBezier, CStr(iSmoothness), "", "Smoothness Selection", "Input a bezier Smoothness between 2 - 20", 2, 20, 0, 0, pEnvelope)
            ' A non-numeric first field ends the click before any edit starts.
            If IsNumeric(Split(sModalResult, "|")(0)) Then
                iSmoothness = CShort(Split(sModalResult, "|")(0))
            Else
                MsgBox("Must be numeric.  Try again ")
                Return
            End If

            ' Out-of-range entries fall back to 5 rather than being clamped, so 1 and 25 both
            ' become 5. CShort rounds fractions, so "3.6" becomes 4. A value beyond the Short
            ' range throws and lands in the Catch.
            If iSmoothness < 2 Or iSmoothness > 20 Then iSmoothness = 5
            ' Saving the accepted value makes it the default the next time the dialog opens.
            SettingsAccess.Settings.BezierSmoothness = iSmoothness
            SettingsAccess.Settings.Save()

            pInvalidArea = New InvalidArea
            pInvalidArea.Display = pEditor.Display
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            pEditor.StartOperation()
            ' The flag lets the Catch abort only an operation that was actually started, so errors
            ' raised before this point never call AbortOperation.
            bOperationOpen = True

            ' Receives the feature class, cursor, smoothness, field index, invalid area and layer
            ' spatial reference. All smoothing edits made here fall inside the open operation.
            bIsOK = PolylineOperations.ET_SmoothRun(pPolylineFeatureClass, pPolylineFeatureCursor, c_sToolBookSmoothBezier, iSmoothness, 0, lFieldIndex, pInvalidArea, pSpatRefLayer, AppContext.MxApplication)

            ' Redraws the whole dataset extent, not just the edited features, across all screen
            ' caches.
            pInvalidArea.Add(pGeoDataset.Extent)
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            ' Commits the edits as one undo step labelled with the command name.
            pEditor.StopOperation(c_sToolBookSmoothBezier)
            bOperationOpen = False

            Call TableWindowHelper.ET_RefreshTable(pPolyLineLayer)

        Catch
            ' Rolls back the partly applied smoothing, so the edit session holds no half-finished
            ' operation.
            If bOperationOpen Then pEditor.AbortOperation()
            MsgBox("Unexpected Error:  " & Err.Number & "   " & Err.Description & vbCrLf & "Source:  " & Err.Source & vbCrLf & "Error Getting Something")
        Finally
            ' Releases the COM references for the document, map and cursor whether or not the
            ' click succeeded; the remaining locals are only set to Nothing.
            Call ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            Call ArcObjectHelpers.ET_ReleaseObject(pMap)
            Call ArcObjectHelpers.ET_ReleaseObject(pPolylineFeatureCursor)
            pPolyLineLayer = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pPolylineFeatureClass = Nothing
            pGeoDataset = Nothing
            pEnvelope = Nothing
        End Try
    End Sub

End Class
End Namespace
