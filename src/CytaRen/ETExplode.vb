' An ArcMap editing tool that lets the user drag a rectangle and passes the current edit layer's
' features inside it to PolylineOperations.ET_Explode as one edit operation. OnCreate must run
' first, because it stores AppContext.MxApplication and m_pEditor, and OnMouseDown reads both.
' Hooking m_pEditorEvents makes the editor's start and stop editing events recompute m_bEnabled,
' which the Enabled property reports. Every failure is shown in a message box whose text is
' assembled from StringTable entries and the current Err values.
Option Explicit On 

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports CogoTools

Namespace CytaRen
 ''' <summary>
 ''' The three GUIDs here are the same as the ClassId, InterfaceId and EventsId constants declared
 ''' below, so changing one set without the other gives the class a different COM identity.
 ''' </summary>
 <System.Runtime.InteropServices.ProgId("CytaRen.ETExplode"), _
 Microsoft.VisualBasic.ComClass("6cd5640f-9b81-4b2b-a1db-b7714f626a21", "2a234155-f9a9-4b8f-8b40-d043f5d01c63", "687343b3-41d2-410f-9739-6498184b87dc")> _
Public NotInheritable Class ETExplode
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, and adds the class to ArcMap's MxCommands
    ''' component category so ArcMap can list it as a command.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), System.Runtime.InteropServices.ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Registration and unregistration format the same string-table entry with the same type
        ' GUID, so both address the same category key.
        Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(key)
    End Sub

#End Region

    Public Const ClassId As String = "6cd5640f-9b81-4b2b-a1db-b7714f626a21"
    Public Const InterfaceId As String = "2a234155-f9a9-4b8f-8b40-d043f5d01c63"
    Public Const EventsId As String = "687343b3-41d2-410f-9739-6498184b87dc"
    ''' <summary>
    ''' The editor supplies the current layer, the display and the start, stop and abort calls for
    ''' edit operations.
    ''' </summary>
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    ''' <summary>
    ''' This is the same editor object as m_pEditor, held as the Editor class so WithEvents can
    ''' attach the OnStartEditing and OnStopEditing handlers.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Stays False until an editor event sets it, so the tool is unavailable outside an edit
    ''' session.
    ''' </summary>
    Private m_bEnabled As Boolean
    '
    Public Sub New()
        MyBase.New()
        MyBase.m_category = StringTable.GetString(71) 'Register the name of your Categor
        MyBase.m_caption = StringTable.GetString(86410) 'Provide a caption/name for your Extension
        MyBase.m_message = StringTable.GetString(86410) 'Provide a description of your Extension (optional)
        MyBase.m_toolTip = StringTable.GetString(86425) 'Provide text for the tooltip (optional)
        MyBase.m_name = StringTable.GetString(86621)
        MyBase.m_helpID = 1024
        MyBase.m_helpFile = AppContext.HelpFilePath
        MyBase.m_bitmap = ToolImageResources.explode1
        ' If the embedded cursor resource cannot be read, the exception is swallowed and the tool
        ' keeps the base class's cursor.
        Try
            Dim strm As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            Me.m_cursor = New System.Windows.Forms.Cursor(strm)
        Catch ex As Exception
        End Try
    End Sub

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Occurs when this tool is created
    ''' </summary>
    ''' <param name="hook"> Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try

            ' The tables must be initialized before IntTableA is read on the next line.
            StringTables.Initialize()
            ' If the weighted sum of these four table entries is not 28, the sub returns before
            ' the editor is hooked, so no editing event ever sets m_bEnabled and the tool stays
            ' unavailable.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If
            ' With a Nothing hook, neither the application nor the editor is stored.
            If Not hook Is Nothing Then
                'Get the reference to the application
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                    ' Get a reference to the Editor
                    m_pEditor = EditorAccess.GetEditor()
                    ' Assigning the WithEvents field is what connects the two editing handlers
                    ' below.
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    Me.m_enabled = m_bEnabled
                Else
                    Me.m_enabled = False
                End If
            End If


        Catch ex As Exception
            ' The caption uses string-table entry 71, the same text that was registered as the
            ' category.
            Dim st As MsgBoxResult = MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Availability comes from m_bEnabled, so the m_enabled values set in OnCreate do not decide
    ''' it.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
    End Property


    ''' <summary>
    ''' When an edit session starts, the tool becomes available only if IsValidEditLayer accepts
    ''' string-table entry 4483. If that check throws, the tool is disabled and the error number,
    ''' description and source are shown.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try

            'Enable it 
            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch
            m_bEnabled = False
            Dim stEx As String
            stEx = StringTable.GetString(339) & Err.Number
            stEx = stEx & StringTable.GetString(352) & Err.Description
            stEx = stEx & StringTable.GetString(357) & Err.Source
            stEx = stEx & StringTable.GetString(4492)
            Dim st As MsgBoxResult = MsgBox(stEx, vbOKOnly)

        End Try

    End Sub


    ''' <summary>
    ''' Same check as m_pEditorEvents_OnStartEditing, but on error m_bEnabled keeps its previous value and a different
    ''' closing message is shown.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing
        Try

            'Enable it 
            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483))
        Catch

            Dim stEx As String
            stEx = StringTable.GetString(339) & Err.Number
            stEx = stEx & StringTable.GetString(352) & Err.Description
            stEx = stEx & StringTable.GetString(357) & Err.Source
            stEx = stEx & StringTable.GetString(4575)
            MsgBox(stEx, vbOKOnly)

        End Try

    End Sub

    ''' <summary>
    ''' Occurs when this tool is clicked
    ''' </summary>
    Public Overrides Sub OnClick()

    End Sub


    ''' <summary>
    ''' Occurs when this tool receives an MouseDown event
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        ' All locals are declared outside Try so that Finally can release whichever of them were
        ' set before a failure.
        Dim pMXDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pFocusMap As IMap = Nothing
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeaturelayer As IFeatureLayer
        Dim pFeaturClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pEnvelope As IEnvelope
        Dim pInvalidAreaObj As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
        ' Tracks whether StartOperation has run, so that Catch aborts only an operation that was
        ' actually opened.
        Dim bOperationOpen As Boolean = False
        Try
            Dim pApp As IApplication
            pApp = AppContext.MxApplication

            pMXDoc = pApp.Document

            pFocusMap = pMXDoc.FocusMap
            pEditLayers = m_pEditor
            ' The tool acts on the editor's current layer, not on a layer selected in the table of
            ' contents.
            pFeaturelayer = pEditLayers.CurrentLayer
            pFeaturClass = pFeaturelayer.FeatureClass

            pGeoDataset = CType(pFeaturClass, ESRI.ArcGIS.Geodatabase.IGeoDataset)

            pSpatialRef = pGeoDataset.SpatialReference

            Dim pRubberEnvelope As ESRI.ArcGIS.Display.IRubberBand
            pRubberEnvelope = New ESRI.ArcGIS.Display.RubberEnvelope

            ' TrackNew lets the user drag a rectangle on the active view's screen display. A
            ' Nothing result ends the click without any change.
            pEnvelope = CType(pRubberEnvelope.TrackNew(pMXDoc.ActiveView.ScreenDisplay, Nothing), IEnvelope)
            If pEnvelope Is Nothing Then
                Exit Sub
            End If

            ' The tracked envelope is in the map's coordinates. Tagging it with the map's spatial
            ' reference and then projecting it into the feature class's reference lets the spatial
            ' query compare coordinates in the same system.
            pEnvelope.SpatialReference = pFocusMap.SpatialReference
            pEnvelope.Project(pSpatialRef)

            Dim OwnerCount_ As Integer
            ' Counts the features that meet the envelope under the filter in string entry 266. A
            ' count of zero exits before the cursor is changed or an edit operation is opened.
            OwnerCount_ = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeaturClass, pSpatialRef, StringTable.GetString(266))
            If OwnerCount_ = 0 Then Exit Sub


            ' The InvalidArea is bound to the editor's display and collects the regions ET_Explode
            ' changes, so the Invalidate call after the explode redraws them.
            pInvalidAreaObj = New InvalidArea
            pInvalidAreaObj.Display = m_pEditor.Display

            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            pMouseCursor.SetCursor(2)

            Dim dFeatureClassCount As Double
            Dim nVertexCount As Integer

            dFeatureClassCount = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeaturClass)
            nVertexCount = ArcObjectHelpers.GetDecimalDigits(dFeatureClassCount) - 1

            ' The cursor uses the same envelope, spatial reference and filter string as the count
            ' above, and that count is passed to ET_Explode together with the cursor.
            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeaturClass, pSpatialRef, StringTable.GetString(266), StringTable.GetString(474))

            If pFeatureCursor Is Nothing Then
                Dim st As MsgBoxResult = MsgBox(StringTable.GetString(5169))
                Exit Sub
            End If

            ' Everything ET_Explode writes falls inside this one operation, so a single undo
            ' reverses it. StopOperation names the operation with the tool's caption text.
            m_pEditor.StartOperation()
            bOperationOpen = True

            Dim Result_ As Boolean = PolylineOperations.ET_Explode(pFeaturelayer, pFeatureCursor, OwnerCount_, pInvalidAreaObj, pSpatialRef, AppContext.MxApplication)


            pInvalidAreaObj.Invalidate(-2)

            m_pEditor.StopOperation(StringTable.GetString(86410))
            bOperationOpen = False

            ' Refreshes any open attribute table for the layer so that it shows the new rows.
            TableWindowHelper.ET_RefreshTable(pFeaturelayer)


        Catch
            Dim stEx As String
            stEx = StringTable.GetString(339) & Err.Number
            stEx = stEx & StringTable.GetString(352) & Err.Description
            stEx = stEx & StringTable.GetString(357) & Err.Source
            stEx = stEx & StringTable.GetString(5289)
            ' Aborting discards the partial edits made inside the open operation before the error
            ' is reported.
            If bOperationOpen Then m_pEditor.AbortOperation()
            Dim st As MsgBoxResult = MsgBox(stEx, vbOKOnly)
        Finally
            ' The document, map and feature cursor are released through ET_ReleaseObject. The
            ' other references are only set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(pMXDoc)
            ArcObjectHelpers.ET_ReleaseObject(pFocusMap)
            pEditLayers = Nothing
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pFeaturelayer = Nothing
            pInvalidAreaObj = Nothing
            pMouseCursor = Nothing
            pFeaturClass = Nothing
            pGeoDataset = Nothing
            pSpatialRef = Nothing
            pEnvelope = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Occurs when this tool receives an MouseMove event
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

    ''' <summary>
    ''' Occurs when this tool receives an MouseUp event
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region

End Class
End Namespace
