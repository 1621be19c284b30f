' Provides an ArcMap editor command that copies the selected features of a chosen source layer
' into the editor's current target layer. OnCreate connects to the editor's events, and two event
' handlers recompute m_bEditing, which Enabled returns, so the command becomes clickable only
' after one of those events reports a valid edit layer. OnClick asks for the source layer through
' a prompt form and saves the choice in settings. It may also ask for a buffer distance, then runs
' the copy inside one edit operation and refreshes the display and attribute table.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports CogoTools

Namespace CytaRen
''' <summary>
''' COM-visible so ArcMap can create the command by its ProgId; the three GUIDs below identify the
''' class, interface and events to COM.
''' </summary>
<ComClass(ETCopyFromLayerCommand.ClassId, ETCopyFromLayerCommand.InterfaceId, ETCopyFromLayerCommand.EventsId)> <ProgId("CytaRen.ETCopyFromLayerCommand")> Public NotInheritable Class ETCopyFromLayerCommand
	Inherits BaseCommand

#Region "COM GUIDs"
    ''' <summary>
    ''' These values are what registration records, so changing them orphans any existing
    ''' registration of the command.
    ''' </summary>
    Public Const ClassId As String = "bcdc04a4-43be-4a74-986b-67eec9a9cc3f"
    Public Const InterfaceId As String = "7db66b0d-ada6-409b-a397-45a6bac2dc09"
    Public Const EventsId As String = "c9d4827c-981f-49c8-8766-4c85cb5f9a3d"
#End Region
	
	#Region "COM Registration Function(s)"
		<ComRegisterFunction()> <ComVisible(False)> Public Shared Sub RegisterFunction(ByVal registerType As Type)
			' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType)
		End Sub
		
		<ComUnregisterFunction()> <ComVisible(False)> Public Shared Sub UnregisterFunction(ByVal registerType As Type)
			' Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType)
		End Sub
		
        ''' <summary>
        ''' Builds the registry key by formatting a string-table pattern with the type's GUID, then
        ''' adds it to the MxCommands category so ArcMap lists the command.
        ''' </summary>
        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Register(regKey)
        End Sub
        
        ''' <summary>
        ''' Mirrors the registration step with the same key so unregistering removes exactly what
        ''' was added.
        ''' </summary>
        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
            MxCommands.Unregister(regKey)
        End Sub
	#End Region
	
	Public Sub New()
		MyBase.New()
		
		'Commands Constructor
		Me.m_category = "ETCopyFromLayerCommand" 'localizable text
		Me.m_caption = "Copy Features From Selected Features on Layer" 'localizable text
		Me.m_message = "Copy Features From Selected Features on Layer" 'localizable text
		Me.m_toolTip = "Copy Features From Selected Features on Layer" 'localizable
		Me.m_name = "ET_GeoTools_Commands_ETCopyFromLayerCommand" 'unique id, non-localizable (e.g. "MyCategory_MyCommand")
		' Help topic number inside the help file set on the next line.
		Me.m_helpID = 1022
		Me.m_helpFile = AppContext.HelpFilePath
        Me.m_checked = False
    End Sub

#Region "Private Declaration(s)"
    ''' <summary>
    ''' Editor obtained in OnCreate; cast to IEditLayers in OnClick and used to start, stop or abort
    ''' the edit operation.
    ''' </summary>
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Same editor object typed as the coclass so WithEvents can route its sketch and selection
    ''' events to the Handles methods below.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Set by the event handlers and returned by Enabled; it starts False, so the command is
    ''' disabled until an event fires.
    ''' </summary>
    Private m_bEditing As Boolean
#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Unless this weighted sum of integer-table entries equals 28, the command is disabled
            ' and returns before connecting to the editor, so no events will ever enable it.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If
            If hook IsNot Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    ' Assigning the WithEvents field is what attaches the two handlers to the
                    ' editor's events.
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    ' At creation m_bEditing is normally still False, so this mirrors the state
                    ' that Enabled reports.
                    Me.m_enabled = m_bEditing
                Else
                    Me.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Any failure during setup is only shown to the user; fields not yet set remain
            ' Nothing.
            Dim x As MsgBoxResult = MsgBox(Err.Description, , "ETCopyFromLayerCommand")
        End Try
    End Sub

    ''' <summary>
    ''' Ignores m_enabled and reports only the state computed by the editor event handlers.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEditing
        End Get
    End Property

    Private Sub m_pEditorEvents_EditSketchModified() Handles m_pEditorEvents.OnSketchModified
        Try
            ' Re-evaluates, after every sketch change, whether the editor currently has a valid
            ' edit layer.
            m_bEditing = LayerUtilities.IsValidEditLayer("esriEditorEditing")
        Catch
            ' On failure the command is treated as not editable, so it becomes disabled.
            m_bEditing = False
            Dim x As MsgBoxResult = MsgBox("Error Number: " & Err.Number & vbCrLf & _
                    "Error Message: " & Err.Description & vbCrLf & _
                    "Error Source: " & Err.Source & vbCrLf & _
                    "Error occurred in m_pEditorEvents_EditSketchModified procedure of ETCopyFromLayerCommand.", MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_pEditorEvents_OnSelectionChanged() Handles m_pEditorEvents.OnSelectionChanged
        Try
            ' Same check as the sketch handler, run whenever the editor's selection changes.
            m_bEditing = LayerUtilities.IsValidEditLayer("esriEditorEditing")
        Catch
            Dim x As MsgBoxResult = MsgBox("Error Number: " & Err.Number & vbCrLf & _
                    "Error Message: " & Err.Description & vbCrLf & _
                    "Error Source: " & Err.Source & vbCrLf & _
                    "Error occurred in m_pEditorEvents_OnSelectionChanged procedure of ETCopyFromLayerCommand.", MsgBoxStyle.OkOnly)
        End Try
    End Sub


    Public Overrides Sub OnClick()
        Dim i As Integer
        Dim editlayers As IEditLayers
        Dim pEnvelope As IEnvelope
        Dim fClass As IFeatureClass
        Dim flayer As IFeatureLayer
        Dim iGeoDataset As IGeoDataset
        Dim mapCurrentMap As IMap
        Dim pMouseCursor As IMouseCursor
        Dim docMxDocument As IMxDocument = Nothing
        mapCurrentMap = Nothing
        editlayers = Nothing
        Dim invalidarea As IInvalidArea
        Dim bOperationOpen As Boolean = False
        Try
            Dim DoCopy As Boolean
            Dim AddressOver As Boolean
            Dim IsPolyLayer As Boolean
            Dim bufferdistance As Double
            Dim fn As ComboPromptWithFlagsForm

            ' The target is the editor's current layer; its shape type decides below whether
            ' polyline sources may need buffering.
            Dim lApplication As IApplication = CType(AppContext.MxApplication, IApplication)
            docMxDocument = CType(lApplication.Document, IMxDocument)
            mapCurrentMap = docMxDocument.FocusMap
            pEnvelope = docMxDocument.ActiveView.Extent

            editlayers = CType(m_pEditor, IEditLayers)
            flayer = editlayers.CurrentLayer
            fClass = flayer.FeatureClass
            IsPolyLayer = False
            If fClass.ShapeType = esriGeometryType.esriGeometryPolygon Then
                IsPolyLayer = True
            End If
            ' Captures the target class's extent source now, because fClass is later reassigned to
            ' the source class.
            iGeoDataset = CType(fClass, IGeoDataset)
            fn = New ComboPromptWithFlagsForm
            Dim sourceLayer As IFeatureLayer
            Dim b As String
            Dim sPriority As String
            Dim plpolygonoption As String
            Dim polygonoption As String
            Dim polylineoption As String
            Dim optr As String = SettingsAccess.Settings.Source_Layer
            ' The placeholder text is shown as "None" so the prompt does not preselect a
            ' placeholder.
            If optr = "Select Source Layer" Then optr = "None"
            b = fn.getModalResult("Copy Selected Features To Source Layer Or Select", "Clear", optr, pEnvelope, "Frequent_Fields.asp", False, True)
            Dim x As Integer = Len(b)
            ' A non-empty answer must name an existing layer; if it does not, the command quits
            ' silently without saving anything.
            If x > 0 Then
                Dim selLayer As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(b)
                If selLayer Is Nothing Then Return
                SettingsAccess.Settings.Source_Layer = b
            Else
                ' An empty answer is stored as "None"; the lookup below then finds no layer of
                ' that name unless one exists, and the user sees the invalid-layer message.
                SettingsAccess.Settings.Source_Layer = "None"
            End If
            SettingsAccess.Settings.Save()
            optr = SettingsAccess.Settings.Source_Layer
            If optr = "Select Source Layer" Then
                MsgBox("No Layer has been selected destination layer", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            sourceLayer = LayerUtilities.GetFeatureLayerByName(optr)
            If sourceLayer Is Nothing Then
                Dim x3 As MsgBoxResult = MsgBox("You did not Select a Valid Layer", MsgBoxStyle.OkOnly)
                Return
            End If
            ' Layers are compared by display name, so two different layers that share a name are
            ' also rejected.
            If sourceLayer.Name = flayer.Name Then
                Dim x3 As MsgBoxResult = MsgBox("Source and Destination Layers are the same. Please choose different Source Layer", MsgBoxStyle.OkOnly)
                Return
            End If
            ' From here fClass is the source class, so the shape test below inspects the source
            ' geometry.
            fClass = sourceLayer.FeatureClass
            polylineoption = SettingsAccess.Settings.Pl_PolylineAction
            polygonoption = SettingsAccess.Settings.Pl_PolygonAction
            plpolygonoption = SettingsAccess.Settings.Polyline_To_Polygon
            ' Priority is passed to the copy routine as the text of its integer value.
            sPriority = CStr(CInt(SettingsAccess.Settings.Priority))
            bufferdistance = SettingsAccess.Settings.Buffer_Distance
            ' A buffer distance is requested only when polyline sources are copied into a polygon
            ' target with the "Buffer" conversion option.
            If IsPolyLayer Then
                If fClass.ShapeType = esriGeometryType.esriGeometryPolyline Then
                    If plpolygonoption = "Buffer" Then
                        Dim bufferdistance2 As Double
                        Dim bufferForm As New NumericPromptForm
                        ' The prompt is prefilled with the stored distance; a positive entry
                        ' replaces it and is written back to settings.
                        bufferdistance2 = bufferForm.getModalResult("Enter Buffer Distance To Buffer Polylines By", CStr(bufferdistance), "frequent_fields.asp", False, pEnvelope)
                        If bufferdistance2 > 0 Then
                            bufferdistance = bufferdistance2
                            SettingsAccess.Settings.Buffer_Distance = bufferdistance
                        Else
                            ' A zero or negative distance aborts before any edit operation has
                            ' been started, so nothing needs undoing.
                            Dim x3 As MsgBoxResult = MsgBox("You did not enter valid Buffer Distance. Please try again", MsgBoxStyle.OkOnly)
                            Return
                        End If
                    End If
                End If
            End If
            ' Collects the areas that the copy touches so they can be redrawn together afterwards.
            invalidarea = New InvalidAreaClass
            invalidarea.Display = m_pEditor.Display
            pMouseCursor = New MouseCursorClass
            pMouseCursor.SetCursor(2)
            m_pEditor.StartOperation()
            ' Records that an operation is open so the error handler aborts it only when
            ' StartOperation has actually run.
            bOperationOpen = True
            AddressOver = SettingsAccess.Settings.AddressOver
            ' Copies the selected features of the named source layer into the target layer using
            ' the polyline, polygon, conversion, priority, buffer and address-overwrite settings
            ' gathered above.
            DoCopy = PolygonEditor.ET_CopySelectedFromLayer(flayer, sourceLayer.Name, invalidarea, Nothing, polylineoption, polygonoption, plpolygonoption, sPriority, bufferdistance, CType(AppContext.MxApplication, AppRef), AddressOver, i)
            ' Adds the target class's full extent, captured before fClass was reassigned, so the
            ' whole target layer is redrawn.
            invalidarea.Add(iGeoDataset.Extent)
            ' -2 is the ArcObjects value for all screen caches, so every cache of the display is
            ' refreshed.
            invalidarea.Invalidate(-2)
            ' Closing the operation makes the whole copy a single undoable edit.
            m_pEditor.StopOperation("Copy Selected Features From Selected Features on layer")
            bOperationOpen = False
            ' Refreshes any open attribute table of the target layer to show the new features.
            TableWindowHelper.ET_RefreshTable(flayer)
            Exit Sub
        Catch ex As Exception
            Dim x As MsgBoxResult = MsgBox("Error Number: " & Err.Number & vbCrLf & _
                    "Error Message: " & Err.Description & vbCrLf & _
                    "Error Source: " & Err.Source & vbCrLf & _
                    "Error occurred in ET_CopyFromLayerCommand.OnClick procedure.", MsgBoxStyle.OkOnly)
            ' Rolls back partial edits so a failed copy leaves no half-finished operation in the
            ' editor.
            If bOperationOpen Then m_pEditor.AbortOperation()
            Exit Sub
        Finally
            ' Runs on every exit path, including the early returns, releasing the COM references
            ' to the document and map.
            ArcObjectHelpers.ET_ReleaseObject(docMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(mapCurrentMap)
            flayer = Nothing
            invalidarea = Nothing
            pMouseCursor = Nothing
            fClass = Nothing
            iGeoDataset = Nothing
            pEnvelope = Nothing
        End Try
    End Sub
End Class
End Namespace
