' Registers an ArcMap command that prompts for smoothness and tension values and applies
' PolylineOperations.ET_SmoothRun to the features of the editor's current layer. OnCreate attaches
' the command to the application and the editor. The OnStartEditing and OnStopEditing handlers
' keep m_blnEnabled, which the Enabled property reports, in line with
' LayerUtilities.IsValidEditLayer. OnClick builds a feature cursor on the current layer, validates
' the two prompted values and saves them to the shared settings. It then runs the smoothing inside
' one editor operation, which is committed on success and aborted on failure.
Option Explicit On
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports CogoTools


Namespace CytaRen
<ComClass(ETSmoothTSplineCommand.ClassId, ETSmoothTSplineCommand.InterfaceId, ETSmoothTSplineCommand.EventsId), _
 ProgId("CytaRen.ETSmoothTSplineCommand")> _
Public NotInheritable Class ETSmoothTSplineCommand
    Inherits BaseCommand

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and adds the class to the ArcMap commands
    ''' category so ArcMap can list it.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''' <summary>
    ''' Counterpart of RegisterFunction, run on unregistration to remove the class from the same
    ''' category.
    ''' </summary>
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String
        ' MXD Commands
        sKey = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String
        ' MXD Commands
        sKey = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region


    ' Command Identifiers
    Public Const ClassId As String = "37de4681-1fda-4831-ba58-16e16a076682"
    ''' <summary>
    ''' ClassId, InterfaceId and EventsId are the fixed COM identities passed to ComClass, so
    ''' changing any of them registers a different component.
    ''' </summary>
    Public Const InterfaceId As String = "c190187c-0e8d-4daf-93a1-ed4f5b84d8e6"
    Public Const EventsId As String = "bad07c27-cd24-499d-aab3-05dda9a8c41a"

#Region "Class Objects"

    ''' <summary>
    ''' Editor obtained in OnCreate. OnClick uses it for the current layer, the display and the
    ''' start, stop or abort of the edit operation.
    ''' </summary>
    Private etEditor As IEditor

#End Region

    ''' <summary>
    ''' The same editor object, held WithEvents so that ET_Enabled and ET_Disabled receive its
    ''' start-editing and stop-editing events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Availability computed by the editing event handlers and returned by the Enabled property.
    ''' </summary>
    Private m_blnEnabled As Boolean

    Public Sub New()
        MyBase.New()

        m_category = StringTable.GetString(71) 'localizable text
        m_caption = StringTable.GetString(28582) 'localizable text
        m_message = StringTable.GetString(28613) 'localizable text
        m_toolTip = StringTable.GetString(28613) 'localizable text
        m_name = StringTable.GetString(28694) 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

        m_helpID = 1011
        m_helpFile = AppContext.HelpFilePath
        m_checked = False

    End Sub

#Region "Class Shared Methods"

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            ' The tables must be initialised before IntTableA is read in the check below.
            StringTables.Initialize()
            ' When twice entry 5, plus entry 2, plus entry 9, plus twice entry 8 of IntTableA does
            ' not equal 28, m_enabled is set False and OnCreate returns before the editor is
            ' hooked, so no editing events reach this command.
            If (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + _
             (2 * StringTables.IntTableA(8)) <> 28 Then m_enabled = False : Exit Sub

            ' A Nothing hook leaves everything unset, and a hook that is not an ArcMap application
            ' sets m_enabled to False.
            If Not hook Is Nothing Then
                'hook = application
                If TypeOf hook Is IMxApplication Then
                    'Get the Application
                    AppContext.MxApplication = CType(hook, IMxApplication)

                    'Get the Editor
                    etEditor = EditorAccess.GetEditor
                    ' Assigning the WithEvents field is what attaches the editing event handlers
                    ' from here on.
                    m_pEditorEvents = CType(etEditor, Editor)

                    m_enabled = m_blnEnabled
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Any failure while hooking is shown with the exception text, using the command
            ' category string as the title.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try

    End Sub
    ''' <summary>
    ''' ArcMap polls this property, which returns m_blnEnabled as maintained by the editing event
    ''' handlers rather than m_enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = m_blnEnabled
        End Get
    End Property

    ''' <summary>
    ''' Runs when an edit session starts, and the command becomes available only if IsValidEditLayer
    ''' accepts the current edit layer for the given table string. An exception makes it unavailable
    ''' and shows the error number, description and source.
    ''' </summary>
    Private Sub ET_Enabled() Handles m_pEditorEvents.OnStartEditing
        Try
            m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch
            m_blnEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), , Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Repeats the same layer check when editing stops. On an exception m_blnEnabled keeps its
    ''' previous value.
    ''' </summary>
    Private Sub ET_Disabled() Handles m_pEditorEvents.OnStopEditing
        Try
            m_blnEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), , Nothing)
        End Try

    End Sub

    Public Overrides Sub OnClick()
        Dim pMxDocument As IMxDocument = Nothing
        Dim pMap As IMap
        Dim etEditLayers As IEditLayers = Nothing
        Dim etFeatureCursor As IFeatureCursor = Nothing
        Dim pEnvelope As IEnvelope
        Dim pFeatLayer As IFeatureLayer
        Dim pFClass As IFeatureClass
        Dim sPGeoDataset As IGeoDataset
        Dim pInvalidArea As IInvalidArea
        Dim etMouseCursor As IMouseCursor
        Dim bSmoothed As Boolean
        Dim currentCount As Integer
        ' Records whether StartOperation has run, so that the Catch aborts only an operation that
        ' is actually open.
        Dim blnOpStarted As Boolean = False

        pMap = Nothing
        etEditLayers = Nothing
        etFeatureCursor = Nothing

        Try
            Dim strBoth As String

            Dim pApplication As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDocument = CType(pApplication.Document, IMxDocument)

            pMap = pMxDocument.FocusMap

            Dim etRefProj As ISpatialReference = pMap.SpatialReference
            pEnvelope = pMxDocument.ActiveView.Extent

            'Get the EditLayers interface in order to have the Current Layer
            etEditLayers = CType(etEditor, IEditLayers)

            pFeatLayer = etEditLayers.CurrentLayer
            pFClass = pFeatLayer.FeatureClass

            sPGeoDataset = CType(pFClass, IGeoDataset)
            Dim sPSpatialRef As ISpatialReference

            sPSpatialRef = sPGeoDataset.SpatialReference

            etFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(currentCount, pFeatLayer, StringTable.GetString(287))
            ' With no cursor there is nothing to process, so the method leaves before prompting or
            ' editing.
            If etFeatureCursor Is Nothing Then MsgBox(StringTable.GetString(26952), MsgBoxStyle.OkOnly) : Exit Sub

            ' The last saved values prefill the prompt.
            Dim tempSmT As Short = SettingsAccess.Settings.TSmoothness
            Dim tempTens As Short = SettingsAccess.Settings.TTension
            'Show the form asking the user for smoothness and tension parameters
            Dim ETSmoothTensForm As New RangePromptForm
            ' The prompt returns both entries in one string. The numbers 2, 20, 1 and 100 passed
            ' here match the ranges enforced below.
            strBoth = ETSmoothTensForm.getModalResult(StringTable.GetString(28528), CStr(tempSmT), CStr(tempTens), StringTable.GetString(28092), StringTable.GetString(28113), 2, 20, 1, 100, pEnvelope)

            ' The result is split on a table-string separator, and element 0 is the smoothness. A
            ' blank or non-numeric entry shows a message and leaves without editing.
            If Not IsNumeric(Split(strBoth, StringTable.GetString(28128))(0)) Then MsgBox(StringTable.GetString(25775), MsgBoxStyle.OkOnly) : Exit Sub
            tempSmT = CType(Split(strBoth, StringTable.GetString(28128))(0), Short)
            ' Out-of-range smoothness falls back to 5 rather than being rejected, so 25 becomes 5
            ' while 20 is kept. A number beyond the Short range throws on conversion and is
            ' reported by the Catch.
            If tempSmT < 2 Or tempSmT > 20 Then tempSmT = 5

            ' If the result holds no separator, Split yields a single element, so index 1 throws
            ' and the Catch reports it.
            If IsNumeric(Split(strBoth, StringTable.GetString(28128))(1)) Then
                tempTens = CType(Split(strBoth, StringTable.GetString(28128))(1), Short)
            Else
                MsgBox(StringTable.GetString(25775), MsgBoxStyle.OkOnly)
                Exit Sub
            End If

            ' Tension outside 1 to 100 falls back to 30, so both 0 and 150 become 30.
            If tempTens < 1 Or tempTens > 100 Then tempTens = 30

            ' The settings are saved before any edit, so the entered values persist even if the
            ' smoothing later fails.
            SettingsAccess.Settings.TSmoothness = tempSmT
            SettingsAccess.Settings.TTension = tempTens
            SettingsAccess.Settings.Save()

            ' The invalid area is handed to ET_SmoothRun and then redrawn once the run returns.
            pInvalidArea = New InvalidArea


            pInvalidArea.Display = etEditor.Display

            etMouseCursor = New MouseCursor

            etMouseCursor.SetCursor(2)

            ' All edits made by ET_SmoothRun fall inside this single operation, so one undo
            ' reverses the whole run.
            etEditor.StartOperation()
            blnOpStarted = True

            bSmoothed = PolylineOperations.ET_SmoothRun(pFClass, etFeatureCursor, StringTable.GetString(23344), tempSmT, tempTens, currentCount, pInvalidArea, sPSpatialRef, AppContext.MxApplication)

            ' The whole extent of the dataset is added, so every changed feature is covered by the
            ' redraw in all screen caches.
            pInvalidArea.Add(sPGeoDataset.Extent)
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            ' Commits the edits under a table-string name. The flag is cleared afterwards so the
            ' Catch cannot abort an operation that is already committed.
            etEditor.StopOperation(StringTable.GetString(28545))
            blnOpStarted = False

            TableWindowHelper.ET_RefreshTable(pFeatLayer)


        Catch
            ' Aborting rolls back any partial edits, but it happens only when an operation is
            ' open. A failure before StartOperation has nothing to roll back.
            If blnOpStarted Then etEditor.AbortOperation()
            MsgBox(StringTable.GetString(339) & Err.Number & _
             StringTable.GetString(352) & Err.Description & _
             StringTable.GetString(357) & Err.Source & _
             StringTable.GetString(4275), , Nothing)
        Finally
            ' The COM references are released explicitly here, on success, on an early Exit Sub
            ' and on failure alike.
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(etFeatureCursor)
            pFeatLayer = Nothing
            pInvalidArea = Nothing
            etMouseCursor = Nothing
            pFClass = Nothing
            sPGeoDataset = Nothing
            pEnvelope = Nothing
        End Try
    End Sub


#End Region

End Class
End Namespace
