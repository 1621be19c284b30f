' Implements an ArcMap map tool that generates centroid graphics for features of the layer named
' in the session's geotable text box, after the user drags a rectangle over them. The constructor
' loads the caption, icon and cursor, OnCreate stores the hosting IMxApplication, and Enabled
' keeps the tool active only while that layer exists and passes a geometry check. OnClick caches
' the focus map's active view and display and subscribes to its AfterDraw event, so it has to run
' before any AfterDraw handling can take place. OnMouseDown does the work: it tracks the
' rectangle, projects it, counts and searches the matching features, and hands the feature cursor
' to GraphicsGenerators.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.IO
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports CogoTools
Namespace CytaRen
''' <summary>
''' COM-visible so ArcMap can create the tool through its ProgId and the GUIDs below; BaseTool
''' supplies the default command and tool behaviour that the overrides customize.
''' </summary>
<ComClass(ETCentroidGraphics.ClassId, ETCentroidGraphics.InterfaceId, ETCentroidGraphics.EventsId), ProgId("CytaRen.ETCentroidGraphics")> _
Public NotInheritable Class ETCentroidGraphics
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

#Region "COM GUIDs"
    ''' <summary>
    ''' Changing any of these GUIDs gives the class a new COM identity, so earlier registrations no
    ''' longer point at it.
    ''' </summary>
    Public Const ClassId As String = "b6f67dba-bf5b-4dc3-9139-e6d1ec025e9d"
    Public Const InterfaceId As String = "619a7b4c-2004-4ad6-8570-4320c3b0362b"
    Public Const EventsId As String = "bc57675b-a577-4b9f-b1de-95f55c6b9b04"
#End Region
    ''' <summary>
    ''' Result of the last Enabled evaluation, which OnCreate reads when it accepts the hook.
    ''' </summary>
    Private m_enabledState As Boolean
    ''' <summary>
    ''' Compared with string-table entries in ActiveViewAfterDraw to decide whether one extra
    ''' refresh is due.
    ''' </summary>
    Private m_drawState As String
    Private m_activeView As IActiveView
    ''' <summary>
    ''' Declared WithEvents, so assigning a map in OnClick attaches ActiveViewAfterDraw to it, and
    ''' reassigning detaches the handler from the previous map.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
    Private m_displayTransformation As IDisplayTransformation
    Private m_screenDisplay As IScreenDisplay
    Private m_mouseX As Integer
    Private m_mouseY As Integer
    Private m_mouseDown As Boolean

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM and adds the class to ArcMap's command
    ''' category.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        Call ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        'Required for ArcGIS Component Category Registrar support
        Call ArcGISCategoryUnregistration(registerType)
    End Sub

#Region "ArcGIS Component Category Registrar generated code"
    ''' <summary>
    ''' The key is built by inserting the class GUID into the format string from entry 1, so
    ''' registration and unregistration always use the same key.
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
#End Region
    Public Sub New()
        MyBase.New()

        MyBase.m_category = StringTable.GetString(71)  'localizable text
        MyBase.m_caption = StringTable.GetString(7073)  'localizable text
        MyBase.m_message = StringTable.GetString(7132)  'localizable text
        MyBase.m_toolTip = StringTable.GetString(7132)  'localizable text
        MyBase.m_name = StringTable.GetString(7344) 'unique id, non-localizable

        MyBase.m_helpID = 1056
        MyBase.m_helpFile = AppContext.HelpFilePath

        MyBase.m_bitmap = ToolImageResources.centroids
        ' If the cursor stream can't be read, the error is ignored and the base class's default
        ' cursor stays in place.
        Try
            Dim ms As New IO.MemoryStream(ToolImageResources.Select_Rect_ET)
            MyBase.m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try

    End Sub

#Region "Overridden Class Methods"
    Public Overrides Sub OnCreate(ByVal hook As Object)

        Try


            Call StringTables.Initialize()
            ' If a weighted sum of four IntTableA entries after initialization is not 28, the tool
            ' stays disabled and the hook is never stored in AppContext.
            If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                MyBase.m_enabled = False
                Exit Sub

            End If


            ' A null hook leaves m_enabled untouched, while a hook of any other application type
            ' disables the tool.
            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    ' Uses the value cached by the last Enabled call, which is False until Enabled
                    ' has been evaluated at least once.
                    MyBase.m_enabled = m_enabledState
                Else
                    MyBase.m_enabled = False
                End If
            End If
        Catch ex As Exception
            ' Any setup failure is reported in a message box titled with the tool category, and
            ' the tool keeps whatever enabled state was set up to that point.
            Dim msgResult As MsgBoxResult = MsgBox(Err.Description, , StringTable.GetString(71))
        End Try


    End Sub
    ''' <summary>
    ''' Each call re-reads the geotable text box, so emptying it or removing the layer disables the
    ''' tool the next time this property is read.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        'Disables the tool when GeoTable is not defined
        Get
            If Len(Trim(AppContext.AppSession.txtGeoTable.Text)) > 0 Then
                Dim GeoTable As IFeatureLayer

                GeoTable = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.txtGeoTable.Text))
                If GeoTable Is Nothing Then
                    m_enabledState = False
                Else
                    ' Once the layer is found, enablement depends on
                    ' LayerUtilities.FeatureClassHasGeometry with the geometry name from entry
                    ' 1992.
                    m_enabledState = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(1992), GeoTable)
                End If
            Else
                m_enabledState = False
            End If
            ' In VB, assigning to the property name sets the value the getter returns.
            Enabled = m_enabledState
        End Get
    End Property


    Private Sub ActiveViewAfterDraw(ByVal display As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Try
            If m_drawState = StringTable.GetString(94) Then
                ' The state is switched after the refresh request, so the AfterDraw that follows
                ' the refresh does not request yet another one.
                m_activeView.Refresh()
                m_drawState = StringTable.GetString(101)
            End If

        Catch ex As Exception
            Dim msgResult As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))


        End Try
    End Sub

    ''' <summary>
    ''' Picking the tool again after the focus map changes rebinds these fields and the event
    ''' subscription to the new map.
    ''' </summary>
    Public Overrides Sub OnClick()

        Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        Dim pMxDocument As IMxDocument = CType(pDoc.Document, IMxDocument)
        m_activeView = CType(pMxDocument.FocusMap, IActiveView)
        m_displayTransformation = m_activeView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = CType(pMxDocument.FocusMap, ESRI.ArcGIS.Carto.Map)
        m_screenDisplay = m_activeView.ScreenDisplay
    End Sub
    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        Try
            Select Case keyCode
                ' 113 is the Windows key code for F2, which opens the help topic named by entry
                ' 5969; other keys are ignored and errors are swallowed.
                Case 113

                    Call AppContext.ET_ShowHelp(0, StringTable.GetString(5969))
            End Select
        Catch ex As Exception
        End Try
    End Sub
    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub
    ''' <summary>
    ''' Each press runs one full selection pass, and it exits without a message when the layer, its
    ''' feature class, the tracked rectangle or any matching feature is missing.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing
        Dim pMap As IMap = Nothing
        Dim PEnvelope As IEnvelope = Nothing
        Dim pClasseFeicaoTarget As IFeatureClass = Nothing
        Dim pfeaturecursor2 As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer = Nothing

        Dim pInvalidArea As ESRI.ArcGIS.Geodatabase.IInvalidArea = Nothing
        Dim pRubberArea As IRubberBand = Nothing
        Dim pArea As IArea = Nothing

        Dim lRetorno As Boolean
        Dim pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor

        Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim pSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim lFeicoesSelecionadas As Integer
        Dim sCampo As String
        Dim sGeotable As String
        Try
            pRubberArea = New RubberEnvelope()
            m_mouseDown = True
            Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)

            pMxDocument = CType(pDoc.Document, IMxDocument)
            pMap = pMxDocument.FocusMap
            pActiveView = CType(pMap, IActiveView)
            sGeotable = Trim(AppContext.AppSession.txtGeoTable.Text)
            sCampo = AppContext.AppSession.txtField.Text
            pFeatureLayer = LayerUtilities.GetFeatureLayerByName(sGeotable)
            If pFeatureLayer Is Nothing Then
                Exit Sub
            End If
            pClasseFeicaoTarget = pFeatureLayer.FeatureClass
            If pClasseFeicaoTarget Is Nothing Then
                Exit Sub
            End If
            pGeoDataset = CType(pClasseFeicaoTarget, IGeoDataset)
            pSpatialReference = pGeoDataset.SpatialReference
            ' TrackNew keeps control until the user finishes dragging and returns the rectangle in
            ' map coordinates, or Nothing.
            PEnvelope = CType(pRubberArea.TrackNew(pActiveView.ScreenDisplay, Nothing), IEnvelope)
            If PEnvelope Is Nothing Then
                Exit Sub
            End If
            ' The envelope is tagged with the map's spatial reference before Project, so Project
            ' has a source system to convert from into the feature class's system.
            PEnvelope.SpatialReference = pMap.SpatialReference
            PEnvelope.Project(pSpatialReference)
            ' The count is taken first, both to skip empty selections and to pass the total on to
            ' the generator; for example, a drag over 0 features ends here before any search
            ' cursor is opened.
            lFeicoesSelecionadas = LayerUtilities.ET_GetFeatureCountByGeometry(PEnvelope, pClasseFeicaoTarget, pSpatialReference, StringTable.GetString(266))
            If lFeicoesSelecionadas <= 0 Then
                Exit Sub
            End If

            pArea = CType(PEnvelope, IArea)
            pfeaturecursor2 = LayerUtilities.ET_SearchByGeometry(PEnvelope, pClasseFeicaoTarget, pSpatialReference, StringTable.GetString(266), StringTable.GetString(474))
            ' The cursor shape is changed before the graphics generation starts.
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)
            ' The field name typed in txtField is passed along with the cursor and count, and the
            ' Boolean result is kept in lRetorno.
            lRetorno = GraphicsGenerators.ET_CentroidGraphics(pfeaturecursor2, sCampo, lFeicoesSelecionadas, CType(AppContext.MxApplication, AppRef))

            Exit Sub
        Catch ex As Exception
            ' Errors are shown with their number, description and source, and the Finally block
            ' still runs afterwards.
            Dim msgResult As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
            Exit Sub

        Finally
            ' The document, map and feature cursor are released through ET_ReleaseObject instead
            ' of waiting for garbage collection; the other locals are only set to Nothing.
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMxDocument))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pMap))
            ArcObjectHelpers.ET_ReleaseObject(CObj(pfeaturecursor2))
            pActiveView = Nothing
            PEnvelope = Nothing
            pRubberArea = Nothing
            pFeatureLayer = Nothing
            pClasseFeicaoTarget = Nothing
            pSpatialReference = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only records the latest pointer position in m_mouseX and m_mouseY.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try

            m_mouseX = X
            m_mouseY = Y

        Catch ex As Exception
            Dim msgResult As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))

        End Try
    End Sub

    ''' <summary>
    ''' Left empty because the rectangle is completed inside TrackNew during OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub
#End Region

End Class
End Namespace
