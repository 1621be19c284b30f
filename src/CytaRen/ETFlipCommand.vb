' Provides an ArcMap button that flips every feature that the current edit layer yields for "Lk",
' with no area to select. Availability works as in the tool: the editor start and stop events set
' m_isEnabled, and Enabled reports it. OnClick gets a cursor and count from the layer and runs
' PolylineOperations.ET_Flip inside one edit operation. It then redraws the whole dataset extent
' and refreshes the attribute table.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ETGTCommonApp
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
<ProgId("CytaRen.ETFlipCommand")> _
<ComClass(ETFlipCommand.ClassId, ETFlipCommand.InterfaceId, ETFlipCommand.EventsId)> _
Public NotInheritable Class ETFlipCommand
    Inherits BaseCommand

    ''' <summary>
    ''' Assigned in OnCreate only when hosted by IMxApplication. OnClick takes the edit layers,
    ''' display and operation calls from it.
    ''' </summary>
    Private m_Editor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass makes this the class's GUID, and the registry key is built from
    ''' registerType.GUID.
    ''' </summary>
    Public Const ClassId As String = "46a8644b-f16e-4516-b90d-2b273c388016"

    Public Const InterfaceId As String = "2708a210-4e3f-466d-9256-3dc6b5141ba1"
    Public Const EventsId As String = "5cc2e418-6bd3-468a-a555-4655caf305ef"

#End Region


    ''' <summary>
    ''' Starts False and is changed only by the start and stop editing handlers; Enabled returns it.
    ''' </summary>
    Private m_isEnabled As Boolean

#Region "Class Constructor"

    Public Sub New()
        MyBase.New()

        m_category = ETGlobal.c_ET
        m_caption = "ETFlip"
        m_message = "Flip Point"
        m_toolTip = "Flip Point"
        m_name = "ETFlip"
        m_helpID = 1007
        m_helpFile = AppContext.HelpFilePath
        m_checked = False
    End Sub

#End Region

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

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            'Initialization of the class objects required to run the customized code 
            StringTables.Initialize()


            ' The same weighted sum of four IntTableA entries must equal 28, or the command stays
            ' disabled and never connects to the editor.
            Dim checknum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If checknum <> (5 + 11 + 12) Then
                m_enabled = False
                Return
            End If


            If hook Is Nothing Then Return
            ' Assigning the WithEvents field m_pEditorEvents connects the editing handlers.
            ' m_isEnabled is still False here, so the command starts disabled.
            If TypeOf hook Is IMxApplication Then
                AppContext.MxApplication = CType(hook, IMxApplication)
                m_Editor = EditorAccess.GetEditor()
                m_pEditorEvents = CType(m_Editor, ESRI.ArcGIS.Editor.Editor)
                m_enabled = m_isEnabled
            Else
                m_enabled = False
            End If

        Catch ex As Exception
            MsgBox(Err.Description, , ETGlobal.c_ET)
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_isEnabled
        End Get
    End Property


    ''' <summary>
    ''' Runs on OnStartEditing. The command is enabled only if the edit layer passes the index_Cad
    ''' check, and an error disables it.
    ''' </summary>
    Private Sub Initialize() Handles m_pEditorEvents.OnStartEditing
        Try
            m_isEnabled = LayerUtilities.IsValidEditLayer(ToolImageResources.index_Cad)
        Catch ex As Exception
            m_isEnabled = False
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "当前用户没有Flip权限！")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on OnStopEditing with the same check; an error here keeps the previous m_isEnabled
    ''' value.
    ''' </summary>
    Private Sub ETActivateTask() Handles m_pEditorEvents.OnStopEditing
        Try
            m_isEnabled = LayerUtilities.IsValidEditLayer(ToolImageResources.index_Cad)
        Catch ex As Exception
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "当前用户没有Flip权限！")
        End Try
    End Sub

    ''' <summary>
    ''' Flips every "Lk" feature of the current edit layer in one pass.
    ''' </summary>
    Public Overrides Sub OnClick()
        ' Starts at 0 and is handed to ET_GetFeatureCursorFromLayer; ET_Flip later receives
        ' whatever value it holds after that call.
        Dim number As Integer
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pEnvelope As IEnvelope
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor
        Dim pMouseCursor As IMouseCursor
        Dim pFeatureLayer As IFeatureLayer
        Dim pEditLayers As IEditLayers
        Dim pInvalidArea As IInvalidArea
        Dim pGeoDataset As IGeoDataset
        pEditLayers = Nothing
        pFeatureCursor = Nothing
        Dim dbool As Boolean
        ' Records whether StartOperation has run, so the Catch aborts only an operation this call
        ' opened.
        Dim opStarted As Boolean = False

        Try
            'Create Variables
            Dim m_Application As IApplication = CType(AppContext.MxApplication, IApplication)
            'Initialize Variables
            pMxDoc = CType(m_Application.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pEnvelope = pMxDoc.ActiveView.Extent
            pEditLayers = CType(m_Editor, IEditLayers)
            pFeatureLayer = pEditLayers.CurrentLayer
            pFeatureClass = pFeatureLayer.FeatureClass
            pGeoDataset = pFeatureClass
            Dim m_SpatialReference As ISpatialReference = pGeoDataset.SpatialReference
            'Show all Lk ID
            pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(number, pFeatureLayer, "Lk")
            ' A Nothing cursor means the layer has no Lk points. The user is told to create them,
            ' and the method returns before any edit operation exists.
            If pFeatureCursor Is Nothing Then
                MsgBox("当前地图上没有Lk点，请使用ETCad-->Dig or Finger工具来创建")
                Return
            End If

            pInvalidArea = New ESRI.ArcGIS.Carto.InvalidArea
            pInvalidArea.Display = m_Editor.Display

            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            pMouseCursor.SetCursor(2)
            ' The operation opens only after a cursor exists, so the early return above needs no
            ' abort.
            m_Editor.StartOperation()
            opStarted = True
            dbool = PolylineOperations.ET_Flip(pFeatureCursor, number, pInvalidArea, CType(AppContext.MxApplication, AppRef))

            ' Invalidating the dataset's full extent, not just the visible extent, redraws every
            ' place a flipped feature may lie.
            pInvalidArea.Add(pGeoDataset.Extent)
            pInvalidArea.Invalidate(esriScreenCache.esriNoScreenCache)
            ' Commits under the name "ETFlip". Clearing opStarted afterwards keeps a table-refresh
            ' failure from aborting edits that are already committed.
            m_Editor.StopOperation("ETFlip")
            opStarted = False
            TableWindowHelper.ET_RefreshTable(pFeatureLayer)

        Catch ex As Exception
            If opStarted Then m_Editor.AbortOperation()
            MsgBox("Error:" & Err.Number & vbNewLine & "Description:" & Err.Description & vbNewLine & "Source: " & Err.Source & vbNewLine & "ET Flip Error!")
        Finally
            ' Releases the COM objects taken by this call on every path, including the early
            ' return, and drops the remaining references.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pFeatureLayer = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pFeatureClass = Nothing
            pGeoDataset = Nothing
            pEnvelope = Nothing
        End Try

    End Sub

End Class
End Namespace
