' Provides an ArcMap tool that passes the features inside a dragged rectangle to
' GraphicsGenerators.ET_EnvelopeGraphics, with a flag taken from the mouse button pressed. The
' features come from the layer named in the session's layer combo box. OnCreate checks a table
' checksum and keeps the host application in AppContext for later calls. Enabled decides
' availability from the chosen layer on every query. OnClick binds the tool to the focus map and
' its AfterDraw event before drawOverlay can act, and OnMouseDown tracks, projects, counts,
' searches and releases in that order.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports CogoTools
Imports System.Runtime.InteropServices
Namespace CytaRen

''' <summary>
''' Exposed to COM under the ProgId and three GUIDs below; ArcMap finds the tool through them, so
''' they must not change once the tool is registered.
''' </summary>
<ComClass(ETEnvelopeGraphics.ClassId, ETEnvelopeGraphics.InterfaceId, ETEnvelopeGraphics.EventsId), _
 ProgId("CytaRen.ETEnvelopeGraphics")> _
Public NotInheritable Class ETEnvelopeGraphics
    Inherits BaseTool

#Region "Class Constants"
    ''' <summary>
    ''' COM identities for the class, interface and events used by the ComClass attribute above; new
    ''' values would make the tool appear as a different component.
    ''' </summary>
    Public Const ClassId As String = "59868c47-ec6a-402d-a85d-7e8afba9aab4"
    Public Const InterfaceId As String = "d7d5a63b-3a41-4b2d-be5c-a024d87e47d8"
    Public Const EventsId As String = "fa23321c-11b7-4610-8be9-dd42b62fc99a"
#End Region

    ' to Members
    Private enableAll As Boolean
    ''' <summary>
    ''' Holds string table entry &amp;H5E or &amp;H65; drawOverlay refreshes only while it holds
    ''' &amp;H5E.
    ''' </summary>
    Private refreshScreen As String
    Private m_pActiveView As IActiveView
    ''' <summary>
    ''' WithEvents field: the Map assigned in OnClick is the one whose AfterDraw fires drawOverlay,
    ''' and replacing it detaches the earlier map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Private m_pDispTrans As IDisplayTransformation
    Private m_pScrnDisplay As IScreenDisplay
    ''' <summary>
    ''' Last pointer X in screen pixels, written by OnMouseMove.
    ''' </summary>
    Private MouseX As Integer
    Private MouseY As Integer
    Private drawMode As Boolean

#Region "Class Factory Registration"

    ' <summary>Required class factory registration method.</summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    ' <summary>Required class factory unregistration method.</summary>
    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    ''' <summary>
    ''' Formats string table entry 1 with the class GUID into a registry key and registers it in the
    ''' ArcMap commands category; unregistering formats the same key and removes it.
    ''' </summary>
    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim compCatMgr As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Register(compCatMgr)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim compCatMgr As String = String.Format(StringTable.GetString(1), registerType.GUID)
        MxCommands.Unregister(compCatMgr)
    End Sub

#End Region

#Region "ArcMap commands (IToolControl methods)"

    Public Sub New()
        m_category = StringTable.GetString(&H47)
        ' Caption, message, tooltip and name are string table entries; message and tooltip use the
        ' same one.
        m_caption = StringTable.GetString(&H1F87)
        m_message = StringTable.GetString(&H1FC2)
        m_toolTip = StringTable.GetString(&H1FC2)
        m_name = StringTable.GetString(&H2098)

        ' Load an image and use for the Command (menu items, toolbar buttons)
        ' Assign a help file and help ID.
        m_helpID = 1056
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.env_g1
        ' If the cursor resource cannot be read, the exception is dropped and the base cursor
        ' stays, so the tool is still created.
        Try
            Dim ms As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called once when ArcMap creates the tool. A wrong checksum disables the tool before the hook
    ''' is looked at. An IMxApplication hook is saved in AppContext, any other hook disables the
    ''' tool, and a null hook changes nothing. m_enabled gets the enableAll value last left by the
    ''' Enabled getter, False if it has never run.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The tool stays disabled unless 2*A(5) + A(2) + A(9) + 2*A(8) equals 28.
            ' StringTables.Initialize is called before any entry is read.
            Dim checkSum As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If checkSum <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_enabled = enableAll
                Else
                    m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Errors are reported with their description under the command category as the title;
            ' the enabled state stays as set before the error.
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(&H47))
        End Try
    End Sub

    'Enabled the Tool
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Evaluated on every query. It gives False for a blank layer name or an unknown layer,
            ' and otherwise the result of the geometry test for entry &H40. The value is stored in
            ' enableAll too.
            If Len(Trim(AppContext.AppSession.cboLayerSource.Text)) > 0 Then
                Dim boxLayer As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.cboLayerSource.Text))

                If boxLayer Is Nothing Then
                    enableAll = False
                Else
                    enableAll = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(&H40), boxLayer)
                End If
            Else
                enableAll = False
            End If

            Return enableAll
        End Get
    End Property

    ''' <summary>
    ''' Fires after each draw of the map hooked in OnClick. The view is refreshed only once per
    ''' &amp;H5E value, because refreshScreen becomes &amp;H65 right after the refresh, which stops
    ''' the redraw from triggering another refresh.
    ''' </summary>
    Private Sub drawOverlay(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If refreshScreen = StringTable.GetString(&H5E) Then

                '*** Verify correct selection of Layer
                ' Display Selected Geometry
                m_pActiveView.Refresh()
                refreshScreen = StringTable.GetString(&H65)
            End If
        Catch e As Exception
            ' Builds the message from error number, description and source separated by string
            ' table entries; the last entry identifies this handler.
            MsgBox(StringTable.GetString(&H153) & Err.Number.ToString & StringTable.GetString(&H160) & Err.Description & StringTable.GetString(&H165) & Err.Source & StringTable.GetString(&H1224), MsgBoxStyle.OKOnly)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the tool to whichever map has focus when it is clicked; drawOverlay depends on
    ''' m_pActiveView set here.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim pApp As IApplication
        Dim pDoc As IMxDocument
        ' Return the active view from ArcMap (either MapView or PageLayoutView)
        pApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        pDoc = CType(pApp.Document, IMxDocument)
        m_pActiveView = CType(pDoc.FocusMap, IActiveView)


        m_pDispTrans = m_pActiveView.ScreenDisplay.DisplayTransformation


        ' Return the focus map
        m_pActiveViewEvents = CType(pDoc.FocusMap, Map)

        m_pScrnDisplay = m_pActiveView.ScreenDisplay
    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try
            Select Case keyCode
                ' Key code 113 is F2 and opens help; other keys do nothing, and help errors are
                ' ignored.
                Case 113 'F2

                    '*** Add Help File

                    AppContext.ET_ShowHelp(0, StringTable.GetString(&H1751))

            End Select
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    ''' <summary>
    ''' Runs one complete selection per press. It exits without a message when the layer or feature
    ''' class is missing, the drag is cancelled, or the rectangle contains no features.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Dim Ret As Boolean
        Dim app As IApplication
        Dim doc As IMxDocument = Nothing

        Dim pActiveView As IActiveView
        Dim pEnvelope As IEnvelope
        Dim featureclass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim pGeoData As IGeoDataset
        Dim pGeomSpaceRef As ISpatialReference
        Dim pMap As IMap = Nothing
        Dim Value As Integer
        Dim bndsGraphics As IInvalidArea
        Dim mc As IMouseCursor
        Dim rubberball As IRubberBand

        Try
            ' TrackNew on a RubberEnvelope follows the drag and returns the rectangle as an
            ' envelope.
            rubberball = New RubberEnvelope
            drawMode = True
            Dim Add As Boolean

            app = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
            doc = CType(app.Document, IMxDocument)
            pMap = doc.FocusMap
            pActiveView = CType(pMap, IActiveView)
            ' Trimmed like the lookup in Enabled; the ID field name is used untrimmed.
            Dim layerName As String = Trim(AppContext.AppSession.cboLayerSource.Text)
            Dim idFieldName As String = AppContext.AppSession.cboIDSource.Text

            '*** Get the Layer
            pFeatureLayer = LayerUtilities.GetFeatureLayerByName(layerName)
            If pFeatureLayer Is Nothing Then Exit Sub
            featureclass = pFeatureLayer.FeatureClass
            If featureclass Is Nothing Then Exit Sub
            pGeoData = CType(featureclass, IGeoDataset)
            pGeomSpaceRef = pGeoData.SpatialReference

            '  Create new envelope for EnvelopeGraphics
            pEnvelope = CType(rubberball.TrackNew(pActiveView.ScreenDisplay, Nothing), IEnvelope)

            'if the drag event didn't occur then exit
            If pEnvelope Is Nothing Then Exit Sub

            ' Assigning the map's spatial reference first lets Project move the rectangle into the
            ' feature class's reference, so the count and search use the layer's coordinate
            ' system.
            pEnvelope.SpatialReference = pMap.SpatialReference
            pEnvelope.Project(pGeomSpaceRef)

            ' Counted with the same envelope, class, reference and filter entry as the search, and
            ' passed to the generator; a count of zero or less ends the press before a cursor is
            ' opened.
            Value = LayerUtilities.ET_GetFeatureCountByGeometry(pEnvelope, featureclass, pGeomSpaceRef, StringTable.GetString(&H10A))
            If Value <= 0 Then Exit Sub
            Dim pArea As IArea = CType(pEnvelope, IArea)

            ' Button 1 sets Add to False and every other value sets it to True. For example,
            ' pressing with button 2 passes True to ET_EnvelopeGraphics.
            Select Case Button
                Case 1
                    Add = False
                Case Else
                    Add = True
            End Select


            pFeatureCursor = LayerUtilities.ET_SearchByGeometry(pEnvelope, featureclass, pGeomSpaceRef, StringTable.GetString(&H10A), StringTable.GetString(&H1DA))
            mc = New MouseCursor()
            mc.SetCursor(2)
            Ret = GraphicsGenerators.ET_EnvelopeGraphics(pFeatureCursor, idFieldName, Value, CType(AppContext.MxApplication, AppRef), Add)

        Catch e As Exception
            MsgBox(StringTable.GetString(&H153) & Err.Number.ToString & StringTable.GetString(&H160) & Err.Description & StringTable.GetString(&H165) & Err.Source & StringTable.GetString(&H4BE), MsgBoxStyle.OKOnly)
        Finally
            ' Finally runs after every Exit Sub as well, so ET_ReleaseObject gets the document,
            ' map and feature cursor on every path; doc and pFeatureCursor start as Nothing for
            ' exits before they are assigned.
            ArcObjectHelpers.ET_ReleaseObject(doc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
            pActiveView = Nothing
            pEnvelope = Nothing
            rubberball = Nothing
            pFeatureLayer = Nothing
            featureclass = Nothing
            pGeomSpaceRef = Nothing
            bndsGraphics = Nothing
            mc = Nothing
            pGeoData = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Records the pointer coordinates only; no drawing happens on mouse move.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            MouseX = X
            MouseY = Y


        Catch e As Exception
            MsgBox(StringTable.GetString(&H153) & Err.Number.ToString & StringTable.GetString(&H160) & Err.Description & StringTable.GetString(&H165) & Err.Source & StringTable.GetString(&H1292), MsgBoxStyle.OKOnly)
        End Try

    End Sub

    ''' <summary>
    ''' Empty because TrackNew in OnMouseDown keeps control until the drag ends.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

#End Region
End Class
End Namespace
