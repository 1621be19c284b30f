' Implements an ArcMap button that passes features from the current edit layer to
' PolylineOperations.ET_RemoveDupPolylines as one undoable editor operation. OnCreate hooks the
' application and subscribes to editor start and stop events, and those handlers set m_bEditable,
' the only value Enabled reports. OnClick gets a feature cursor and a count from LayerUtilities,
' runs the removal between StartOperation and StopOperation, redraws the whole dataset extent, and
' refreshes the attribute table.
Imports System.Math
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports CogoTools
Namespace CytaRen
''' <summary>
''' The ComClass attribute exposes the button to COM under the three GUID constants and the ProgId;
''' changing a GUID makes it a different COM class.
''' </summary>
<ComClass(ETRemoveSelectedDupPolylines.ClassId, ETRemoveSelectedDupPolylines.InterfaceId, ETRemoveSelectedDupPolylines.EventsId), _
 ProgId("CytaRen.ETRemoveSelectedDupPolylines")> _
Public NotInheritable Class ETRemoveSelectedDupPolylines
    Inherits BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "718c6b92-46a7-451f-846f-fd01db5dc349"
    Public Const InterfaceId As String = "aabb8b05-fd15-451b-8067-ab24572c47c3"
    Public Const EventsId As String = "ea1cc2e1-ddf6-432c-87fb-b79529544878"
#End Region


    Private m_pEditor As IEditor
    ''' <summary>
    ''' Declared WithEvents; assigning the editor to it in OnCreate connects IsRunning and
    ''' IsRunning2.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Set only by the editing event handlers and returned unchanged by Enabled, so it stays False
    ''' until editing starts.
    ''' </summary>
    Private m_bEditable As Boolean

    Public Sub New()
        MyBase.New()
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(27929)
        ' Message and tooltip read the same key, 27964, so they always show the same text.
        m_message = StringTable.GetString(27964)
        m_toolTip = StringTable.GetString(27964)
        m_name = StringTable.GetString(28035) ' unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        m_helpID = 1033
        m_helpFile = CogoTools.AppContext.HelpFilePath
        m_checked = False
    End Sub

#Region "Component Category Registration"

    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Formatting table string 1 with the class GUID gives the same key for registration and
        ' unregistration.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)

    End Sub

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            ' The tables must be loaded before any lookup; if the weighted sum of four IntTableA
            ' entries is not 28, the button disables itself without hooking the application.
            StringTables.Initialize()
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + StringTables.IntTableA(8) * 2 = 28 Then

            Else
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                ' Only an ArcMap hook is accepted; any other hook disables the button.
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    ' Set the hook
                    CogoTools.AppContext.MxApplication = hook
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = m_pEditor
                    ' No editing event has run yet, so this copies the default False.
                    m_enabled = m_bEditable
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
        End Try
    End Sub


    ''' <summary>
    ''' Reports m_bEditable rather than m_enabled, so availability follows the last editing event.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEditable
        End Get

    End Property

    ''' <summary>
    ''' When editing starts, the button is enabled only if IsValidEditLayer accepts the layer kind
    ''' named by string 3024; an exception disables it.
    ''' </summary>
    Private Sub IsRunning() Handles m_pEditorEvents.OnStartEditing
        'Update command enabled status based on the presence of an open Edit Session.
        Try
            m_bEditable = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            m_bEditable = False
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4492), vbOKOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates the same layer check when editing stops.
    ''' </summary>
    Private Sub IsRunning2() Handles m_pEditorEvents.OnStopEditing
        'Update command enabled status based on the presence of an open Edit Session.
        Try
            m_bEditable = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4575), vbOKOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per click with no drawn area, so the work set comes entirely from the current edit
    ''' layer.
    ''' </summary>
    Public Overrides Sub OnClick()


        'check for critical errors first
        Dim rtnDataDP As Boolean
        Dim pApp As IApplication
        Dim pMxDoc As IMxDocument = Nothing
        Dim pEditLayers As IEditLayers = Nothing
        Dim pFeatLayer As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pGeoDataset As IGeoDataset

        Dim pSpatialRef As ISpatialReference

        Dim pMap As IMap = Nothing
        Dim pSelectedEnv As IEnvelope
        Dim lngNumberOfDups As Integer
        Dim pInvArea As IInvalidArea
        Dim pMouseCursor As IMouseCursor
        Dim bOperationStarted As Boolean = False

        Try
            pApp = CogoTools.AppContext.MxApplication
            pMxDoc = CType(pApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            pSelectedEnv = pMxDoc.ActiveView.Extent
            pEditLayers = m_pEditor
            pFeatLayer = pEditLayers.CurrentLayer
            pFeatureClass = pFeatLayer.FeatureClass
            pGeoDataset = pFeatureClass
            pSpatialRef = pGeoDataset.SpatialReference
            ' lngNumberOfDups starts at 0 and is given to ET_GetFeatureCursorFromLayer, then
            ' passed unchanged to ET_RemoveDupPolylines, so any value the first call sets reaches
            ' the removal.
            pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(lngNumberOfDups, pFeatLayer, StringTable.GetString(287))

            ' A Nothing cursor means there is nothing to process: the user sees message 26952, and
            ' no edit operation is opened.
            If pFeatureCursor Is Nothing Then

                MsgBox(StringTable.GetString(26952))
                Exit Sub

            End If
            pInvArea = New InvalidArea
            ' Tying the invalid area to the editor's display means Invalidate redraws in the
            ' editing view.
            pInvArea.Display = m_pEditor.Display

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            m_pEditor.StartOperation()
            ' The flag records that an operation is open, so the catch block aborts only one this
            ' click actually started.
            bOperationStarted = True

            rtnDataDP = PolylineOperations.ET_RemoveDupPolylines(pFeatureClass, pFeatureCursor, lngNumberOfDups, pInvArea, CType(CogoTools.AppContext.MxApplication, AppRef))
            ' Adding the whole dataset extent makes the redraw cover every place a removed feature
            ' could have been, not just the areas the removal call added.
            pInvArea.Add(pGeoDataset.Extent)
            pInvArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            ' Closes the operation as a single undo step labelled with table string 27888, then
            ' clears the flag so a later error does not try to abort it.
            m_pEditor.StopOperation(StringTable.GetString(27888))
            bOperationStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatLayer)

        Catch ex As Exception

            If bOperationStarted Then
                bOperationStarted = False
                m_pEditor.AbortOperation()
            End If
            ' The error text combines the error number, description and source with fixed table
            ' strings.
            MsgBox(StringTable.GetString(339) + CStr(Err.Number) + StringTable.GetString(352) + Err.Description + StringTable.GetString(357) + Err.Source + StringTable.GetString(4275), MsgBoxStyle.OkOnly)
        Finally
            'deallocate objects
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pFeatLayer = Nothing
            pInvArea = Nothing

            pMouseCursor = Nothing
            pFeatureClass = Nothing
            pGeoDataset = Nothing
            pSelectedEnv = Nothing
        End Try
    End Sub
End Class
End Namespace
