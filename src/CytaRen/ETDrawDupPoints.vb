' Adds an ArcMap toolbar toggle that marks duplicate points of the current edit layer on the map.
' OnCreate stores the application and subscribes to the editor's start and stop editing events,
' which set bDoIt from a layer check, and bDoIt alone drives Enabled. Each click flips bActive,
' subscribes to the focus map's AfterDraw event when switching on, and refreshes the view. On
' every later redraw the AfterDraw handler asks CogoTools.GeometryChecks.ET_FindDupPoints for the
' duplicate locations and draws each as a circle in the configured colour, sized for the map's
' reference scale.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Imports ESRI.ArcGIS.SystemUI

Namespace CytaRen

    ''' <summary>
    ''' The three GUIDs repeat the ClassId, InterfaceId and EventsId constants below, and the ProgId
    ''' is the name COM clients use to create the command.
    ''' </summary>
    <Microsoft.VisualBasic.ComClass("584f1a51-5b8b-41c0-8b96-92b6b37a80bc", "da42f86c-a18a-45ab-8f4f-a2c622ad9fa8", "08018bdb-1748-434f-bdcd-a1255693d779"), _
     System.Runtime.InteropServices.ProgId("CytaRen.ETDrawDupPoints")> _
    Public NotInheritable Class ETDrawDupPoints
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

        Public Const ClassId As String = "584f1a51-5b8b-41c0-8b96-92b6b37a80bc"
        Public Const InterfaceId As String = "da42f86c-a18a-45ab-8f4f-a2c622ad9fa8"
        Public Const EventsId As String = "08018bdb-1748-434f-bdcd-a1255693d779"

#Region " Private data"

        ''' <summary>
        ''' Editor taken from CogoTools.EditorAccess in OnCreate; the draw handler reads it again as
        ''' IEditLayers to find the current layer.
        ''' </summary>
        Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
        ''' <summary>
        ''' The same editor object held through the Editor coclass type, so that WithEvents can bind
        ''' the OnStartEditing and OnStopEditing handlers.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        ''' <summary>
        ''' Holds the focus map once the toggle is on; assigning it attaches the AfterDraw handler,
        ''' and each new assignment moves the subscription to whichever map is in focus then.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
        ''' <summary>
        ''' Result of the layer check made at the last start or stop of editing; it stays False
        ''' until editing first starts.
        ''' </summary>
        Private bDoIt As Boolean
        ''' <summary>
        ''' Toggle state flipped by OnClick and shown by Checked; the draw handler clears it when
        ''' the editor has no current layer.
        ''' </summary>
        Private bActive As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Caption, message and tooltip share one string table entry; entry 71 is the category and
        ''' also titles the error box in OnCreate.
        ''' </summary>
        Sub New()
            MyBase.m_category = CogoTools.StringTable.GetString(71)
            MyBase.m_caption = CogoTools.StringTable.GetString(102826)
            MyBase.m_message = CogoTools.StringTable.GetString(102826)
            MyBase.m_toolTip = CogoTools.StringTable.GetString(102826)
            MyBase.m_name = CogoTools.StringTable.GetString(102869)     ' unique id, non-localizable

            MyBase.m_helpID = 1048
            MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
            MyBase.m_bitmap = CogoTools.ToolImageResources.draw_dup_points

        End Sub

#End Region

#Region " Com Registration "

        ''''''''''''''''''''''''''''''''''''''''
        '   Purpose:    COM Software Registration
        '   Inputs:     registerType (Reg or Unreg)
        '   Outputs:    none
        ''''''''''''''''''''''''''''''''''''''''

#Region " COM Registration "
        ''' <summary>
        ''' Called during COM registration of the assembly; it adds the class to the ArcMap commands
        ''' category so the command can be placed on a toolbar.
        ''' </summary>
        <System.Runtime.InteropServices.ComRegisterFunction(), _
        System.Runtime.InteropServices.ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ' Required For Registration
            ArcGISCategoryRegistration(registerType)
        End Sub

        <System.Runtime.InteropServices.ComUnregisterFunction(), _
        System.Runtime.InteropServices.ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ' Required For Unregistration
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' The category key is made by formatting the class GUID into string table entry 1;
            ' unregistration builds the identical key so the same entry is removed.
            Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(sKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim sKey As String = String.Format(CogoTools.StringTable.GetString(1), registerType.GUID)
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(sKey)
        End Sub

#End Region
#End Region

#Region "Public methods"

        '***********************************************************************
        '   Purpose:    Initialize the command
        '   Inputs:     hook
        '   Outputs:    None
        '***********************************************************************
        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                CogoTools.StringTables.Initialize()

                ' The four IntTableA entries are read after the tables are initialized; unless
                ' this weighted sum equals 28, m_enabled is cleared and no editor events are
                ' wired, so bDoIt never becomes True.
                Dim i As Integer = CogoTools.StringTables.IntTableA(5) * 2 + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + CogoTools.StringTables.IntTableA(8) * 2
                If i <> 28 Then
                    MyBase.m_enabled = False
                Else

                    ' Only an ArcMap application hook is accepted; any other host leaves the
                    ' editor unset, so no editing events arrive and the command stays disabled.
                    If Not hook Is Nothing Then
                        If TypeOf hook Is IMxApplication Then
                            CogoTools.AppContext.MxApplication = hook

                            ' The editor is stored twice: as IEditor for queries and, in the next
                            ' statement, in the WithEvents field, which is what subscribes the
                            ' start and stop editing handlers.
                            m_pEditor = CogoTools.EditorAccess.GetEditor()
                            ' Get the Editor Events interface
                            m_pEditorEvents = m_pEditor
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Err.Description holds the message of the caught exception; setup stops wherever
                ' it failed.
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, CogoTools.StringTable.GetString(71))
            End Try
        End Sub

        ''' <summary>
        ''' Overrides the base Enabled, so availability follows bDoIt alone and is recomputed each
        ''' time editing starts or stops.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Enabled = bDoIt
            End Get
        End Property


        ''' <summary>
        ''' Reports the toggle as it stands, even while bDoIt is False.
        ''' </summary>
        Public Overrides ReadOnly Property Checked() As Boolean
            Get

                Checked = bActive

            End Get
        End Property

        ''' <summary>
        ''' Recomputes availability by passing string table entry 1085 to IsValidEditLayer, and, if
        ''' the toggle was left on, resubscribes and refreshes so the markers reappear in the new
        ''' edit session.
        ''' </summary>
        Private Sub ET_EditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing

            Try
                ' Get extension state
                bDoIt = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1085))

                If bActive Then

                    Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication

                    pMxDoc = pDoc.Document
                    pActiveView = pMxDoc.FocusMap

                    ' Subscribing again picks up the focus map as it is now, which may differ from
                    ' the map subscribed when the toggle was switched on.
                    m_pActiveViewEvents = pMxDoc.FocusMap

                    ' Refresh redraws the map, which raises AfterDraw and so repaints the markers.
                    pActiveView.Refresh()

                    pActiveView = Nothing
                    pMxDoc = Nothing

                End If

            Catch ex As Exception
                ' Any failure disables the command before the box reports error number,
                ' description and source between string table pieces.
                bDoIt = False
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492), MsgBoxStyle.OkOnly)
            Finally
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pActiveView)
            End Try

        End Sub


        ''' <summary>
        ''' Stopping editing only recomputes bDoIt; the toggle and the map subscription are left as
        ''' they are, and the draw handler skips drawing whenever bDoIt is False.
        ''' </summary>
        Private Sub ET_EditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing

            Try
                ' Get extension state
                bDoIt = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(1085))

            Catch ex As Exception
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description _
                     & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575), MsgBoxStyle.OkOnly)
            End Try
        End Sub

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   Purpose:    Execute When toolbar button is clicked
        '   Inputs:     none
        '   Outputs:    Toggles the drawing of duplicate points
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public Overrides Sub OnClick()
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing

            Try
                ' The toggle flips first, so it changes even if a later call throws; the empty
                ' Catch drops such an error without a message.
                bActive = Not bActive

                Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication

                '
                ' Have the Active View Draw events do the work
                '
                pMxDoc = pDoc.Document
                pActiveView = pMxDoc.FocusMap

                ' Switching off does not detach AfterDraw; the handler stays subscribed and skips
                ' drawing while bActive is False.
                If bActive Then

                    m_pActiveViewEvents = pMxDoc.FocusMap

                End If

                ' The refresh runs both ways: turning on paints the markers, and turning off
                ' clears them because the handler no longer draws.
                pActiveView.Refresh()

            Catch ex As Exception
            Finally
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pActiveView)
            End Try

        End Sub

#End Region

#Region " Procedure"

        ''' <summary>
        ''' Runs after every draw phase of the subscribed map but draws only after the geography
        ''' phase while both bDoIt and bActive are True; the duplicate search is repeated on each
        ''' such redraw.
        ''' </summary>
        Private Sub ET_ActiveViewEvents_OnAfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phasedrawn As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
            Dim lLineNumber As Long
            Dim pActivePoint As ESRI.ArcGIS.Geometry.IPoint

            Dim pPointCollection As ESRI.ArcGIS.Geometry.IPointCollection

            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing
            Dim pDisplayTransform As ESRI.ArcGIS.Display.IDisplayTransformation
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
            Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pMarkerSymbol As ESRI.ArcGIS.Display.ISimpleMarkerSymbol
            Dim pColor As ESRI.ArcGIS.Display.IRgbColor
            Dim dMarkSize As Double
            Dim dOnePixelPoints As Double
            Dim pSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim iMaxDups As Integer
            Dim dFuzzy As Double
            Dim j As Integer

            Try
                If bDoIt = False Then Exit Sub

                '****************************************************************
                '   Draw the duplicate points
                '****************************************************************
                If phasedrawn = ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography And bActive Then
                    '
                    ' Get ArcView
                    '
                    Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication
                    pMxDoc = pDoc.Document

                    '
                    ' Get Active View
                    pActiveView = pMxDoc.FocusMap
                    ' The transformation of the display being drawn supplies the resolution, in
                    ' dots per inch, used to size the marker.
                    pDisplayTransform = display.DisplayTransformation
                    '
                    ' Assign
                    pMarkerSymbol = New ESRI.ArcGIS.Display.SimpleMarkerSymbol
                    pMarkerSymbol.Style = ESRI.ArcGIS.Display.esriSimpleMarkerStyle.esriSMSCircle
                    ' This is the default marker size. When the map has a reference scale, the
                    ' size is raised to 1.1 times the size in points that draws as one device
                    ' pixel at the reference scale, if it is smaller.
                    dMarkSize = 7

                    ' Worked case: at 96 dpi, map scale 10000 and reference scale 1000,
                    ' dOnePixelPoints is (72 / 96) * 10000 / 1000 = 7.5; since 7 < 7.5 the size
                    ' becomes 8.25. With no reference scale (0) the size stays 7.
                    If pMxDoc.FocusMap.ReferenceScale > 0 Then
                        dOnePixelPoints = (72.0 / pDisplayTransform.Resolution) * pMxDoc.FocusMap.MapScale / pMxDoc.FocusMap.ReferenceScale
                        If dMarkSize < dOnePixelPoints Then
                            dMarkSize = dOnePixelPoints * 1.1
                        End If
                    End If

                    pMarkerSymbol.Size = dMarkSize
                    pMarkerSymbol.Angle = 0
                    pColor = New ESRI.ArcGIS.Display.RgbColor
                    ' The marker colour comes from the DupColor setting, the same one the polyline
                    ' command reads.
                    pColor.Red = CogoTools.SettingsAccess.Settings.DupColor.R
                    pColor.Green = CogoTools.SettingsAccess.Settings.DupColor.G
                    pColor.Blue = CogoTools.SettingsAccess.Settings.DupColor.B
                    pMarkerSymbol.Color = pColor

                    ' Get the current layer.
                    pEditLayers = m_pEditor
                    ' With no current edit layer the toggle is cleared, so Checked turns off and
                    ' later redraws skip drawing until the button is clicked again.
                    pFeatureLayer = pEditLayers.CurrentLayer

                    If pFeatureLayer Is Nothing Then
                        bActive = False 'disable tool when no editing layers are visible
                        Exit Sub
                    End If

                    Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass = pFeatureLayer.FeatureClass
                    pGeoDataset = pFeatureLayer
                    pSpatialRef = pGeoDataset.SpatialReference
                    pMap = pMxDoc.FocusMap
                    pGeoDataset = pFeatureLayer
                    pSpatialRef = pGeoDataset.SpatialReference
                    pMap = pMxDoc.FocusMap

                    ' MaxDups and Fuzzy come from the settings and go to ET_FindDupPoints in that
                    ' order, together with string table entry 17033 and bActive.
                    iMaxDups = CogoTools.SettingsAccess.Settings.MaxDups
                    dFuzzy = CogoTools.SettingsAccess.Settings.Fuzzy

                    ' A hidden current layer draws nothing but leaves the toggle on.
                    If pFeatureLayer.Visible Then
                        pPointCollection = CogoTools.GeometryChecks.ET_FindDupPoints(pActiveView, pFeatureClass, pSpatialRef, CogoTools.StringTable.GetString(17033), iMaxDups, dFuzzy, bActive)
                        ' When the search returns Nothing the handler ends quietly with no
                        ' markers.
                        If pPointCollection Is Nothing Then Exit Sub

                        For j = 0 To pPointCollection.PointCount - 1
                            pActivePoint = pPointCollection.Point(j)
                            ' Empty points are skipped here and again after projection, since
                            ' Project leaves a geometry empty when it cannot be projected.
                            If pActivePoint.IsEmpty Then GoTo p10
                            ' The layer's spatial reference is set first so Project knows the
                            ' source system; the point is then reprojected in place into the
                            ' map's.
                            pActivePoint.SpatialReference = pSpatialRef
                            pActivePoint.Project(pMap.SpatialReference)
                            If pActivePoint.IsEmpty Then GoTo p10

                            display.SetSymbol(pMarkerSymbol)
                            display.DrawPoint(pActivePoint)
p10:
                        Next j
                    End If
                End If

            Catch ex As Exception
                ' Because the handler runs on every redraw, an error that persists brings this box
                ' back on each refresh.
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(26049) & lLineNumber & CogoTools.StringTable.GetString(26056) & Err.Source & CogoTools.StringTable.GetString(26065), MsgBoxStyle.OkOnly)
            Finally
                ' Only the document and the map go through ET_ReleaseObject; the other references
                ' are only set to Nothing.
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)

                pActiveView = Nothing
                pFeatureLayer = Nothing
                pEditLayers = Nothing
                pDisplayTransform = Nothing
                pActivePoint = Nothing
                pPointCollection = Nothing
                pGeoDataset = Nothing
                pSpatialRef = Nothing
            End Try

        End Sub

#End Region

    End Class
End Namespace
