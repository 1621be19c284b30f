Option Explicit On 

Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports CogoTools

Namespace CytaRen
''' <summary>
''' Command that splits the multipart features of the editor's current layer into single-part
''' features, as one undoable edit operation, with no area limit.
''' </summary>
<System.Runtime.InteropServices.ProgId("CytaRen.ETExplodeCommand"), _
 Microsoft.VisualBasic.ComClass("7834c053-d7c9-466e-9d9a-0df7f0f7286b", "4e8fa39f-cf36-4f2f-9323-1096ca85dd16", "9f65ff7e-cab0-4514-a80b-5cdef37cbf94")> _
Public NotInheritable Class ETExplodeCommand
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "Component Category Registration"
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)

        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)

        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Register and unregister must build the same key from the format string and class GUID.
        Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(key)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim key As String = String.Format(StringTable.GetString(1), registerType.GUID)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(key)
    End Sub

#End Region

    Public Const ClassId As String = "7834c053-d7c9-466e-9d9a-0df7f0f7286b"
    Public Const InterfaceId As String = "4e8fa39f-cf36-4f2f-9323-1096ca85dd16"
    Public Const EventsId As String = "9f65ff7e-cab0-4514-a80b-5cdef37cbf94"
    Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    Private m_bEnabled As Boolean
    ''' <summary>
    ''' Unlike the rectangle tool, no bitmap or cursor is set here.
    ''' </summary>
    Public Sub New()

        m_category = StringTable.GetString(71) 'localizable text
        m_caption = StringTable.GetString(26835)  'localizable text
        m_message = StringTable.GetString(26868)  'localizable text
        m_toolTip = StringTable.GetString(26868) 'localizable text
        m_name = StringTable.GetString(26919) 'unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
        m_checked = False
        m_helpID = 1024
        m_helpFile = AppContext.HelpFilePath

    End Sub

#Region "Overridden Class Methods"

    ''' <summary>
    ''' Occurs when this command is created
    ''' </summary>
    ''' <param name="hook">Instance of the application</param>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                Me.m_enabled = False
                Exit Sub
            End If
            ' When hook is Nothing, m_enabled keeps whatever value it already had.
            If Not hook Is Nothing Then

                'Get the reference to the application
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    AppContext.MxApplication = CType(hook, ESRI.ArcGIS.ArcMapUI.IMxApplication)

                    ' Get a reference to the Editor
                    m_pEditor = EditorAccess.GetEditor()
                    ' WithEvents needs the Editor class type to receive editor events.
                    m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    Me.m_enabled = m_bEnabled
                Else
                    Me.m_enabled = False
                End If
            End If


        Catch ex As Exception
            Dim st As MsgBoxResult = MsgBox(Err.Description, vbOKOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Example of how to find the state of the Enabled property. IMPORTANT: DO NOT 
    ''' check this property every time it is called, e.g. on OnPaint. This could impact the performance 
    ''' of ArcMap. The tool will not respond immediately to state changes but
    ''' will respond when the tool is clicked.  This behavior is consistent with the behavior
    ''' of other ActiveX Controls. If you need to ensure that the state of the tool is correct before 
    ''' responding, then add the test to the OnClick event.
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Availability comes from m_bEnabled, so the m_enabled values set in OnCreate do not
            ' decide it.
            Return m_bEnabled
        End Get
    End Property
    ''' <summary>
    ''' Sets availability from the product authorization check. On error, it turns the command off
    ''' and reports the error.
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
    ''' On error, m_bEnabled keeps its previous value and a different closing message is shown.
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
            Dim st As MsgBoxResult = MsgBox(stEx, vbOKOnly)

        End Try

    End Sub

    ''' <summary>
    ''' Occurs when this command is clicked
    ''' </summary>
    Public Overrides Sub OnClick()
        ' Explodes the current edit layer's features. Finally releases the COM references on every
        ' path.
        Dim pMXDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pFocusMap As IMap = Nothing
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = Nothing
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeaturelayer As IFeatureLayer
        Dim pFeaturClass As IFeatureClass
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pInvalidAreaObj As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim bOperationStarted As Boolean = False
        Try
            Dim pApp As IApplication
            pApp = AppContext.MxApplication

            pMXDoc = pApp.Document

            pFocusMap = pMXDoc.FocusMap
            pEditLayers = m_pEditor
            pFeaturelayer = pEditLayers.CurrentLayer
            pFeaturClass = pFeaturelayer.FeatureClass

            pGeoDataset = CType(pFeaturClass, ESRI.ArcGIS.Geodatabase.IGeoDataset)

            pSpatialRef = pGeoDataset.SpatialReference


            pInvalidAreaObj = New InvalidArea
            pInvalidAreaObj.Display = m_pEditor.Display

            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor
            pMouseCursor.SetCursor(2)

            Dim dFeatureClassCount As Double
            Dim nVertexCount As Integer

            dFeatureClassCount = ArcObjectHelpers.ET_SpatRef_GetXYTolerance(pFeaturClass)
            nVertexCount = ArcObjectHelpers.GetDecimalDigits(dFeatureClassCount) - 1

            ' OwnerCount_ starts at 0 here and is passed to LayerFeatures before ET_Explode
            ' receives it.
            Dim OwnerCount_ As Integer
            ' No spatial filter is applied: the cursor comes from the whole current edit layer.
            pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(OwnerCount_, pFeaturelayer, StringTable.GetString(287))

            ' A Nothing cursor returns before any edit operation is opened.
            If pFeatureCursor Is Nothing Then
                Dim st As MsgBoxResult = MsgBox(StringTable.GetString(5169))
                Exit Sub
            End If

            ' Opening the operation before ET_Explode puts every split into a single undo step.
            m_pEditor.StartOperation()
            bOperationStarted = True

            Dim Result_ As Boolean = PolylineOperations.ET_Explode(pFeaturelayer, pFeatureCursor, OwnerCount_, pInvalidAreaObj, pSpatialRef, AppContext.MxApplication)
            ' The redraw happens before StopOperation closes the operation.
            pInvalidAreaObj.Invalidate(-2)

            ' The undo name uses string 26796, not the caption string 26835, so it differs from
            ' the button text.
            m_pEditor.StopOperation(StringTable.GetString(26796))
            bOperationStarted = False
            TableWindowHelper.ET_RefreshTable(pFeaturelayer)

        Catch
            Dim stEx As String
            stEx = StringTable.GetString(339) & Err.Number
            stEx = stEx & StringTable.GetString(352) & Err.Description
            stEx = stEx & StringTable.GetString(357) & Err.Source
            stEx = stEx & StringTable.GetString(5289)
            Dim st As MsgBoxResult = MsgBox(stEx, vbOKOnly)
            If bOperationStarted Then
                m_pEditor.AbortOperation()
            End If
        Finally
            ' Runs after success, failure or the early return, so the feature cursor is released
            ' in every case.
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
        End Try
    End Sub

#End Region


End Class
End Namespace
