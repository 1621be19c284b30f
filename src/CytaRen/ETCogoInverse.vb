' Implements an ArcMap edit tool that runs a COGO inverse on the features of the current edit
' layer inside a rectangle the user drags. OnCreate attaches the tool to the ArcMap application
' and gets the editor. OnMouseDown then uses that editor through g_pEngineEditor. The Enabled
' property reports g_Enabled, which only the two layer-check methods set. OnMouseDown tracks the
' rectangle, projects it into the layer's spatial reference and opens a search cursor over the
' hits. It hands them, with the COGO precision and direction settings, to
' CogoFunctions.ET_CogoInverse inside one editor operation, which is aborted if anything throws.
Option Explicit On

Imports System.Runtime.InteropServices


Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports CogoTools


Namespace CytaRen
''' <summary>
''' Exposes the tool to COM under the three GUIDs below and the given ProgId, so ArcMap can create
''' it as a command.
''' </summary>
<ComClass(ETCogoInverse.ClassId, ETCogoInverse.InterfaceId, ETCogoInverse.EventsId), _
ProgId("CytaRen.ETCogoInverse")> _
Public NotInheritable Class ETCogoInverse
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identities for the class, its interface and its events; changing them gives the
    ''' tool a new identity that must be registered again.
    ''' </summary>
    Public Const ClassId As String = "d27addf8-53d6-4e92-aa88-c85baa1ce866"
    Public Const InterfaceId As String = "aa490ffe-c6c8-41d8-a8eb-f541974e7554"
    Public Const EventsId As String = "bcb27587-0bb8-4efc-a9f7-6834e5f4c79a"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs during COM registration of the assembly and adds the class to the ArcMap command
    ''' category.
    ''' </summary>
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
        ' The registry key comes from a string-table format entry filled with the class GUID.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        ' Uses the same key format as registration, so the entry removed is the one that was
        ' added.
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Editor obtained in OnCreate and used for the current layer, the redraw display and edit
    ''' operations; stays Nothing if OnCreate returns early.
    ''' </summary>
    Private g_pEngineEditor As ESRI.ArcGIS.Editor.IEditor
    ''' <summary>
    ''' The same editor object, declared WithEvents so this class can receive its events.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Enabled state reported to ArcMap; starts False.
    ''' </summary>
    Private g_Enabled As Boolean

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.m_category = StringTable.GetString(71)
        MyBase.m_caption = StringTable.GetString(5376)
        MyBase.m_message = StringTable.GetString(5401)
        MyBase.m_toolTip = StringTable.GetString(5401)
        MyBase.m_name = StringTable.GetString(5587)
        MyBase.m_helpID = 1044
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.cogoInverse_1

        ' A cursor that fails to load from the embedded resource is ignored, leaving m_cursor
        ' unset.
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            Me.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "ArcMap Command Overridden Methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' If the weighted sum of four integer-table entries is not 28, the tool is disabled
            ' and the editor is never looked up, so g_pEngineEditor stays Nothing.
            Dim lResultCodeMap As Integer = _
                (2 * StringTables.IntTableA(5)) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + (2 * StringTables.IntTableA(8))

            If Not (lResultCodeMap = 28) Then
                MyBase.m_enabled = False
                Exit Sub
            End If

            ' A hook that is not an ArcMap application disables the tool; a Nothing hook leaves
            ' m_enabled unchanged.
            If (Not hook Is Nothing) Then
                Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxApplication
                pDocument = TryCast(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)
                If Not (pDocument Is Nothing) Then
                    AppContext.MxApplication = hook
                    g_pEngineEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = g_pEngineEditor

                    ' Enabled is overridden to return g_Enabled, so later changes to that field,
                    ' not m_enabled, decide what ArcMap sees.
                    MyBase.m_enabled = g_Enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            Dim s As MsgBoxResult
            s = MsgBox(Err.Description, Title:=StringTable.GetString(71))
        End Try
    End Sub


    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return g_Enabled
        End Get
    End Property

    ''' <summary>
    ''' Sets g_Enabled from IsValidEditLayer for string-table entry 3024; on an exception it
    ''' disables the tool and shows the error number, message, source and method name.
    ''' </summary>
    Private Sub m_pEditor_OnCreate()
        Try
            g_Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            g_Enabled = False

            Dim msg As String = _
                "Error: " & Err.Number & ControlChars.NewLine & _
                "Message: " & Err.Description & ControlChars.NewLine & _
                "Source: " & Err.Source & ControlChars.NewLine & _
                "Function: 'm_pEditor_OnCreate'"

            Dim s As MsgBoxResult
            s = MsgBox(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Same check as m_pEditor_OnCreate, but an exception leaves g_Enabled at its previous value
    ''' instead of clearing it.
    ''' </summary>
    Private Sub m_pEditor_OnStartEditing()
        Try
            g_Enabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            Dim msg As String = _
                "Error: " & Err.Number & ControlChars.NewLine & _
                "Message: " & Err.Description & ControlChars.NewLine & _
                "Source: " & Err.Source & ControlChars.NewLine & _
                "Function: 'm_pEditor_OnStartEditing'"

            Dim add As MsgBoxResult
            add = MsgBox(msg)
        End Try
    End Sub


    Public Overrides Sub OnClick()
    End Sub

    ''' <summary>
    ''' Returning True tells ArcMap the tool handled the right click, so the default context menu is
    ''' not shown.
    ''' </summary>
    Public Overrides Function OnContextMenu(ByVal X As Integer, ByVal Y As Integer) As Boolean
        Return True
    End Function

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)


        Dim m_GeoDataset As IGeoDataset
        Dim m_FeatureClass As IFeatureClass
        Dim m_EditLayers As IEditLayers
        Dim m_FeatureLayer As IFeatureLayer
        Dim m_FeatureCursor As IFeatureCursor
        Dim m_Map As IMap
        Dim m_MxDoc As IMxDocument = Nothing
        Dim m_InvalidArea As IInvalidArea
        Dim m_Envelope As IEnvelope
        Dim m_Cursor2 As IMouseCursor

        m_Map = Nothing
        m_EditLayers = Nothing
        m_FeatureCursor = Nothing
        Dim m_SpatialReference As ISpatialReference
        ' Records whether StartOperation has run, so the error path aborts only an operation this
        ' call opened.
        Dim m_OperationOpen As Boolean = False

        Try

            Dim m_pApp As IApplication = AppContext.MxApplication
            m_MxDoc = m_pApp.Document
            m_Map = m_MxDoc.FocusMap
            m_EditLayers = g_pEngineEditor

            ' If the editor has no current layer, the next line throws and the error is reported.
            m_FeatureLayer = m_EditLayers.CurrentLayer

            m_FeatureClass = m_FeatureLayer.FeatureClass
            m_GeoDataset = m_FeatureClass
            m_SpatialReference = m_GeoDataset.SpatialReference


            ' get an envelope from the shape selection
            Dim m_Rubber As IRubberBand = New RubberEnvelope
            ' TrackNew lets the user drag a rectangle and returns Nothing if none was drawn; Exit
            ' Sub inside Try still runs Finally, so references are released.
            m_Envelope = m_Rubber.TrackNew(m_MxDoc.ActiveView.ScreenDisplay, Nothing)

            ' verify that an envelope was obtained
            If m_Envelope Is Nothing Then
                Exit Sub
            End If

            ' project the envelope to the spatial reference of the active feature class
            m_Envelope.SpatialReference = m_Map.SpatialReference
            ' Project needs the map's spatial reference set on the envelope first to convert it
            ' into the feature class's coordinates.
            m_Envelope.Project(m_SpatialReference)

            ' verify that the envelope overlaps the active feature layer
            Dim m_nmbr_selected_features As Integer
            ' The count both skips empty selections and is passed on to the inverse routine.
            m_nmbr_selected_features = LayerUtilities.ET_GetFeatureCountByGeometry(m_Envelope, m_FeatureClass, m_SpatialReference, StringTable.GetString(266))

            ' check whether there are any features in the envelope
            If (m_nmbr_selected_features = 0) Then
                Exit Sub
            End If

            ' initialize the invalid area that marks the regions that need updating
            m_InvalidArea = New InvalidArea
            ' Redraw regions gather against the editor's display and are invalidated once, after
            ' the inverse runs.
            m_InvalidArea.Display = g_pEngineEditor.Display

            ' create a mouse cursor
            m_Cursor2 = New MouseCursor
            m_Cursor2.SetCursor(2)

            ' get the number of shape-edit passes
            Dim m_NmbrPasses As Double
            Dim m_NmbrOfPasses As Integer

            m_NmbrPasses = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(m_FeatureClass)
            m_NmbrOfPasses = ArcObjectHelpers.GetDecimalDigits(m_NmbrPasses) - 1

            ' define the cursor for the shape work
            m_FeatureCursor = LayerUtilities.ET_SearchByGeometry(m_Envelope, m_FeatureClass, m_SpatialReference, StringTable.GetString(266), StringTable.GetString(474))
            ' A Nothing cursor shows a string-table message and ends before any edit operation
            ' starts.
            If m_FeatureCursor Is Nothing Then
                Dim s As MsgBoxResult
                s = MsgBox(StringTable.GetString(5169))
                Exit Sub
            End If

            Dim m_LinPrecision As Short

            ' Linear and angular precision, direction type and direction units come from the
            ' shared COGO settings and are passed unchanged to the inverse.
            m_LinPrecision = SettingsAccess.Settings.cogoLinPrec

            Dim m_AngPrecision As Short

            m_AngPrecision = SettingsAccess.Settings.cogoAngPrec

            Dim m_DirType As String

            m_DirType = SettingsAccess.Settings.cogoDirType

            Dim m_DirUnits As String

            m_DirUnits = SettingsAccess.Settings.cogoDirUnits

            ' The operation starts only after every lookup has succeeded, so no early exit leaves
            ' an operation open.
            g_pEngineEditor.StartOperation()
            m_OperationOpen = True

            Dim m_Result As Boolean

            ' The operation is stopped whenever this call returns without throwing.
            m_Result = CogoFunctions.ET_CogoInverse(m_FeatureLayer, m_FeatureCursor, m_nmbr_selected_features, m_InvalidArea, m_SpatialReference, m_LinPrecision, m_AngPrecision, m_DirType, m_DirUnits)

            m_InvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)
            ' stop the editing operation
            g_pEngineEditor.StopOperation(StringTable.GetString(5264))
            m_OperationOpen = False
            TableWindowHelper.ET_RefreshTable(m_FeatureLayer)

        Catch ex As Exception
            Dim msg As String = _
               "Error: " & Err.Number & ControlChars.NewLine & _
               "Message: " & Err.Description & ControlChars.NewLine & _
               "Source: " & Err.Source & ControlChars.NewLine & _
               "Function: 'OnMouseDown'"
            ' Aborting rolls back edits made since StartOperation; the flag avoids calling it
            ' before StartOperation or after StopOperation.
            If m_OperationOpen Then
                g_pEngineEditor.AbortOperation()
                m_OperationOpen = False
            End If
            Dim s As MsgBoxResult
            s = MsgBox(msg)

        Finally
            ' Runs on every path, including the early exits; the document, map and cursor are
            ' released explicitly and the other references are only dropped.
            ArcObjectHelpers.ET_ReleaseObject(m_MxDoc)
            ArcObjectHelpers.ET_ReleaseObject(m_Map)
            m_EditLayers = Nothing
            ArcObjectHelpers.ET_ReleaseObject(m_FeatureCursor)

            m_FeatureLayer = Nothing
            m_InvalidArea = Nothing
            m_Cursor2 = Nothing

            m_FeatureClass = Nothing
            m_GeoDataset = Nothing
            m_SpatialReference = Nothing
            m_Envelope = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The rectangle is tracked inside TrackNew during mouse down, so moves need no handling.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

    ''' <summary>
    ''' Mouse up needs no handling either, because TrackNew finishes the drag before OnMouseDown
    ''' continues.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub
#End Region

End Class
End Namespace
