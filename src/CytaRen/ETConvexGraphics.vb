' Provides an ArcGIS tool that lets the user drag a rectangle, finds the features of the layer
' named in the session's layer combo that lie inside it, and hands them to a convex-graphics
' routine together with the name chosen in a second combo. OnCreate checks a string table and
' keeps only an IMxApplication hook. The Enabled property recomputes layer validity from the combo
' each time it is queried. OnClick caches the focus map and subscribes to its AfterDraw event,
' while OnMouseDown does the tracking, counting, searching and hand-off, then releases COM
' references.
Option Explicit On
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase

Namespace CytaRen
<ComClass(ETConvexGraphics.ClassId, ETConvexGraphics.InterfaceId, ETConvexGraphics.EventsId), _
 ProgId("CytaRen.ETConvexGraphics")> _
Public NotInheritable Class ETConvexGraphics
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseTool

    Public Const ClassId As String = "852bf4d6-e7ba-4c05-a1b3-8b22a9d05abb"
    Public Const InterfaceId As String = "ba17ca67-a724-4480-bc84-94c28c797d11"
    Public Const EventsId As String = "d64f9415-c65b-4a8e-a35b-b346379ffbd3"


    ''' <summary>
    ''' Holds the last result of the Enabled getter; OnCreate copies it into m_enabled, where it is
    ''' still False unless Enabled has already run.
    ''' </summary>
    Private m_bLayerValid As Boolean
    Private m_strLayerName As String
    Private m_pActiveView As ESRI.ArcGIS.Carto.IActiveView
    ''' <summary>
    ''' Declared WithEvents so that assigning a map in OnClick connects ET_RefreshActiveView1 to
    ''' that map's AfterDraw event.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    Dim m_displayTransformation As IDisplayTransformation
    Dim m_pScreenDisplay As IScreenDisplay
    Dim m_lastX, m_lastY As Integer
    Dim m_bInDbase As Boolean

    Public Sub New()
        MyBase.New()
        m_category = "Cogo"
        m_caption = "Select by CogoEnvelope"
        m_message = "Select by searching an existing Cogo Envelope and using a Convex Type"
        m_toolTip = "Select by searching an existing Cogo Envelope and using a Convex Type"

        m_name = "Convex_selection_intersect"
        m_helpID = 1056
        m_helpFile = CogoTools.AppContext.HelpFilePath

        'load bitmaps--------------------------------
        m_Bitmap = CogoTools.ToolImageResources.convex_g2

        ' If the cursor cannot be built from the embedded resource, the exception is swallowed and
        ' m_cursor stays unset.
        Try
            Dim ms As New System.IO.MemoryStream(CogoTools.ToolImageResources.Select_Rect_ET)
            m_cursor = New System.Windows.Forms.Cursor(ms)
        Catch ex As Exception
        End Try

    End Sub

#Region "COM Registration Function(s)"
    <ComVisible(False)> _
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Tools register under the commands category, whereas the toolbar and menu use the
        ' command-bars category.
        MxCommands.Register(sKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim sKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        MxCommands.Unregister(sKey)
    End Sub

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            ' The table must be initialized before its entries are read; if the weighted sum
            ' differs, the tool is disabled and the hook is never stored.
            CogoTools.StringTables.Initialize()
            ' formula 2 * li5 + li2 + li9 + 2 * li8 equals 28
            If (2 * CogoTools.StringTables.IntTableA(5) + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + 2 * CogoTools.StringTables.IntTableA(8)) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                ' Only an IMxApplication hook is stored in the shared context that later methods
                ' read, and any other hook type disables the tool. A Nothing hook leaves m_enabled
                ' unchanged.
                If TypeOf hook Is IMxApplication Then
                    CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                    m_enabled = m_bLayerValid
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim t_Result As MsgBoxResult = _
            MsgBox(Err.Description, MsgBoxStyle.OkOnly, "Cogo")
        End Try
    End Sub

    ' A property that returns true if the tool is enabled.
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Blank or whitespace-only combo text means no layer is chosen, so the tool reports
            ' itself invalid.
            If Len(Trim$(CogoTools.AppContext.AppSession.cbo_FLayer.Text)) > 0 Then
                Dim strLayerName As String
                Dim poLayer As IFeatureLayer
                strLayerName = Trim$(CogoTools.AppContext.AppSession.cbo_FLayer.Text)
                poLayer = CogoTools.LayerUtilities.GetFeatureLayerByName(strLayerName)
                ' When no feature layer has that name, Exit Property returns the Boolean default,
                ' False.
                If poLayer Is Nothing Then
                    m_bLayerValid = False
                    Exit Property
                End If
                ' A found layer counts as valid only when FeatureClassHasGeometry confirms it for
                ' the feature layer.
                m_bLayerValid = CogoTools.LayerUtilities.FeatureClassHasGeometry("FeatureLayer", poLayer)
            Else
                m_bLayerValid = False
            End If

            Return m_bLayerValid
        End Get
    End Property

    Private Sub ET_RefreshActiveView1(ByVal Display As IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

        Try
            ' On seeing the token after a draw, the view is refreshed once; swapping the name
            ' afterwards keeps the next AfterDraw, caused by that refresh, from refreshing again.
            If m_strLayerName = "InterruptLabeltoken" Then
                m_pActiveView.Refresh()

                m_strLayerName = "FirstLayerLabel"
            End If

        Catch ex As Exception
            MsgBox("Error Number: " & Err.Number & " " & Err.Description & vbCr & "Source: " & Err.Source & vbCr & " refresh old form ")
        End Try


    End Sub

    Public Overrides Sub OnClick()

        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim pDoc As IMxDocument

        ' Each click re-reads the focus map, so the cached view, screen display and AfterDraw
        ' subscription follow whichever map is active. Assigning to the WithEvents field detaches
        ' the previous map's handler.
        pApp = CType(CogoTools.AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        pDoc = pApp.Document
        m_pActiveView = pDoc.FocusMap
        m_displayTransformation = m_pActiveView.ScreenDisplay.DisplayTransformation
        m_pActiveViewEvents = pDoc.FocusMap

        m_pScreenDisplay = m_pActiveView.ScreenDisplay


    End Sub

    Public Overrides Sub OnKeyUp(ByVal keyCode As Integer, ByVal shift As Integer)

        'Do Help
        Try
            ' Only key code 113 opens the help topic; any error raised while showing help is
            ' ignored.
            If keyCode = 113 Then
                CogoTools.AppContext.ET_ShowHelp(0, "HelpTopic")
            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Sub OnKeyDown(ByVal keyCode As Integer, ByVal shift As Integer)

    End Sub

    Public Overrides Sub OnMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

        Dim pMxApp As IApplication
        ' The document, map and feature cursor start as Nothing so the Finally block can release
        ' them even after an early exit.
        Dim pMxDoc As IMxDocument = Nothing
        Dim pActiveView As IActiveView
        Dim pEnv As IEnvelope
        Dim pRubberEnv As IRubberBand
        Dim pFeatureCls As IFeatureClass
        Dim pFeatCursor As IFeatureCursor = Nothing
        Dim pFeatureLayer As IFeatureLayer
        Dim pInvalidArea As IInvalidArea
        Dim pGeoDataset As IGeoDataset
        Dim pSpatialRef As ISpatialReference
        Dim pMap As IMap = Nothing
        Dim pMouseCursor As ESRI.ArcGIS.Framework.IMouseCursor
        Dim intPtCount As Integer
        Dim strLayerName As String
        Dim blnSelection As Boolean
        Dim blnResult As Boolean

        Try

            pRubberEnv = New RubberEnvelope
            m_bInDbase = True

            'Application
            pMxApp = CType(CogoTools.AppContext.MxApplication, IApplication)
            'Get Current Document
            pMxDoc = CType(pMxApp.Document, IMxDocument)
            pMap = pMxDoc.FocusMap
            'Get activeview
            pActiveView = CType(pMap, IActiveView)

            ' cbo_FLayer names the layer that is searched, and cmb_Selected_Layer supplies the
            ' name passed on to the graphics routine.
            strLayerName = CogoTools.AppContext.AppSession.cbo_FLayer.Text
            Dim strLayerNameObj As String = CogoTools.AppContext.AppSession.cmb_Selected_Layer.Text

            'get feature class
            pFeatureLayer = CogoTools.LayerUtilities.GetFeatureLayerByName(strLayerName)
            ' A missing layer or feature class ends the click silently, before any rectangle is
            ' tracked.
            If pFeatureLayer Is Nothing Then Exit Sub

            pFeatureCls = pFeatureLayer.FeatureClass
            If pFeatureCls Is Nothing Then Exit Sub

            pGeoDataset = pFeatureCls
            pSpatialRef = pGeoDataset.SpatialReference

            'track envelope
            pEnv = CType(pRubberEnv.TrackNew(pActiveView.ScreenDisplay, Nothing), IEnvelope)
            ' TrackNew lets the user drag the rectangle on the screen display; if no envelope
            ' results, there is nothing to search.
            If pEnv Is Nothing Then Exit Sub

            ' The envelope is tagged with the map's spatial reference and then projected into the
            ' feature class's, so the CONTAINS query compares shapes in the class's own
            ' coordinates.
            pEnv.SpatialReference = pMap.SpatialReference
            pEnv.Project(pSpatialRef)

            'validate the envelope
            intPtCount = CogoTools.LayerUtilities.ET_GetFeatureCountByGeometry(pEnv, pFeatureCls, pSpatialRef, "CONTAINS")
            ' Counting first avoids opening a search cursor when no feature is contained, and the
            ' count is also passed to ET_ConvexGraphics.
            If intPtCount <= 0 Then Exit Sub

            Dim pAreaValid As IArea = CType(pEnv, IArea)

            ' Button 1 passes False as the selection flag; any other button passes True.
            If Button = 1 Then
                blnSelection = False
            Else
                blnSelection = True
            End If

            'Do convex
            pFeatCursor = CogoTools.LayerUtilities.ET_SearchByGeometry(pEnv, pFeatureCls, pSpatialRef, "CONTAINS", "")
            pMouseCursor = New ESRI.ArcGIS.Framework.MouseCursor

            pMouseCursor.SetCursor(2)

            ' ET_ConvexGraphics consumes the cursor of contained features, and the Finally block
            ' releases that cursor as soon as this call returns.
            blnResult = CogoTools.GraphicsGenerators.ET_ConvexGraphics(pFeatCursor, strLayerNameObj, intPtCount, CogoTools.AppContext.MxApplication, blnSelection)

        Catch ex As Exception
            Dim myResult As MsgBoxResult = _
            MsgBox("Error Number: " & Err.Number & " " & Err.Description & vbCr & "Source: " & Err.Source & vbCr & "+++++++++++++++++++++++++++++++++++++" & vbCr & "select by convex in cogo envelope")

        Finally
            ' Only the document, map and feature cursor are released as COM objects; the remaining
            ' locals are simply set to Nothing.
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)
            CogoTools.ArcObjectHelpers.ET_ReleaseObject(pFeatCursor)

            pActiveView = Nothing
            pEnv = Nothing
            pRubberEnv = Nothing
            pFeatureLayer = Nothing
            pFeatureCls = Nothing
            pSpatialRef = Nothing
            pInvalidArea = Nothing
            pMouseCursor = Nothing
            pGeoDataset = Nothing

        End Try

    End Sub

    Public Overrides Sub OnMouseMove(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)
        Try
            m_lastX = X
            m_lastY = Y
        Catch ex As Exception
            Dim myResult As MsgBoxResult = _
            MsgBox("Error Number: " & Err.Number & " " & Err.Description & vbCr & "Source: " & Err.Source & vbCr & " Get Layer Symbol")
        End Try
    End Sub

    Public Overrides Sub OnMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal X As Integer, ByVal Y As Integer)

    End Sub

End Class
End Namespace
