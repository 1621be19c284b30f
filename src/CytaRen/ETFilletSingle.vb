' Provides an ArcMap editor tool that fillets the node feature found under a mouse click, using a
' fillet value kept in saved settings. OnClick stores the focus map's active view, display
' transformation and screen display; OnMouseMove records the pointer position; OnKeyUp uses those
' saved fields to let the user change the fillet value with the S key. OnMouseDown requires
' exactly one matching feature near the click in the editor's current layer and runs the chamfer
' routine inside a single edit operation. The enabled state is held in m_Enabled, which OnCreate
' and the editor event handlers set, and the Enabled property reports it.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports TorvaRiaWorkTools
Imports TorvaRiaWorkTools.basRenveTia
Imports CogoTools

Namespace CytaRen
<ProgId("CytaRen.ETFilletSingle"), _
 ComClass(ETFilletSingle.ClassId, ETFilletSingle.InterfaceId, ETFilletSingle.EventsId)> _
Public NotInheritable Class ETFilletSingle
    Inherits BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identity of the tool; ClassId is the CLSID that registration writes under
    ''' HKEY_CLASSES_ROOT\CLSID.
    ''' </summary>
    Public Const ClassId As String = "caf46c21-81ae-4b1d-af46-fc3ce2c5e14c"
    Public Const InterfaceId As String = "d0adccb3-0f8a-40df-975e-ca1a7332f725"
    Public Const EventsId As String = "062eba12-fa96-4596-8823-7f8aaaef50f9"
#End Region

#Region "Class Constructor"
    Public Sub New()
        ' Caption, message, tooltip and category all come from the localized command text table,
        ' so changing these numbers changes what the user sees.
        MyBase.m_category = ET_GetCommandText(71)
        MyBase.m_caption = ET_GetCommandText(103435)
        MyBase.m_message = ET_GetCommandText(103468)
        MyBase.m_toolTip = ET_GetCommandText(103503)
        MyBase.m_name = ET_GetCommandName(103651)     'unique id, non-localizable (e.g. "MyCategory_MyCommand")

        ' Any failure while loading the help path, bitmap or cursor is swallowed, so the tool
        ' still gets created, with the base class defaults for whatever failed to load.
        Try
            MyBase.m_helpID = 1110
            MyBase.m_helpFile = AppContext.HelpFilePath
            MyBase.m_bitmap = ToolImageResources.fillet_single2
            Dim byteImageArr As Byte()
            byteImageArr = ToolImageResources.sel_new1
            ' The cursor is built from raw resource bytes through a memory stream, because a
            ' WinForms Cursor can be constructed from a stream.
            Dim ms As New System.IO.MemoryStream(byteImageArr)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try

    End Sub
#End Region


#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, so the tool shows up among the ArcMap
    ''' commands.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Shared Sub RegisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Shared Sub UnregisterFunction(ByVal registerType As System.Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

    End Sub

    ''' <summary>
    ''' The key is passed to MxCommands, which places the class in the ArcMap commands component
    ''' category.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As System.Type)
        ' The category key is the class's CLSID registry key, with the GUID in braces, e.g.
        ' "HKEY_CLASSES_ROOT\CLSID\{caf46c21-81ae-4b1d-af46-fc3ce2c5e14c}".
        Dim thisCATID As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        MxCommands.Register(thisCATID)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As System.Type)
        Dim thisCATID As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)

        MxCommands.Unregister(thisCATID)

    End Sub
#End Region

#Region "Class Variables, Properties, and Methods"
    ''' <summary>
    ''' m_editor is set once in OnCreate and used by OnMouseDown for the current layer, the display
    ''' and the edit operation, so OnCreate must have succeeded before a click does anything.
    ''' </summary>
    Dim m_editor As IEditor
    Dim WithEvents m_pEditorEvents As Editor
    ''' <summary>
    ''' Declared WithEvents so OnClick's assignment of the focus map wires up the AfterDraw handler.
    ''' </summary>
    Dim WithEvents m_pActiveViewEvents As Map
    Dim m_Enabled As Boolean

    Dim m_pitemname As String
    Dim m_pActiveView As IActiveView
    Dim m_pDisplayTransformation As IDisplayTransformation
    Dim m_pScreenDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer position in screen pixels, written by OnMouseMove and read by OnKeyUp to place
    ''' the prompt's search geometry.
    ''' </summary>
    Dim m_MouseX As Integer
    Dim m_MouseY As Integer
    Dim m_current As Boolean

    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try

            StringTables.Initialize()

            Dim iET As Long
            ' The tool stays disabled unless this weighted sum of four StringTables entries equals
            ' 28.
            iET = StringTables.IntTableA(5) * 2 + StringTables.IntTableA(2) + StringTables.IntTableA(9) + StringTables.IntTableA(8) * 2

            If iET <> 28 Then
                MyBase.m_enabled = False
                Return
            End If

            If hook Is Nothing Then Exit Sub

            If TypeOf hook Is IMxApplication Then
                AppContext.MxApplication = CType(hook, IMxApplication)
                m_editor = EditorAccess.GetEditor()
                ' Assigning the editor to the WithEvents field subscribes this tool to
                ' OnStartEditing and OnCurrentTaskChanged.
                m_pEditorEvents = m_editor

                ' When no edit session is running yet, m_Enabled stays False here and is set later
                ' by OnStartEditing.
                If m_editor.EditState = esriEditState.esriStateEditing Then
                    m_Enabled = LayerUtilities.IsValidEditLayer("{65B4EA11-C64A-4A60-A4B7-34DD7C98F2DD}")
                End If

                MyBase.m_enabled = m_Enabled
            Else
                MyBase.m_enabled = False
            End If

        Catch ex As System.Exception
            ' Err.Description is shown rather than ex.Message; both describe the caught exception
            ' in VB.
            System.Windows.Forms.MessageBox.Show(Err.Description, ET_GetCommandText(71))
        End Try

    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Reports the field kept current by the editor event handlers, not the base class flag
            ' that OnCreate sets.
            Return m_Enabled
        End Get
    End Property

    Private Sub m_pEditorEvents_OnCurrentTaskChanged() Handles m_pEditorEvents.OnCurrentTaskChanged

        Try
            ' Re-evaluates whether the tool may run each time the edit task changes; any error
            ' disables it.
            m_Enabled = LayerUtilities.IsValidEditLayer(ET_Copyright)

        Catch ex As Exception
            m_Enabled = False
            MsgBox("Danger: " & vbNewLine & " Error Number: " & Err.Number & vbNewLine & "Error Description: " & Err.Description & vbNewLine & "Error Source:" & Err.Source & vbNewLine & "ET_ControlLayerTOC", _
               MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_pEditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing

        Try
            ' Unlike the task-changed handler, a failure here leaves m_Enabled at its previous
            ' value.
            m_Enabled = LayerUtilities.IsValidEditLayer(ET_Copyright)

        Catch ex As Exception
            MsgBox("Danger: " & vbNewLine & " Error Number: " & Err.Number & vbNewLine & "Error Description: " & Err.Description & vbNewLine & _
            "Error Source:" & Err.Source & vbNewLine & "ET_ControlLayerTOC", _
               MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub m_pActiveViewEvents_OnAfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try

            '-----------------------------------------------------------------------------------------
            ' update display of screen after changes (just in case)
            '-----------------------------------------------------------------------------------------

            If m_pitemname = "null" Then
                ' Refreshes the whole active view only when m_pitemname holds the literal text
                ' "null".
                m_pActiveView.Refresh()
                m_pitemname = "null"
            End If

        Catch ex As Exception
            MsgBox("Danger: " & vbNewLine & " Error Number: " & Err.Number & vbNewLine & "Error Description: " & Err.Description & vbNewLine & _
            "Error Source:" & Err.Source & vbNewLine & "m_pActiveViewEvents_OnAfterDraw", _
               MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Public Overrides Sub OnClick()

        Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
        Dim pMxDoc As IMxDocument = pApp.Document

        m_pActiveView = CType(pMxDoc.FocusMap, IActiveView)

        ' These cached objects are what OnKeyUp relies on, so a key press before the tool has been
        ' clicked fails on a null transformation and ends in the error message box.
        m_pDisplayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
        m_pScreenDisplay = m_pActiveView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        Dim pSplit As New NumericPromptForm
        Dim pSearchGeometry As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pMouseMapLocation As ESRI.ArcGIS.Geometry.IPoint

        Try
            '-----------------------------------------------------------------------------------------
            ' calculate search geometry around mouse position on screen
            '-----------------------------------------------------------------------------------------
            pMouseMapLocation = m_pDisplayTransformation.ToMapPoint(m_MouseX, m_MouseY)
            ' A single point's envelope, enlarged by ratio 1.1 around its centre, is passed to the
            ' prompt form as the location hint.
            pSearchGeometry = pMouseMapLocation.Envelope
            pSearchGeometry.Expand(1.1, 1.1, True)

            Select Case keyCode

                Case System.Windows.Forms.Keys.S

                    Dim IFillet As Double
                    IFillet = SettingsAccess.Settings.Fillet
                    ' The prompt opens with the saved fillet value as its default.
                    IFillet = pSplit.getModalResult("Enter Fillet", IFillet, "TorvaRiaWizards", False, pSearchGeometry)

                    ' Zero or negative input is never saved, so cancelling or entering 0 keeps the
                    ' previous value.
                    If IFillet > 0 Then
                        SettingsAccess.Settings.Fillet = IFillet
                        SettingsAccess.Settings.Save()
                    End If

            End Select

        Catch ex As System.Exception
            MsgBox(Err.Description & vbCrLf, _
                  MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pMxDoc As IMxDocument = Nothing
        Dim pMap As IMap = Nothing
        Dim pFeatureClass As IFeatureClass = Nothing
        Dim pFCursor As IFeatureCursor = Nothing

        Dim pEditor As IEditor
        Dim pActiveView As IActiveView
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim pEditLayers As IEditLayers
        Dim pLayer As IFeatureLayer
        Dim pGeoDS As IGeoDataset
        Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pInvalidArea As IInvalidArea
        Dim pRubberBand As ESRI.ArcGIS.Display.IRubberBand
        Dim pMouseCursor As IMouseCursor

        Dim bOpStarted As Boolean = False
        Try

            pEditor = EditorAccess.GetEditor()

            Dim pMouseMapLocation As ESRI.ArcGIS.Geometry.IPoint
            Dim pIndex As Integer
            Dim bBeep As Boolean
            Dim isSelFinished As Boolean

            ' m_current is set on every click and no other code here reads it.
            m_current = True


            '---------------------------------------------------------------------------------------------------
            ' mouse down on map with fillet tool
            '---------------------------------------------------------------------------------------------------
            Dim pApp As IApplication = CType(AppContext.MxApplication, IApplication)
            pMxDoc = pApp.Document
            pMap = pMxDoc.FocusMap
            Dim pMapSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference = pMap.SpatialReference
            pActiveView = pMap
            pEditLayers = m_editor
            Dim pFeature As IFeature

            Dim IFillet As Double

            IFillet = SettingsAccess.Settings.Fillet

            ' A non-positive saved fillet stops the tool here, before any search or edit, with a
            ' localized message.
            If IFillet <= 0 Then
                MsgBox(ET_GetCommandText(103027),
                  MsgBoxStyle.OkOnly, ET_GetCommandText(71))

                Exit Sub
            End If


            pMouseMapLocation = pActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y)
            pEnvelope = pMouseMapLocation.Envelope

            '-----------------------------------------------------------------------------------------
            ' get search radius as 1 (one) times map-tolerance 
            '-----------------------------------------------------------------------------------------
            pEnvelope.Expand(pMxDoc.SearchTolerance, pMxDoc.SearchTolerance, False)

            '-----------------------------------------------------------------------------------------
            ' get layer from editor-view
            '-----------------------------------------------------------------------------------------
            pEditLayers = m_editor
            ' The current layer in the editor's target list is always used; the layer under the
            ' cursor has no effect.
            pLayer = pEditLayers.CurrentLayer
            pFeatureClass = pLayer.FeatureClass
            pGeoDS = pFeatureClass

            '-----------------------------------------------------------------------------------------
            ' get layer spatial reference and project envelope if necessary
            '-----------------------------------------------------------------------------------------
            pSpatialReference = pGeoDS.SpatialReference
            ' The envelope is tagged with the map's spatial reference before projecting, so
            ' Project converts from map coordinates to the layer's coordinates.
            pEnvelope.SpatialReference = pMapSpatialReference
            pEnvelope.Project(pSpatialReference)

            pIndex = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, pFeatureClass, pSpatialReference, ET_SQLNodes)
            ' Zero features or several ambiguous ones both just beep, so the user must click
            ' closer or zoom in until exactly one node lies in the box.
            Select Case pIndex
                Case Is <> 1
                    Beep()
                    Exit Sub
            End Select

            pMouseMapLocation.SpatialReference = pMapSpatialReference
            ' The click point is projected the same way so the chamfer routine receives it in
            ' layer coordinates.
            pMouseMapLocation.Project(pSpatialReference)


            pInvalidArea = New InvalidArea
            pInvalidArea.Display = m_editor.Display

            bBeep = SettingsAccess.Settings.AddressOver

            ' Searches the same box with the same filter a second time to obtain a cursor for the
            ' chamfer routine.
            pFCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, pFeatureClass, pSpatialReference, ET_SQLNodes, "CENTROID")

            pFeature = pFCursor.NextFeature
            If pFeature Is Nothing Then
                Beep()
                Exit Sub
            End If

            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            ' Starting the operation just before the chamfer call makes the whole fillet a single
            ' undoable step named by StopOperation.
            m_editor.StartOperation()
            bOpStarted = True

            isSelFinished = ChamferTools.ET_ChamferSingleRun(pFCursor, pFeatureClass, pFeature, pMouseMapLocation, pInvalidArea, IFillet, True, AppContext.MxApplication)

            ' Redraws every screen cache over the areas the chamfer routine added to pInvalidArea.
            pInvalidArea.Invalidate(esriScreenCache.esriAllScreenCaches)

            m_editor.StopOperation(ET_GetCommandText(103416))
            bOpStarted = False

            ' Refreshes any open attribute table for the layer so the edited rows appear there.
            TableWindowHelper.ET_RefreshTable(pLayer)


        Catch ex As Exception
            ' bOpStarted is True only between StartOperation and StopOperation, so an error
            ' outside that span never aborts an operation this tool didn't start.
            If bOpStarted Then m_editor.AbortOperation()
            MsgBox("Danger: " & vbNewLine & " Error Number: " & Err.Number & vbNewLine & "Error Description: " & Err.Description & vbNewLine & _
            "Error Source:" & Err.Source & vbNewLine & "m_pMap_OnClick Dangle", _
               MsgBoxStyle.OkOnly)
        Finally
            ' Explicitly releases the COM references to the document, map and cursor instead of
            ' waiting for garbage collection.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFCursor)

            pEditor = Nothing
            pActiveView = Nothing
            pEnvelope = Nothing
            pRubberBand = Nothing

            pEditLayers = Nothing
            pLayer = Nothing
            pFeatureClass = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDS = Nothing
        End Try

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            ' Only stores the position; OnKeyUp converts it to map coordinates when a key is
            ' released.
            m_MouseX = X
            m_MouseY = Y
        Catch ex As Exception
            MsgBox("Danger: " & vbNewLine & " Error Number: " & Err.Number & vbNewLine & "Error Description: " & Err.Description & vbNewLine & _
            "Error Source:" & Err.Source & vbNewLine & "ET_OnMouseMove ET_TraceExtend", _
               MsgBoxStyle.OkOnly)
        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region
End Class
End Namespace
