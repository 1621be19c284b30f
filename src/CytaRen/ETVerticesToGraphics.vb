' A map tool for ArcMap: the user drags a rectangle on the map, the features of the layer named in
' the session's layer name text that fall inside it are found, and their vertices are handed to
' GraphicsGenerators.ET_VertexGraphics together with the field chosen in the session's vertex
' field combo. OnCreate stores the hosting application in AppContext. OnClick reads it back,
' caches the focus map's active view and display objects and subscribes to the map's draw events.
' OnMouseDown then tracks the rectangle, projects it, counts and searches the features and builds
' the graphics. Enabled is re-evaluated from the layer name and the layer's geometry each time the
' framework asks.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports CogoTools

Namespace CytaRen
<ComClass(ETVerticesToGraphics.ClassId, ETVerticesToGraphics.InterfaceId, ETVerticesToGraphics.EventsId), _
ProgId("CytaRen.ETVerticesToGraphics")> _
Public NotInheritable Class ETVerticesToGraphics
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool
#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Called by .NET COM registration when the assembly is registered, so the class is added to
    ''' the ArcMap commands category at the same time it gets its CLSID.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' The doubled braces escape to literal braces, so a GUID g gives the key
        ' "HKEY_CLASSES_ROOT\CLSID\{g}", the registry key of this class's CLSID.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registering the CLSID key under the ArcMap commands component category is what lets
        ' ArcMap list the tool among its commands.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)

    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Mirrors the registration, removing the category entry from the same CLSID key when the
        ' assembly is unregistered.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)

    End Sub

#End Region

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "9edd9267-3aa8-467d-8956-83afda23a26b"
    Public Const InterfaceId As String = "2e3964fb-a494-48ea-a84c-614d2c223616"
    Public Const EventsId As String = "45fefb66-6b85-4219-887b-808e233997d1"
#End Region

#Region "private variables"
    '===================================================================================
    ' boolean variable used to enable this command
    '===================================================================================
    Private m_enabled As Boolean
    ''===================================================================================
    '' Cursor localizzato
    '============================================================================================================================================================================================================================
    Private strTool_CursorToUse As String
    '===================================================================================
    ' active view
    '===================================================================================
    Private m_activeView As ESRI.ArcGIS.Carto.IActiveView
    '===================================================================================
    ' m_pMap
    '===================================================================================
    Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map

    '===================================================================================
    ' display transformation
    '===================================================================================
    Private m_pDisplayTransformation As ESRI.ArcGIS.Display.IDisplayTransformation
    Private m_pScreenDisplay As ESRI.ArcGIS.Display.IScreenDisplay

    ''' <summary>
    ''' Last pointer position in screen pixels, written on every mouse move.
    ''' </summary>
    Dim X_coord As Integer
    Dim Y_coord As Integer
    Dim bVisibleGraphic As Boolean


#End Region

#Region "class constructor"
    ''' <summary>
    ''' Caption, message, tooltip, name and category all come from StringTable lookups, so the
    ''' tool's labels follow whichever string table is loaded.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '=======================================================================================
        ' Define the properties of the tool
        '=======================================================================================
        m_category = StringTable.GetString(71)
        m_caption = StringTable.GetString(10879)
        m_message = StringTable.GetString(10920)
        m_toolTip = StringTable.GetString(10920)
        m_name = StringTable.GetString(11130)
        '=======================================================================================

        '=======================================================================================
        ' MODIFY: Specify the helpID that maps to the compiled HTML Help file
        '=======================================================================================
        m_helpID = 1056
        '=======================================================================================

        '=======================================================================================
        ' MODIFY: Specify the help file or project reference
        '=======================================================================================
        m_helpFile = AppContext.HelpFilePath
        '=======================================================================================

        '=======================================================================================
        ' MODIFY: Specify a bitmap
        '=======================================================================================
        m_bitmap = ToolImageResources.vert_g
        '=======================================================================================

        '=======================================================================================
        ' MODIFY: Specify a tool cursor
        '=======================================================================================
        Try
            ' The cursor is built from the bytes of an embedded resource; if that fails the
            ' exception is swallowed and the tool keeps the base class cursor.
            Dim strmCurs As New System.IO.MemoryStream(ToolImageResources.Select_Rect_ET)

            m_cursor = New Cursor(strmCurs)
        Catch ex As Exception

        End Try

    End Sub
#End Region



#Region "class properties"
    ' Property inherited from the ESRI.ArcGIS.ADF.BaseClasses.BaseTool abstract class. 
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            '===================================================================================
            ' command is enabled only if a layer is named and it has selected features
            '===================================================================================
            Dim sLayerSelected As ESRI.ArcGIS.Carto.IFeatureLayer
            ' nIndex is the length of the trimmed layer name, so a blank or whitespace-only name
            ' such as "   " gives 0 and disables the tool without any layer lookup.
            Dim nIndex As Integer
            nIndex = Len(Trim(AppContext.AppSession.Txt_LayerName.Text))

            Select Case nIndex
                Case 0
                    m_enabled = False
                Case Else
                    ' The same trimmed name is resolved to a feature layer. A missing layer
                    ' disables the tool, and an existing one enables it only when
                    ' FeatureClassHasGeometry confirms the geometry kind passed from the string
                    ' table.
                    sLayerSelected = LayerUtilities.GetFeatureLayerByName(Trim(AppContext.AppSession.Txt_LayerName.Text))

                    If sLayerSelected Is Nothing Then
                        m_enabled = False
                    Else
                        m_enabled = LayerUtilities.FeatureClassHasGeometry(StringTable.GetString(4483), sLayerSelected)
                    End If

            End Select
            ' Inside a Get, assigning to the property name sets the value returned, so the result
            ' is both returned and left in m_enabled.
            Enabled = m_enabled

        End Get
    End Property

#End Region

#Region "class methods"


    ''' <summary>
    ''' Fires after each drawing phase of the focus map once OnClick has attached
    ''' m_pActiveViewEvents, by which time m_activeView is already set. When the marker string
    ''' matches, the view is refreshed once and the marker is switched, so the draw caused by that
    ''' Refresh does not trigger yet another refresh.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        '====================================================================================================================================================================================
        ' Sub per GESTIRE L'EVENTO GENERATO con dopo avere ridisegnato la Mappa (Ad es. in seguito allo ZOOM con la Rotella del Mouse)
        '============================================================================================================================================================================================================================
        Try

            If strTool_CursorToUse = StringTable.GetString(94) Then
                '========================================================================
                ' Refresh only the new Map
                '========================================================================

                'rO ridisegnare La nuova attuale mappa
                m_activeView.Refresh()
                strTool_CursorToUse = StringTable.GetString(101)
            End If

        Catch ex As Exception
            'Standard Error Message for ArcGIS Defense
            Dim y = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4644))
        End Try
    End Sub


    ' Property inherited from the ESRI.ArcGIS.ADF.BaseClasses.BaseTool abstract class. 
    Public Overrides Sub OnCreate(ByVal hook As Object)
        '====================================================================================================================================================================================
        ' Sub ESEGUITA ALLORCHE AVVIENE L'AVVIO o la INIZIALIZZAZIONEE della Classe
        '============================================================================================================================================================================================================================
        Try
            ' Initialization comes before the IntTableA entries below are read.
            StringTables.Initialize()
            '==========================================================================================================================================
            ' CONTROLLI per  VERIFICARE PREVENTIVAMENTE LE VARIE condizioni di DISATTIVAZIONE DEI COMMANDI Della BARRA degli Strumenti
            '==================================================================================================================================================================================================
            ' CONTROLLO: SE sono RIUSCITO a selezionare alcuni TEMI VETTORIALI di tipo POLIGONO PUNTUALE o Lineare  
            '                       --> MI SERVE ALMENO UN Tema VETTORIALE di TIPO GEOGRAFICO da CUI LEGGERE DATASET e ED EVENTI ?
            '==================================================================================================================================================================================================
            Dim Chk_Selected_Layer_TYPE As Integer
            ' Entries 5 and 8 count twice and entries 2 and 9 once, and only a total of exactly 28
            ' keeps going. For example, values 3, 10, 8, 2 give 6+10+8+4 = 28. Any other total
            ' disables the tool and returns before the hook is looked at.
            Chk_Selected_Layer_TYPE = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            'Se NON Ho caricato Alcun Event Theme ...disabilito il tasto Vertice
            Select Case Chk_Selected_Layer_TYPE
                Case 28
                Case Else
                    MyBase.m_enabled = False
                    Exit Sub
            End Select
            '==========================================================================================================================================


            If Not hook Is Nothing Then
                ' Only an ArcMap application hook is stored in AppContext.MxApplication, which
                ' OnClick and OnMouseDown later read. Any other hook disables the tool, and a
                ' Nothing hook leaves the enablement untouched.
                If TypeOf hook Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                    'ASSEGNO al OGGETTO MxApplication l'Oggetto Prelevato nella funzione OnCreate 
                    AppContext.MxApplication = hook
                    '==========================================================================================================================================
                    MyBase.m_enabled = m_enabled
                Else
                    MyBase.m_enabled = False
                End If
            End If


        Catch ex As Exception
            'Standard Error Message for ArcGIS Defense
            Dim y = MsgBox(Err.Description, MsgBoxStyle.OkOnly, StringTable.GetString(71))
        End Try
    End Sub

    ''' <summary>
    ''' Depends on OnCreate having stored AppContext.MxApplication. It caches the focus map as the
    ''' active view, plus its display transformation and screen display.
    ''' </summary>
    Public Overrides Sub OnClick()
        '====================================================================================================================================================================================
        ' Standard Sub ESEGUITA Quando il Tasto della Barra Degli Strumenti Viene Selezionato
        '============================================================================================================================================================================================================================
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
        pApp = AppContext.MxApplication
        pDocument = DirectCast(pApp.Document, IMxDocument)

        'set the active view
        m_activeView = DirectCast(pDocument.FocusMap, ESRI.ArcGIS.Carto.IActiveView)
        'il display transformation
        m_pDisplayTransformation = m_activeView.ScreenDisplay.DisplayTransformation

        ' Assigning the map to the WithEvents field attaches the AfterDraw handler to it. A later
        ' click with a different focus map detaches the handler from the previous map.
        m_pActiveViewEvents = pDocument.FocusMap
        m_pScreenDisplay = m_activeView.ScreenDisplay

    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)
        '======================================================================================================================  
        ' REGIONE PER PREVEDERE LEVENTO DELLA PRESSIONE DEL TASTO Funzione F2 associato all' help del comando selezionato
        '============================================================================================================================================================================================================================
        Try
            ' 113 is the virtual key code of F2. Other keys are ignored, and any error while
            ' showing help is swallowed.
            If keyCode = 113 Then 'F2           
                AppContext.ET_ShowHelp(0, StringTable.GetString(5969))
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)
    End Sub

    ''' <summary>
    ''' Handles one rectangle pick per click. It resolves the layer and its feature class, tracks
    ''' the rectangle, counts and then searches the features inside it, and generates the vertex
    ''' graphics. Every early Exit Sub still passes through Finally, so the document, map and search
    ''' cursor are released on all paths.
    ''' </summary>
    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        '============================================================================================================================================================================================================================
        '============================================================================================================================================================================================================================
        Dim oResult As Boolean
        Dim nxVertInPix As Integer
        Dim oActiveView As ESRI.ArcGIS.Carto.IActiveView
        Dim oEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim oFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim oFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim oLayerSelected As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim oGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        Dim oSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
        Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
        Dim oCursorLocal As ESRI.ArcGIS.Framework.IMouseCursor
        Dim newEnv As ESRI.ArcGIS.Geodatabase.IInvalidArea
        Dim pR_Band As ESRI.ArcGIS.Display.IRubberBand

        oFeatureCursor = Nothing

        Try
            ' A new rubber-band envelope is made for each click. TrackNew blocks while the user
            ' drags and returns the rectangle on the active view's screen display.
            pR_Band = New ESRI.ArcGIS.Display.RubberEnvelopeClass
            bVisibleGraphic = True
            Dim m_application As ESRI.ArcGIS.Framework.IApplication = AppContext.MxApplication

            pMxDocument = m_application.Document
            pMap = pMxDocument.FocusMap
            ' get the active view from the document
            oActiveView = pMap
            Dim strLayerName As String
            Dim strFieldName As String
            ' The layer name is trimmed exactly as in Enabled, so the lookup finds the same layer
            ' that enabled the tool.
            strLayerName = Trim(AppContext.AppSession.Txt_LayerName.Text)
            strFieldName = AppContext.AppSession.Cmb_VertexFieldID.Text
            oLayerSelected = LayerUtilities.GetFeatureLayerByName(strLayerName)
            If oLayerSelected Is Nothing Then
                Exit Sub
            End If
            oFeatureClass = oLayerSelected.FeatureClass
            ' A layer without a feature class ends the click, as does a missing layer above.
            If oFeatureClass Is Nothing Then Exit Sub
            oGeoDataset = oFeatureClass
            oSpatialReference = oGeoDataset.SpatialReference

            ' Given where they clicked, create an enevelope
            oEnvelope = pR_Band.TrackNew(pMxDocument.ActiveView.ScreenDisplay, Nothing)
            ' If tracking yields no envelope, the click ends without querying.
            If oEnvelope Is Nothing Then
                Exit Sub
            End If
            '' UpDate Map Spatial Reference
            oEnvelope.SpatialReference = pMap.SpatialReference
            'project it to FeatureClass's spatial Reference
            oEnvelope.Project(oSpatialReference)

            ' The envelope is first tagged with the map's spatial reference and projected into the
            ' feature class's, so the count and the search compare in the data's coordinates. Both
            ' calls take the same string-table argument so they cover the same features. A count
            ' of zero or less ends the click before any search cursor is opened, and the count is
            ' passed on to the graphics generator.
            nxVertInPix = LayerUtilities.ET_GetFeatureCountByGeometry(oEnvelope, oFeatureClass, oSpatialReference, StringTable.GetString(266))
            If nxVertInPix <= 0 Then
                Exit Sub
            End If

            Dim dET_Env_Area As ESRI.ArcGIS.Geometry.IArea
            dET_Env_Area = CType(oEnvelope, ESRI.ArcGIS.Geometry.IArea)
            'Estrai geometrie all interno della Busta
            oFeatureCursor = LayerUtilities.ET_SearchByGeometry(oEnvelope, oFeatureClass, oSpatialReference, StringTable.GetString(266), StringTable.GetString(474))

            ' The wait cursor is set just before the graphics generation, which is the
            ' long-running step.
            oCursorLocal = New ESRI.ArcGIS.Framework.MouseCursor
            'displays a wait cursor Impostiamo il cursore nella forma di ATTESA
            oCursorLocal.SetCursor(2)

            ' The search cursor is consumed here together with the vertex field name and the
            ' feature count.
            oResult = GraphicsGenerators.ET_VertexGraphics(oFeatureCursor, strFieldName, nxVertInPix, AppContext.MxApplication)

        Catch ex As Exception
            'Standard Error Message for ArcGIS Defense
            Dim msgRes = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(1214))
        Finally
            ' Only the document, map and feature cursor go through ET_ReleaseObject. The remaining
            ' references are simply dropped.
            ArcObjectHelpers.ET_ReleaseObject(pMxDocument)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
            ArcObjectHelpers.ET_ReleaseObject(oFeatureCursor)
            oActiveView = Nothing
            oEnvelope = Nothing
            pR_Band = Nothing
            oLayerSelected = Nothing
            oFeatureClass = Nothing
            oSpatialReference = Nothing
            newEnv = Nothing
            oCursorLocal = Nothing
            oGeoDataset = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Only records the pointer position. The rectangle itself comes from the rubber band tracked
    ''' in OnMouseDown.
    ''' </summary>
    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Try
            X_coord = X
            Y_coord = Y

        Catch ex As Exception
            'Standard Error Message for ArcGIS Defense
            Dim msgRes = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4754))

        End Try

    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
    End Sub

#End Region

End Class

End Namespace
