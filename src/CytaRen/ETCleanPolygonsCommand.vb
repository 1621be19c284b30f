' Runs a polygon topology cleanup over the whole feature class of the current edit layer as an
' ArcMap editor command. OnCreate checks a weighted sum of StringTables entries. If it passes and
' the hook is ArcMap, OnCreate stores the application in AppContext and subscribes to the editor's
' start and stop editing events. Those handlers set m_bEnabled, which is the flag Enabled returns.
' OnClick collects the layer, tolerances and attribute rules, then runs
' TopologyCleanup.ET_TopoCleanPg inside one edit operation, so the cleanup undoes as a single
' step.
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
    <ProgId("CytaRen.ETCleanPolygonsCommand"), _
    ComClass(ETCleanPolygonsCommand.ClassId, ETCleanPolygonsCommand.InterfaceId, ETCleanPolygonsCommand.EventsId)> _
    Public NotInheritable Class ETCleanPolygonsCommand
        Inherits BaseCommand

#Region "COM GUIDs"
        ''' <summary>
        ''' Changing any of these constants makes this a different COM class from one already
        ''' registered.
        ''' </summary>
        Public Const ClassId As String = "bc73cac2-e4ac-4e9e-bbdf-d2a4004bfe8b"
        Public Const InterfaceId As String = "f437feb3-2385-4efb-8495-b9fe7573f798"
        Public Const EventsId As String = "508ab379-3338-46f5-a295-075f1bb71898"
#End Region

#Region "COM Registration Function(s)"
        <ComRegisterFunction(), ComVisibleAttribute(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComVisibleAttribute(False), ComUnregisterFunction()> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' Registration and unregistration format the same StringTable entry with the class
            ' GUID, so the key removed matches the key added.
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
        ''' This holds the same object as m_pEditor, typed as the Editor coclass so WithEvents can
        ''' bind the OnStartEditing and OnStopEditing handlers.
        ''' </summary>
        Private WithEvents m_pEditorEvents As Editor
        ''' <summary>
        ''' Only the editing event handlers write this flag, and it starts False.
        ''' </summary>
        Private m_bEnabled As Boolean
        Private m_pEditor As IEditor

#End Region

        Public Sub New()
            MyBase.New()
            ' Caption, message and tooltip share one string entry, and OnClick names its undo
            ' operation with that same entry.
            m_category = StringTable.GetString(71)
            m_caption = StringTable.GetString(25031)
            m_message = StringTable.GetString(25031)
            m_toolTip = StringTable.GetString(25031)
            m_name = StringTable.GetString(25060)

            m_helpID = 1047
            m_helpFile = AppContext.HelpFilePath

        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                StringTables.Initialize()
                ' Unless the weighted sum of these four table entries is 28, the command is
                ' disabled and returns before the editor is hooked, so no editing event will set
                ' m_bEnabled.
                Dim bstr As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
                Select Case bstr
                    Case 28
                    Case Else
                        m_enabled = False
                        Exit Sub
                End Select

                ' A Nothing hook skips all setup without touching m_enabled, while a hook that is
                ' not IMxApplication sets it False.
                If Not hook Is Nothing Then
                    Dim pMxApp As ESRI.ArcGIS.ArcMapUI.IMxApplication
                    pMxApp = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                    If pMxApp IsNot Nothing Then
                        AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                        ' Assigning m_pEditorEvents attaches the handlers below, so the enabled
                        ' state follows editing events from here on.
                        Me.m_pEditor = EditorAccess.GetEditor()
                        Me.m_pEditorEvents = CType(m_pEditor, Editor)
                        Me.m_enabled = m_bEnabled
                    Else
                        Me.m_enabled = False
                    End If
                End If
            Catch ex As Exception
                MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
            End Try

        End Sub

        Public Overrides ReadOnly Property Enabled() As Boolean
            Get

                Return m_bEnabled
            End Get
        End Property

        Private Sub EnabledLocal() Handles m_pEditorEvents.OnStartEditing
            Try

                ' When editing starts, the current edit layer is tested with the string from entry
                ' 1992, and any error turns the command off.
                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992))

            Catch
                m_bEnabled = False
                Dim bR As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492))
            End Try
        End Sub

        Private Sub EnabledLocalCheck() Handles m_pEditorEvents.OnStopEditing
            Try

                ' This is the same test on stop editing with two False arguments, but here an
                ' error leaves m_bEnabled at its previous value.
                m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(1992), False, False)

            Catch
                Dim bR As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575))
            End Try
        End Sub

        Public Overloads Overrides Sub OnClick()
            Dim bRefreshTable As Boolean
            Dim bOperationOpen As Boolean = False

            Dim EnvExtentX As Double


            Dim m_pApplication As ESRI.ArcGIS.Framework.IApplication
            Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pDisplay As ESRI.ArcGIS.Carto.IActiveView
            Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing


            ' Editor Monitor
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
            Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
            Dim pEditFeatLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pTargetFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFeatCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pSpatRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
            Dim pCursor As ESRI.ArcGIS.Framework.IMouseCursor

            'Create cursor
            Try

                ' Each object is reached from the application stored in OnCreate: document, focus
                ' map, view extent, then the editor's current layer and its feature class.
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
                With pInvalidArea
                    .Display = m_pEditor.Display
                End With
                pCursor = New MouseCursorClass
                pCursor.SetCursor(2)

                ' This tolerance is computed only from the current view extent, not from the data.
                EnvExtentX = ArcObjectHelpers.ComputeExtentTolerance(pEnvelope)
                Dim dXYTolerance As Double = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pTargetFeatureClass)

                Dim numpolys As Integer = pTargetFeatureClass.FeatureCount(Nothing)
                ' n is one less than the decimal digit count of the XY tolerance, so if
                ' GetDecimalDigits returns 4, ET_TopoCleanPg receives 3.
                Dim n As Integer = ArcObjectHelpers.GetDecimalDigits(dXYTolerance) - 1
                pFeatCursor = pTargetFeatureClass.Search(Nothing, False)

                ' Attribute rules are looked up by layer name before the operation starts, so a
                ' failure here leaves nothing to abort.
                Dim attRulesX As Dictionary(Of String, AppContext.attRulesX) = AttributeUtilities.ET_GetAttDic(pEditFeatLayer.Name)
                ' All cleanup edits fall inside one operation named with the caption string, and
                ' bOperationOpen records that it is open.
                Me.m_pEditor.StartOperation()
                bOperationOpen = True
                bRefreshTable = TopologyCleanup.ET_TopoCleanPg(pTargetFeatureClass, EnvExtentX, n, attRulesX)
                Me.m_pEditor.StopOperation(StringTable.GetString(25031))
                ' The flag is cleared right after StopOperation, so an error from the table
                ' refresh cannot abort an operation that has already stopped.
                bOperationOpen = False
                TableWindowHelper.ET_RefreshTable(pEditFeatLayer)

            Catch
                ' The abort runs before the message box, so edits are rolled back while the error
                ' is shown.
                If bOperationOpen Then Me.m_pEditor.AbortOperation()
                Dim bR As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(5289))
            Finally
                ' The document, map and feature cursor go through ET_ReleaseObject, and the rest
                ' are just dropped. They start as Nothing so this block can run even when the Try
                ' fails early.
                ArcObjectHelpers.ET_ReleaseObject(pDocument)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                pEditLayers = Nothing
                ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)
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
