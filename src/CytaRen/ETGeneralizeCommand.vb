' Implements an ArcMap command that generalizes the features returned by a layer-wide cursor on
' the current edit layer in a single click, with no rectangle to drag. OnCreate attaches editor
' start and stop events, which recompute m_isEnabled, the flag that Enabled reports. OnClick
' gathers the map and layer spatial references, opens the layer cursor, always prompts for a
' tolerance and saves it. It then runs the generalization inside a single edit operation that is
' aborted on error and redraws the dataset's whole extent. Unlike the tool, it keeps no view state
' between clicks.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports System.Runtime.InteropServices
Imports System.Management

Namespace CytaRen
<ComClass(ETGeneralizeCommand.ClassId, ETGeneralizeCommand.InterfaceId, ETGeneralizeCommand.EventsId), _
 ProgId("CytaRen.ETGeneralizeCommand")> _
Public NotInheritable Class ETGeneralizeCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the command's COM identity; changing them registers a different COM class.
    ''' </summary>
    Public Const ClassId As String = "a7c20825-e482-41e2-8bc2-ab9f78f24286"
    Public Const InterfaceId As String = "ab981674-d68f-4f94-8d5e-2cd78f48e0fd"
    Public Const EventsId As String = "c284b766-678b-4051-bfa9-3c813548203b"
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

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary> 
    ''' Required method for ArcGIS Component Category registration -  
    ''' Do not modify the contents of this method with the code editor. 
    ''' </summary> 
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The key inserts the type's GUID into a string-table format so that the command is listed
        ' in ArcMap's commands category.
        Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
    End Sub

    ''' <summary> 
    ''' Required method for ArcGIS Component Category unregistration -  
    ''' Do not modify the contents of this method with the code editor. 
    ''' </summary> 
    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
    End Sub
#End Region
#End Region

#Region "Class"

    ''' <summary>
    ''' m_pEditorEvents is the same editor object typed as the coclass so that the Handles clauses
    ''' can attach to its events. m_isEnabled is the value that Enabled reports.
    ''' </summary>
    Private m_editor As ESRI.ArcGIS.Editor.IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private m_isEnabled As Boolean


    ''' <summary>
    ''' The message and tooltip share one string-table entry, and the command starts unchecked.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Notice that IDs used here are intended for local testing.
        ' Make sure you have unique IDs for distributing your solution.
        m_category = CogoTools.StringTable.GetString(71) ' localizable text
        m_caption = CogoTools.StringTable.GetString(27401)
        m_message = CogoTools.StringTable.GetString(27422)
        m_toolTip = CogoTools.StringTable.GetString(27422)
        m_name = CogoTools.StringTable.GetString(27481)
        m_helpID = 1010
        m_helpFile = CogoTools.AppContext.HelpFilePath
        m_checked = False

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            CogoTools.StringTables.Initialize()
            ' If the weighted sum of these four table entries is not 28, the command is disabled
            ' and the hook is never read, so m_editor stays Nothing.
            If 2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8) <> 28 Then m_enabled = False : Exit Sub
            If Not hook Is Nothing Then

                If TypeOf hook Is IMxApplication Then
                    CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                    m_editor = CogoTools.EditorAccess.GetEditor
                    m_pEditorEvents = CType(m_editor, ESRI.ArcGIS.Editor.Editor)

                    ' m_isEnabled still has its default False here unless an editing event has
                    ' already fired, so the command starts disabled.
                    m_enabled = m_isEnabled
                Else
                    m_enabled = False
                End If
            End If
        Catch ex1 As Exception
            Dim response As MsgBoxResult = MsgBox(Err.Description, , CogoTools.StringTable.GetString(71))
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = m_isEnabled
        End Get
    End Property

    ''' <summary>
    ''' Starting an edit session re-checks the current edit layer against the criterion from the
    ''' string-table entry. Failure disables the command.
    ''' </summary>
    Private Sub EditorStateChanged() Handles m_pEditorEvents.OnStartEditing

        Try
            m_isEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(4483))
        Catch ex As System.Exception

            m_isEnabled = False

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                 & CogoTools.StringTable.GetString(352) & Err.Description _
                 & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492))

        End Try
    End Sub

    ''' <summary>
    ''' When editing stops, the flag is recomputed. On an exception it keeps its previous value and
    ''' only the message is shown.
    ''' </summary>
    Private Sub EditorRefreshed() Handles m_pEditorEvents.OnStopEditing
        Try
            m_isEnabled = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(4483))
        Catch ex As System.Exception

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                    & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575))
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim bz_Parts As Integer
        Dim k_GenTol As Double
        Dim l_Cursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim fd_SRn As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim fd_SRc As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim l_pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
        Dim currentFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim l_pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim l_pEnvelope As IEnvelope
        Dim n_IsFirstPoint As Boolean

        Dim boHook As ESRI.ArcGIS.Framework.IApplication
        Dim l_pMxDocument As IMxDocument = Nothing
        Dim by_PMap As IMap = Nothing
        Dim by_GeoDsfc As IGeoDataset
        Dim l_pEditor As ESRI.ArcGIS.Editor.IEditor
        Dim InvArea As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim l_pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor

        l_Cursor = Nothing

        Dim bOpStarted As Boolean = False
        Try

            boHook = CogoTools.AppContext.MxApplication
            l_pMxDocument = CType(boHook.Document, IMxDocument)

            by_PMap = l_pMxDocument.FocusMap
            fd_SRn = by_PMap.SpatialReference
            ' The visible extent is handed to the tolerance prompt.
            l_pEnvelope = l_pMxDocument.ActiveView.Extent

            ' Uses the editor cached in OnCreate, so OnCreate must have reached the editor lookup
            ' or later calls fail and the error is shown.
            l_pEditor = m_editor

            l_pEditLayers = l_pEditor
            currentFeatureLayer = l_pEditLayers.CurrentLayer
            l_pFeatureClass = currentFeatureLayer.FeatureClass

            'get spatial reference information from the feature class containing the polyline
            by_GeoDsfc = CType(l_pFeatureClass, IGeoDataset)
            fd_SRc = by_GeoDsfc.SpatialReference

            ' bz_Parts starts at zero and is passed both to this helper and later to ET_Generalize
            ' as its count argument.
            l_Cursor = CogoTools.LayerUtilities.ET_GetFeatureCursorFromLayer(bz_Parts, currentFeatureLayer, CogoTools.StringTable.GetString(287))

            ' Without a cursor the command reports and exits before any edit operation opens.
            If l_Cursor Is Nothing Then
                Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(27254))

                Exit Sub
            End If

            Dim by_Dlg As New CogoTools.NumericPromptForm

            'Input generalization tolerance
            k_GenTol = CogoTools.SettingsAccess.Settings.GenTol
            Dim n_EveryPar As Boolean = CogoTools.SettingsAccess.Settings.GenParEach

            ' The prompt always appears, whatever GenParEach says. Entering 1.5 saves 1.5, and
            ' entering 0 cancels the command.
            k_GenTol = by_Dlg.getModalResult(CogoTools.StringTable.GetString(27355) _
                                       , k_GenTol, CogoTools.StringTable.GetString(6779) _
                                       , False, l_pEnvelope)
            If k_GenTol <= 0 Then
                Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(25824))
                Exit Sub
            End If

            CogoTools.SettingsAccess.Settings.GenTol = k_GenTol
            CogoTools.SettingsAccess.Settings.Save()

            ' Clear inv. area
            InvArea = New ESRI.ArcGIS.Carto.InvalidAreaClass
            ' ET_Generalize can add changed shapes to this invalid area, which is bound to the
            ' editor's display.
            InvArea.Display = m_editor.Display


            'changes cursor to Wait cursor.
            l_pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursorClass
            l_pMouseCursor.SetCursor(2)


            ' Opened after the prompt, so cancelling never leaves an empty operation. bOpStarted
            ' lets the Catch block abort only an open operation.
            m_editor.StartOperation()
            bOpStarted = True

            n_IsFirstPoint = CogoTools.PolylineOperations.ET_Generalize(l_Cursor, k_GenTol, fd_SRc, fd_SRn, bz_Parts, InvArea, CogoTools.AppContext.MxApplication)
            ' Adding the dataset's full extent makes the redraw cover every feature the layer
            ' cursor could have changed.
            InvArea.Add(by_GeoDsfc.Extent)


            InvArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))

            ' The flag is cleared right after commit, so a failure in the table refresh does not
            ' abort committed edits.
            m_editor.StopOperation(CogoTools.StringTable.GetString(27374))
            bOpStarted = False
            CogoTools.TableWindowHelper.ET_RefreshTable(currentFeatureLayer)

        Catch ex1 As System.Exception
            If bOpStarted Then m_editor.AbortOperation()

            Dim response As MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number _
                        & CogoTools.StringTable.GetString(352) & Err.Description _
                        & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4275))
        Finally

            ' These COM references are released on success, on the early Exit Sub paths and after
            ' errors alike.
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(l_pMxDocument)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(by_PMap)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(l_Cursor)

            currentFeatureLayer = Nothing
            InvArea = Nothing
            l_pMouseCursor = Nothing
            l_pFeatureClass = Nothing
            by_GeoDsfc = Nothing
            l_pEnvelope = Nothing
        End Try
    End Sub

#End Region

End Class
End Namespace
