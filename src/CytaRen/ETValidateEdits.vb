' Adds an ArcMap command that passes the whole feature class of the current edit layer to
' PolygonEditor.ET_ValidateEdits inside one editor operation. OnCreate hooks the editor, and its
' start and stop editing events set the flag that the Enabled property returns. On a click the
' command opens the operation, runs the validation and redraws the dataset's full extent. It then
' closes the operation under one label and refreshes the layer's table window. If anything fails,
' an operation that is still open is aborted.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports CogoTools

Imports System.Runtime.InteropServices

Namespace CytaRen
<ComClass(ETValidateEdits.ClassId, ETValidateEdits.InterfaceId, ETValidateEdits.EventsId)> _
Public NotInheritable Class ETValidateEdits
    Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These fixed GUIDs identify the COM class and its interfaces, so changing them makes ArcMap
    ''' treat the command as a new component.
    ''' </summary>
    Public Const ClassId As String = "c2affcd5-ed6e-4520-b8fb-aa5541e90d7d"
    Public Const InterfaceId As String = "a67c2f85-270f-4697-9fc2-7b73dd147888"
    Public Const EventsId As String = "94e377d8-e367-4a87-8b49-f7d82b18ea85"
#End Region

#Region "Component Category Registration"
    <ComRegisterFunction(), _
     ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), _
     ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key comes from formatting the class GUID into the template at entry 1, and
        ' unregistration builds it the same way so it removes what registration added.
        Dim regKey As String = String.Format(StringTable.GetString(1), _
            registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), _
            registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region


    ''' <summary>
    ''' The editor, used for the operation, its display and, cast to IEditLayers, the current edit
    ''' layer.
    ''' </summary>
    Dim m_Editor As IEditor
    ''' <summary>
    ''' The same editor typed as the Editor class, so that WithEvents can attach the handlers below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Backs Enabled; changed only by the start and stop editing handlers, so it is False until a
    ''' session event fires.
    ''' </summary>
    Private bEnable As Boolean

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(28774)
        m_message = StringTable.GetString(28774)
        m_toolTip = StringTable.GetString(28774)
        m_name = StringTable.GetString(28803)

        m_helpID = 1001
        m_helpFile = AppContext.HelpFilePath
        m_checked = False
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            Const Dv As Integer = 28
            ' A weighted sum of four IntTableA entries must equal Dv (28), otherwise the command
            ' is disabled and no editor events are hooked.
            Dim xStatus As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If xStatus <> Dv Then
                m_enabled = False
                Exit Sub
            Else
                If Not hook Is Nothing Then
                    If TypeOf hook Is IMxApplication Then
                        AppContext.MxApplication = hook        'store the application object reference
                        m_Editor = EditorAccess.GetEditor()
                        m_pEditorEvents = m_Editor
                        ' Copies bEnable as it is now; unlike the tool, the current edit state is
                        ' not checked here.
                        m_enabled = bEnable
                    Else
                        m_enabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reports bEnable, so the editor event handlers decide whether the command is clickable.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return bEnable
        End Get
    End Property

#Region "Editor event implementation"
    ''' <summary>
    ''' Re-checks the edit layer when editing starts; any error leaves the command disabled.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            bEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            bEnable = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), vbOKOnly)
            Exit Sub
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same check when editing stops; on error bEnable keeps its previous value.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try
            bEnable = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), vbOKOnly)
            Exit Sub
        Finally
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Uses the editor's current layer, so it depends on an editing session having set one; a
    ''' missing layer throws into the Catch block.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim redrawBool As Boolean
        Dim V_newMap As IMap = Nothing
        Dim V_Layers As IEditLayers = Nothing
        Dim pLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pFeatureClassT As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim pMxDoc As IMxDocument = Nothing
        Dim pInvalidArea As IInvalidArea
        Dim pGeoDataset As IGeoDataset
        Dim activeDataFrame As ESRI.ArcGIS.Geometry.IEnvelope
        Dim bOperationOpen As Boolean = False
        Try
            Dim pApp As IApplication = AppContext.MxApplication
            pMxDoc = pApp.Document
            V_newMap = pMxDoc.FocusMap
            activeDataFrame = pMxDoc.ActiveView.Extent
            V_Layers = m_Editor
            pLayer = V_Layers.CurrentLayer
            pFeatureClassT = pLayer.FeatureClass
            pGeoDataset = pFeatureClassT
            'invalidarea
            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_Editor.Display
            pCursor = New ESRI.ArcGIS.Framework.MouseCursor
            pCursor.SetCursor(2)
            ' Opening the operation before validation makes all changes from ET_ValidateEdits one
            ' undo step, and the flag records that it is open.
            m_Editor.StartOperation()
            bOperationOpen = True
            redrawBool = PolygonEditor.ET_ValidateEdits(pFeatureClassT, AppContext.MxApplication)
            ' The validation receives the whole feature class rather than a selection, so the full
            ' dataset extent is redrawn.
            pInvalidArea.Add(pGeoDataset.Extent)
            pInvalidArea.Invalidate(-2)
            ' Closes the operation under this label; the flag is then cleared so a later error
            ' does not abort a finished operation.
            m_Editor.StopOperation(StringTable.GetString(28739))
            bOperationOpen = False
            TableWindowHelper.ET_RefreshTable(pLayer)

        Catch ex As Exception
            ' Only an operation that is still open is aborted, which rolls back any partial
            ' validation edits.
            If bOperationOpen Then m_Editor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(27080), vbOKOnly)
            Exit Sub
        Finally
            ' The document and map references are released whether the command succeeds or fails.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(V_newMap)
            V_Layers = Nothing
            pLayer = Nothing
            pInvalidArea = Nothing
            pCursor = Nothing
            pFeatureClassT = Nothing
            pGeoDataset = Nothing
            activeDataFrame = Nothing
        End Try
    End Sub
End Class
End Namespace
