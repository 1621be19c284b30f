' Adds an ArcMap editor command that densifies the features of the current edit layer. OnCreate
' binds to the application's editor and subscribes to its start-editing event, whose handler sets
' the bEnabled flag that the Enabled property reports. OnClick reads two tolerances through a
' modal dialog, prefilled from saved settings, and validates them. It then wraps the
' PolylineOperations.ET_Densify call in one editor operation, so the edit can be undone as a
' single step or aborted on error. Afterwards it invalidates the layer's extent on the display and
' refreshes the attribute table.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ET = ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
<ComClass(ETDensifyCommand.ClassId, ETDensifyCommand.InterfaceId, ETDensifyCommand.EventsId), ProgId("CytaRen.ETDensifyCommand")> _
Public NotInheritable Class ETDensifyCommand
    Inherits BaseCommand

    #Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identities; changing them makes ArcMap see this as a different registered class.
    ''' </summary>
    Public Const ClassId As String = "3c1a10e9-57aa-4512-ae29-7a5ac62a54b2"
    Public Const InterfaceId As String = "8ea0e22a-bce0-4bfd-8f26-a08748e98425"
    Public Const EventsId As String = "d83b1944-986d-4ee1-94f3-05fe19721f92"
    #End Region

    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor

    #Region "class constructor"
    ''' <summary>
    ''' The help topic is 1010, and m_name joins category and caption with an underscore, so
    ''' category "A" and caption "B" give "A_B".
    ''' </summary>
    Public Sub New()

        m_category = ETG_CAPTION_CATEGORY
        m_caption = ETG_CAPTION_DENS
        m_message = ETG_CAPTION_DENS
        m_toolTip = ETG_CAPTION_DENS
        m_name = ETG_CAPTION_CATEGORY & "_" & ETG_CAPTION_DENS
        m_helpID = 1010
        m_helpFile = AppContext.HelpFilePath
        m_checked = False

    End Sub
    #End Region

    #Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs at COM registration. It formats the class GUID into the KeyMemo pattern and hands that
    ''' key to MxCommands, which lists the command in ArcMap's command category.
    ''' </summary>
    <ComVisible(False), ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Dim regKey As String = String.Format(KeyMemo, registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Mirror of RegisterFunction: removes the same GUID-based key from the command category.
    ''' </summary>
    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Dim regKey As String = String.Format(KeyMemo, registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
    #End Region

    ''' <summary>
    ''' Set by the start-editing handler and read by Enabled. It stays False until an edit session
    ''' starts on a layer that LayerUtilities.IsValidEditLayer accepts.
    ''' </summary>
    Dim bEnabled As Boolean

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The command stays disabled unless this weighted sum of four StringTables.IntTableA
            ' entries equals 28. On a mismatch the rest of setup is skipped, so no editor is
            ' bound.
            Dim kk As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If kk <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            ' A null hook leaves m_enabled untouched; a hook that is not an IMxApplication
            ' disables the command.
            If Not hook Is Nothing Then
                Dim m_pApplication As IMxApplication = TryCast(hook, IMxApplication)

                If Not m_pApplication Is Nothing Then
                    ' OnClick reads the application back from AppContext.MxApplication, so later
                    ' clicks depend on this assignment.
                    AppContext.MxApplication = hook
                    m_pEditor = EditorAccess.getEditor()
                    ' Assigning the editor to the WithEvents field is what wires IsSALicensed to
                    ' OnStartEditing.
                    m_pEditorEvents = m_pEditor
                    m_enabled = bEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(Err.Description, , ETG_CAPTION_CATEGORY)
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = bEnabled
        End Get
    End Property

    ''' <summary>
    ''' Runs each time an edit session starts and re-evaluates whether the current edit layer
    ''' qualifies. Any exception disables the command and shows the error number, description and
    ''' source.
    ''' </summary>
    Private Sub IsSALicensed() Handles m_pEditorEvents.OnStartEditing
        Try
            bEnabled = LayerUtilities.IsValidEditLayer("StandardArcEditor")
        Catch ex As Exception
            bEnabled = False
            Dim ret As MsgBoxResult = MsgBox(ERROR01 & Err.Number & CRLF & ERROR02 & Err.Description & CRLF & ERROR03 & Err.Source & CRLF & "Enabled", , )
        End Try
    End Sub

    Private Sub IsAXAvailable()
        Try
            bEnabled = LayerUtilities.IsValidEditLayer("StandardArcEditor")
        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(ERROR01 & Err.Number & CRLF & ERROR02 & Err.Description & CRLF & ERROR03 & Err.Source & CRLF & "IsAXAvailable", , )
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim pMxDoc As IMxDocument = Nothing
        Dim pMyMap As IMap = Nothing
        Dim iWSPos As Integer
        Dim pEditLayer As IEditLayers = Nothing
        Dim pSelFLyr As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim pEnvelope As IEnvelope
        Dim pGeoDataset As IGeoDataset
        Dim bGenParEach As Boolean
        Dim dTol1 As Double
        Dim dTol2 As Double
        Dim brRes As InputDialog2
        Dim strRes As String
        Dim pFeatCur As IFeatureCursor = Nothing
        Dim bRes As Boolean
        Dim pInvalidEnvelope As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pMouseCursor As IMouseCursor
        Dim bOpStarted As Boolean = False

        Try
            Dim pApp As IApplication
            pApp = CType(AppContext.MxApplication, IApplication)
            pMxDoc = pApp.Document
            pMyMap = pMxDoc.FocusMap
            Dim iSrRefMap As ISpatialReference

            iSrRefMap = pMyMap.SpatialReference
            pEnvelope = pMxDoc.ActiveView.Extent

            ' The editor also implements IEditLayers. Its CurrentLayer supplies the feature class
            ' whose spatial reference goes to ET_Densify and whose extent is invalidated
            ' afterwards.
            pEditLayer = m_pEditor
            pSelFLyr = pEditLayer.CurrentLayer
            pFeatureClass = pSelFLyr.FeatureClass
            pGeoDataset = pFeatureClass
            Dim pSrRef As ISpatialReference
            pSrRef = pGeoDataset.SpatialReference

            ' iWSPos starts at zero and is passed to both this call and ET_Densify. A Nothing
            ' cursor ends the click with an error message before any dialog appears.
            pFeatCur = LayerUtilities.ET_GetFeatureCursorFromLayer(iWSPos, pSelFLyr)

            If pFeatCur Is Nothing Then
                Dim ret As MsgBoxResult = MsgBox(ETG_CAPTION_DENSERR, , )
                Exit Sub
            End If

            brRes = New InputDialog2
            dTol1 = SettingsAccess.Settings.DenTol1
            dTol2 = SettingsAccess.Settings.DenTol2
            bGenParEach = SettingsAccess.Settings.GenParEach

            ' The dialog returns both fields joined by ETGEO_DELIMITER. Entries 2.5 and 0 give a
            ' string whose part 0 parses to dTol1 = 2.5 and whose part 1 parses to dTol2 = 0.
            strRes = brRes.getModalResult(ETG_CAPTION_DENS, CStr(dTol1), CStr(dTol2), ETG_CAPTION_DENS_TOL1, ETG_CAPTION_DENS_TOL2, "", "", False, False, pEnvelope)
            If IsNumeric(Split(strRes, ETGEO_DELIMITER)(0)) = True Then
                dTol1 = CDbl(Split(strRes, ETGEO_DELIMITER)(0))
            Else
                Dim ret As MsgBoxResult = MsgBox(ETG_CAPTION_DENSERR01, , )
                Exit Sub
            End If

            If IsNumeric(Split(strRes, ETGEO_DELIMITER)(1)) = True Then
                dTol2 = CDbl(Split(strRes, ETGEO_DELIMITER)(1))
            Else
                Dim ret As MsgBoxResult = MsgBox(ETG_CAPTION_DENSERR01, , )
                Exit Sub
            End If
            ' The first tolerance must be strictly positive, while the second may be zero: 1 and 0
            ' pass, but 0 and 1 are rejected.
            If dTol1 <= 0 Or dTol2 < 0 Then
                Dim ret As MsgBoxResult = MsgBox(ETG_CAPTION_DENSID, , )
                Exit Sub
            End If

            ' The invalid area is bound to the editor's display before densifying and is passed
            ' into ET_Densify. The whole dataset extent is then added, so all screen caches redraw
            ' that region.
            pInvalidEnvelope = New InvalidAreaClass()
            pInvalidEnvelope.Display = m_pEditor.Display

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            ' bOpStarted records that an edit operation is open, so the catch aborts only an
            ' operation that StartOperation actually began.
            m_pEditor.StartOperation()
            bOpStarted = True
            bRes = PolylineOperations.ET_Densify(pFeatCur, "1", dTol1, dTol2, pSrRef, iSrRefMap, iWSPos, pInvalidEnvelope, AppContext.MxApplication)

            pInvalidEnvelope.Add(pGeoDataset.Extent)
            pInvalidEnvelope.Invalidate(CShort(ESRI.ArcGIS.Display.esriScreenCache.esriAllScreenCaches))

            ' Closing the operation names the undo entry "Densify features".
            m_pEditor.StopOperation("Densify features")
            bOpStarted = False

            ' Runs after the operation is closed, so the attribute table shows the densified
            ' features.
            Call TableWindowHelper.ET_RefreshTable(pSelFLyr)

        Catch ex As Exception
            If bOpStarted Then
                m_pEditor.AbortOperation()
            End If
            Dim ret As MsgBoxResult = MsgBox(ERROR01 & Err.Number & CRLF & ERROR02 & Err.Description & CRLF & ERROR03 & Err.Source & CRLF & "Disme", , )
        Finally
            ' These releases sit in Finally, so the cursor is freed on every exit path, including
            ' the early Exit Sub returns after the dialog.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMyMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatCur)

            pSelFLyr = Nothing
            pInvalidEnvelope = Nothing
            pMouseCursor = Nothing
            pFeatureClass = Nothing
            pGeoDataset = Nothing
            pEnvelope = Nothing
        End Try
    End Sub


End Class
End Namespace
