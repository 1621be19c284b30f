' Runs TopologyCleanup.ET_TopoCleanPl over the whole feature class of the current edit layer as an
' ArcMap editor command. OnCreate applies the same StringTables sum check as the polygon command,
' stores the ArcMap application in AppContext and subscribes to editor start and stop events.
' Those handlers set the flag Enabled returns. OnClick reads the current layer and view extent and
' loads the layer's attribute rules. It then wraps the cleanup in one edit operation, which is
' aborted if the cleanup throws.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports CogoTools

Namespace CytaRen
    ''' <summary>
    ''' COM identity of the command. ComClass makes ClassId the class's GUID, so the registered class and
    ''' the catalogue entry refer to the same object.
    ''' </summary>
    <ComClass(ETCleanPolylinesCommand.ClassId, ETCleanPolylinesCommand.InterfaceId, ETCleanPolylinesCommand.EventsId), _
    ProgId("CytaRen.ETCleanPolylinesCommand")> _
    Public NotInheritable Class ETCleanPolylinesCommand
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' ComClass above makes ClassId the class's GUID. Changing any of them makes this a
        ''' different COM class from anything already registered.
        ''' </summary>
        Public Const ClassId As String = "8612b055-9010-4391-adc5-b57f204d1984"
        Public Const InterfaceId As String = "8250290f-575b-4e64-a07d-89847ece64e1"
        Public Const EventsId As String = "3f9d8bf8-ddfa-45bc-8425-f6725d59c17d"
#End Region

#Region "COM Registration Function(s)"
        <ComVisibleAttribute(False), ComRegisterFunction()> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The same StringTable entry formatted with the GUID is used here and in
            ' unregistration, so both calls address one key.
            Dim strKey As String = String.Format(StringTable.GetString(1), registerType.GUID)

            'This call is required by the Component Category Registrar.
            MxCommands.Register(strKey)

        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim strKey As String = String.Format(StringTable.GetString(1), registerType.GUID)

            'This call is required by the Component Category Registrar.
            MxCommands.Unregister(strKey)

        End Sub

#End Region

#Region "class member variables"
        ''' <summary>
        ''' OnClick reads this as IEditLayers to get the current layer, and uses it to start, stop
        ''' or abort the edit operation.
        ''' </summary>
        Private m_pEditor As IEditor

        ''' <summary>
        ''' This is the same editor object held as the Editor coclass, so WithEvents can connect the
        ''' start and stop editing handlers.
        ''' </summary>
        Private WithEvents m_pEditorEvents As Editor
        ''' <summary>
        ''' This flag is written only by the editing handlers and starts False.
        ''' </summary>
        Private m_bEnabled As Boolean

#End Region

        Public Sub New()
            MyBase.New()
            m_category = StringTable.GetString(71)
            ' The undo operation in OnClick uses this same entry, so the caption and the undo
            ' label match.
            m_caption = StringTable.GetString(25105)
            m_message = StringTable.GetString(25105)
            m_toolTip = StringTable.GetString(25105)
            m_name = StringTable.GetString(25225)
            m_helpID = 1046
            m_helpFile = AppContext.HelpFilePath
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try

                StringTables.Initialize()
                ' Unless this weighted sum of four table entries is 28, the command is disabled
                ' and the editor is never hooked, so m_bEnabled keeps its default False.
                Dim bstr As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
                Select Case bstr
                    Case 28
                    Case Else
                        m_enabled = False
                        Exit Sub
                End Select

                ' A missing hook returns without touching m_enabled, while a hook that is not
                ' ArcMap's application disables the command.
                If hook Is Nothing Then Exit Sub

                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    Me.m_pEditor = EditorAccess.GetEditor()
                    ' Setting this WithEvents field is what connects EnabledLocal and
                    ' EnabledLocalCheck to the editor.
                    Me.m_pEditorEvents = CType(m_pEditor, Editor)
                    Me.m_enabled = m_bEnabled
                Else
                    Me.m_enabled = False
                End If
            Catch ex As Exception
                Dim bR As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            End Try
        End Sub

        Public Overrides ReadOnly Property Enabled() As Boolean
            Get

                Return m_bEnabled
            End Get
        End Property

        Private Sub EnabledLocal() Handles m_pEditorEvents.OnStartEditing
            Try

                ' The layer test uses entry 3024 rather than the polygon command's 1992, and an
                ' error clears the flag.
                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))

            Catch
                m_bEnabled = False
                Dim bR As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
            End Try
        End Sub

        Private Sub EnabledLocalCheck() Handles m_pEditorEvents.OnStopEditing
            Try

                ' On stop editing the check runs with two False arguments, and an error leaves
                ' m_bEnabled unchanged instead of clearing it.
                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024), False, False)

            Catch
                Dim bR As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
            End Try
        End Sub

        Public Overloads Overrides Sub OnClick()

            Dim EnvExtentY As Double

            Dim m_pApplication As ESRI.ArcGIS.Framework.IApplication
            Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pDisplay As ESRI.ArcGIS.Carto.IActiveView
            Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing


            ' Editor Monitor
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
            Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
            Dim pEditFeatLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pTargetFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pSpatRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
            Dim pCursor As ESRI.ArcGIS.Framework.IMouseCursor

            'Create cursor
            Dim bRefreshTable As Boolean
            Dim bOpStarted As Boolean = False
            Try
                ' The editor's current layer decides which feature class is cleaned, and the view
                ' extent comes from the document stored in AppContext.
                m_pApplication = AppContext.MxApplication

                pDocument = m_pApplication.Document
                pMap = pDocument.FocusMap
                pDisplay = pMap
                pEnvelope = pDocument.ActiveView.Extent
                pEditLayers = m_pEditor
                pEditFeatLayer = pEditLayers.CurrentLayer
                pTargetFeatureClass = pEditFeatLayer.FeatureClass
                pGeoDataset = pTargetFeatureClass
                pSpatRef = pGeoDataset.SpatialReference
                pInvalidArea = New InvalidAreaClass
                pInvalidArea.Display = m_pEditor.Display
                pCursor = New MouseCursorClass
                pCursor.SetCursor(2)

                ' Only the view extent feeds the tolerance here; unlike the polygon command, no XY
                ' tolerance or digit count is passed to the cleanup.
                EnvExtentY = ArcObjectHelpers.ComputeExtentTolerance(pEnvelope)
                ' The rules are fetched before StartOperation, so a failed lookup needs no abort.
                Dim attRulesX As Dictionary(Of String, AppContext.attRulesX) = AttributeUtilities.ET_GetAttDic(pEditFeatLayer.Name)
                ' The whole cleanup runs as one edit operation named by the caption string, and
                ' bOpStarted tells Catch whether to abort.
                Me.m_pEditor.StartOperation()
                bOpStarted = True
                bRefreshTable = TopologyCleanup.ET_TopoCleanPl(pTargetFeatureClass, EnvExtentY, attRulesX)

                Me.m_pEditor.StopOperation(StringTable.GetString(25105))
                ' The flag is cleared before the table refresh, so a refresh error is reported
                ' without aborting the stopped operation.
                bOpStarted = False
                TableWindowHelper.ET_RefreshTable(pEditFeatLayer)

            Catch
                ' The message box comes first and the abort follows, so the operation stays open
                ' until the user dismisses the error.
                Dim bR As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(25136))
                If bOpStarted Then Me.m_pEditor.AbortOperation()
            Finally
                ' Only the document and map go through ET_ReleaseObject, since this method opens
                ' no feature cursor, and the other references are dropped by setting them to
                ' Nothing.
                ArcObjectHelpers.ET_ReleaseObject(pDocument)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                pEditLayers = Nothing
                pEditFeatLayer = Nothing
                pInvalidArea = Nothing
                pCursor = Nothing
                pTargetFeatureClass = Nothing
                pGeoDataset = Nothing
                pSpatRef = Nothing
                pEnvelope = Nothing
            End Try

        End Sub

    End Class
End Namespace
