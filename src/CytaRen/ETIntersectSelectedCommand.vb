' Implements an ArcMap command that runs PolylineOperations.ET_SelectAndIntersect2 over a cursor
' of features from the current edit layer as one editor operation. OnCreate captures the editor
' and subscribes to OnStartEditing, which sets the g_bEnabled value that Enabled reports. OnClick
' gets the cursor from the layer and derives a tolerance from the active view's extent. It wraps
' the intersect call between StartOperation and StopOperation, redraws the dataset extent and
' aborts the operation if anything throws.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Editor
Imports ET = ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.ADF.CATIDs
Imports CogoTools


Namespace CytaRen
''' <summary>
''' COM class registered like the insert-vertex tool, but as a plain command that acts on click with
''' no mouse interaction.
''' </summary>
<ComClass(ETIntersectSelectedCommand.ClassId, ETIntersectSelectedCommand.InterfaceId, ETIntersectSelectedCommand.EventsId)> _
<ProgId("CytaRen.ETIntersectSelectedCommand")> _
Public NotInheritable Class ETIntersectSelectedCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM GUIDs"
    Public Const ClassId As String = "fa212156-725e-447c-a44f-a7e3823f8fcf"
    Public Const InterfaceId As String = "6349307b-cd54-403c-9b63-395abe1e8efa"
    Public Const EventsId As String = "934f1caf-4312-4570-bd89-d3be4e1f483b"
#End Region

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' The registry key is string-table entry 1 formatted with the class GUID, registered in
    ''' ArcMap's command category; unregistration builds the same key.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub

#End Region

#Region "Class Constructor"
    ''' <summary>
    ''' Sets captions and help; m_checked False keeps the button unpressed.
    ''' </summary>
    Public Sub New()

        MyBase.m_category = "ET GeoWorks"  'localizable text
        MyBase.m_caption = "Intersect Selected Polygon"  'localizable text 
        MyBase.m_message = "Intersect Selected Polygon"  'localizable text
        MyBase.m_toolTip = "Intersect Selected Polygon"  'localizable text
        MyBase.m_name = "Intersect_Selected_Polygon"

        MyBase.m_helpID = 1004
        MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath

        MyBase.m_checked = False
    End Sub
#End Region

#Region "Sub paling atas"
    ''' <summary>
    ''' Editor captured in OnCreate; OnClick reads its current layer and display and wraps the edit
    ''' in its operation.
    ''' </summary>
    Dim g_pEditor As IEditor
    ''' <summary>
    ''' Editor-class view of the same object, so WithEvents can receive OnStartEditing.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ET.Editor
    ''' <summary>
    ''' Value behind Enabled; False until OnStartEditing recomputes it.
    ''' </summary>
    Dim g_bEnabled As Boolean

#End Region

#Region "IDE Generated Code"
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try
            StringTables.Initialize()
            ' Unless this weighted sum of StringTables.IntTableA entries equals 28, the command is
            ' disabled and setup stops.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                Dim obj As Object
                obj = TryCast(hook, IMxApplication)
                If Not obj Is Nothing Then
                    CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                    g_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = CType(g_pEditor, ET.Editor)
                    ' No edit-state test runs here, so m_enabled just copies g_bEnabled, which is
                    ' still False unless OnStartEditing has already fired.
                    MyBase.m_enabled = g_bEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            MsgBox(Err.Description, , m_category)
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' ArcMap reads this to enable the button; it follows g_bEnabled, not m_enabled.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return g_bEnabled
        End Get
    End Property
    ''' <summary>
    ''' Re-tests the current edit layer against string-table entry 3024; any error disables the
    ''' command before the message box.
    ''' </summary>
    Private Sub SetEnable()
        Try
            g_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            g_bEnabled = False
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "Actor: InsertVertex.SetEnable", , Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the command when an edit session starts and the current layer passes the same test.
    ''' </summary>
    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
        Try
            g_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(3024))
        Catch ex As Exception
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "Actor: InsertVertex.OnStartEditing", , Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the intersect over the current edit layer's features as one undoable operation.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim intPolyClass As Integer
        Dim bIntersected As Boolean
        Dim pEditLayers As IEditLayers = Nothing
        Dim pEnv As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pFC As IFeatureClass
        Dim pFCursor As IFeatureCursor = Nothing
        Dim pFL As IFeatureLayer
        Dim pDS As IGeoDataset
        Dim g_pMap As IMap = Nothing
        Dim m_pMouseCursor As IMouseCursor
        Dim g_pMxDoc As IMxDocument = Nothing
        Dim invalidArea As IInvalidArea
        Dim bOperationStarted As Boolean = False

        Try
            Dim bAddressForOverlay As Boolean
            Dim fuzzyDistance As Double

            Dim pApp As IApplication = CogoTools.AppContext.MxApplication
            g_pMxDoc = pApp.Document  'As IMxDocument
            g_pMap = g_pMxDoc.FocusMap  'As Map
            pEnv = g_pMxDoc.ActiveView.Extent
            pEditLayers = g_pEditor
            pFL = pEditLayers.CurrentLayer  'As IFeatureLayer

            pFC = pFL.FeatureClass  'As IFeatureClass
            pDS = pFC
            Dim pSR As ISpatialReference = pDS.SpatialReference

            ' intPolyClass is handed to the helper along with the layer and string-table entry
            ' 474, then passed on to the intersect call.
            pFCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(intPolyClass, pFL, StringTable.GetString(474))

            ' A missing cursor ends the click before any operation opens; the Finally block still
            ' releases what was acquired.
            If pFCursor Is Nothing Then
                MsgBox("No features selected", , Nothing)
                Exit Sub
            End If
            ' The tolerance is derived from the active view's current extent rather than from the
            ' layer's data.
            fuzzyDistance = ArcObjectHelpers.ComputeExtentTolerance(pEnv)

            invalidArea = New ESRI.ArcGIS.Carto.InvalidAreaClass

            invalidArea.Display = g_pEditor.Display

            m_pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursorClass
            m_pMouseCursor.SetCursor(2)

            ' The flag is set right after StartOperation, so the Catch aborts only when an
            ' operation is actually open.
            g_pEditor.StartOperation()
            bOperationStarted = True
            ' The AddressOver user setting is passed through to the intersect routine.
            bAddressForOverlay = SettingsAccess.Settings.AddressOver

            bIntersected = PolylineOperations.ET_SelectAndIntersect2(pFL, pFCursor, intPolyClass, invalidArea, fuzzyDistance, bAddressForOverlay)


            ' The whole dataset extent, not just the view, is marked for redraw across all screen
            ' caches.
            invalidArea.Add(pDS.Extent)
            invalidArea.Invalidate(CShort(esriScreenCache.esriAllScreenCaches))
            ' Commits under the label shown for undo; the flag is then cleared so a failing table
            ' refresh does not abort committed edits.
            g_pEditor.StopOperation("Intersect Selected Polygon")
            bOperationStarted = False

            TableWindowHelper.ET_RefreshTable(pFL)
            ' Exit Sub inside Try still runs the Finally block.
            Exit Sub
        Catch ex As Exception
            ' The message is shown first, then any open operation is rolled back.
            MsgBox("blo Error, perhatikan call stack!" & vbCrLf & "Error Number: " & Err.Number & vbCrLf & "Error Description: " & Err.Description & vbCrLf & "Error Source: " & Err.Source & vbCrLf & "End of Report" & vbCrLf & "Actor: ETIntersectSelectedCommand.Click", , Nothing)
            If bOperationStarted Then
                g_pEditor.AbortOperation()
            End If
        Finally
            ' Releases the COM references for the document, map and cursor on every exit path.
            ArcObjectHelpers.ET_ReleaseObject(g_pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(g_pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFCursor)

            pFL = Nothing
            invalidArea = Nothing
            m_pMouseCursor = Nothing
            pFC = Nothing
            pDS = Nothing

            pEnv = Nothing

        End Try
    End Sub


End Class
End Namespace
