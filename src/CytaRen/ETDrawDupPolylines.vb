' Adds an ArcMap toolbar toggle that draws duplicate polylines of the current edit layer over the
' map. OnCreate stores the application and subscribes to the editor's start and stop editing
' events, which set bDoIt from a layer check; bDoIt drives Enabled and gates Checked. Each click
' flips bActive, subscribes to the focus map's AfterDraw event when switching on, and refreshes.
' While an edit session is active, the AfterDraw handler asks
' CogoTools.GeometryChecks.ET_FindDupPolylines for duplicate lines of a polyline layer and draws
' them with a solid line in the configured colour and width.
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
    ''' The three GUIDs repeat the constants below, and the ProgId is the name COM clients use to
    ''' create the command.
    ''' </summary>
    <Microsoft.VisualBasic.ComClass("9d432cde-1018-45d8-b65a-9dca449ebae1", "c214f161-be6d-4d79-998b-768858397ec5", "cfe6ba8b-d3a4-4b09-8368-75747caebbeb"), _
     System.Runtime.InteropServices.ProgId("CytaRen.ETDrawDupPolylines")> _
    Public NotInheritable Class ETDrawDupPolylines
        Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

        Public Const ClassId As String = "9d432cde-1018-45d8-b65a-9dca449ebae1"
        Public Const InterfaceId As String = "c214f161-be6d-4d79-998b-768858397ec5"
        Public Const EventsId As String = "cfe6ba8b-d3a4-4b09-8368-75747caebbeb"

#Region "Class Instance Declarations"

#Region " Private data"

        ''' <summary>
        ''' Editor from OnCreate; the draw handler reads its edit state and, through IEditLayers,
        ''' its current layer.
        ''' </summary>
        Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
        ''' <summary>
        ''' The same editor typed as the Editor coclass so that WithEvents can bind the start and
        ''' stop editing handlers.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        ''' <summary>
        ''' Holds the focus map once the toggle is on; assigning it attaches the AfterDraw handler
        ''' to that map.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
        ''' <summary>
        ''' Result of the layer check at the last start or stop of editing; False until editing
        ''' first starts.
        ''' </summary>
        Private bDoIt As Boolean
        ''' <summary>
        ''' Toggle state flipped by OnClick; the draw handler clears it when there is no current
        ''' layer.
        ''' </summary>
        Private bActive As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Caption, message and tooltip share one string table entry; entry 71 is the category.
        ''' </summary>
        Sub New()
            MyBase.m_category = CogoTools.StringTable.GetString(71)
            MyBase.m_caption = CogoTools.StringTable.GetString(26461)
            MyBase.m_message = CogoTools.StringTable.GetString(26461)
            MyBase.m_toolTip = CogoTools.StringTable.GetString(26461)
            MyBase.m_name = CogoTools.StringTable.GetString(26510)     ' unique id, non-localizable

            MyBase.m_helpID = 1028
            MyBase.m_helpFile = CogoTools.AppContext.HelpFilePath
            MyBase.m_bitmap = CogoTools.ToolImageResources.dupPolylines1

        End Sub

#End Region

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
        ''' category.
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
            ' The key formats the class GUID into string table entry 1; unregistration builds the
            ' same key.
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

        '*********************************************************************************
        '   Purpose:    Initialize the command
        '   Inputs:     hook
        '   Outputs:    None
        '*********************************************************************************
        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                CogoTools.StringTables.Initialize()

                ' The four IntTableA entries are read after initialization; unless this weighted
                ' sum equals 28, m_enabled is cleared and no editor events are wired.
                Dim i As Integer = CogoTools.StringTables.IntTableA(5) * 2 + CogoTools.StringTables.IntTableA(2) + CogoTools.StringTables.IntTableA(9) + CogoTools.StringTables.IntTableA(8) * 2
                If i <> 28 Then
                    MyBase.m_enabled = False
                Else
                    'Check if valid ArcMap instance
                    If Not hook Is Nothing Then
                        ' A hook that is not an ArcMap application clears m_enabled and leaves the
                        ' editor unset, so no editing events arrive.
                        If TypeOf hook Is IMxApplication Then
                            CogoTools.AppContext.MxApplication = hook
                            'Get the editor
                            m_pEditor = CogoTools.EditorAccess.GetEditor()
                            m_pEditorEvents = m_pEditor
                            ' bDoIt is still False here because no editing event has run yet; the
                            ' Enabled override below returns bDoIt in any case.
                            MyBase.m_enabled = bDoIt
                        Else
                            MyBase.m_enabled = False
                        End If
                    End If
                End If

            Catch ex As Exception
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OkOnly, CogoTools.StringTable.GetString(71))
            End Try
        End Sub

        ''' <summary>
        ''' Availability follows bDoIt alone, recomputed at each start and stop of editing.
        ''' </summary>
        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Enabled = bDoIt
            End Get
        End Property

        ''' <summary>
        ''' The button shows checked only while bDoIt is True; bActive keeps its value underneath,
        ''' so the toggle comes back checked when a valid session starts again.
        ''' </summary>
        Public Overrides ReadOnly Property Checked() As Boolean
            Get

                If bDoIt Then
                    Return bActive
                Else
                    Return False
                End If

            End Get
        End Property

        ''' <summary>
        ''' Recomputes availability by passing string table entry 3024 to IsValidEditLayer and, if
        ''' the toggle is on, resubscribes to the current focus map and refreshes so the lines are
        ''' redrawn.
        ''' </summary>
        Private Sub ET_EditorEvents_OnStartEditing() Handles m_pEditorEvents.OnStartEditing
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing

            Try
                ' Get extension state
                bDoIt = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))

                If bActive Then

                    Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication

                    pMxDoc = pDoc.Document
                    pActiveView = pMxDoc.FocusMap

                    m_pActiveViewEvents = pMxDoc.FocusMap

                    ' Refresh redraws the map and raises AfterDraw, which repaints the duplicate
                    ' lines.
                    pActiveView.Refresh()

                    pActiveView = Nothing
                    pMxDoc = Nothing

                End If

            Catch ex As Exception
                ' A failure disables the command before the error details are shown.
                bDoIt = False
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4492), MsgBoxStyle.OkOnly)
            Finally
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pActiveView)
            End Try

        End Sub


        ''' <summary>
        ''' Stopping editing only recomputes bDoIt; drawing also ends because the draw handler
        ''' requires an active edit state.
        ''' </summary>
        Private Sub ET_EditorEvents_OnStopEditing() Handles m_pEditorEvents.OnStopEditing

            Try
                ' Get extension state
                bDoIt = CogoTools.LayerUtilities.IsValidEditLayer(CogoTools.StringTable.GetString(3024))

            Catch ex As Exception
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description _
                     & CogoTools.StringTable.GetString(357) & Err.Source & CogoTools.StringTable.GetString(4575), MsgBoxStyle.OkOnly)
            End Try
        End Sub

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   Purpose:    Execute When toolbar button is clicked
        '   Inputs:     none
        '   Outputs:    Toggles the drawing of duplicate polylines
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Public Overrides Sub OnClick()
            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing

            Try
                ' The toggle flips first, so it changes even if a later call throws; the empty
                ' Catch drops such an error silently.
                bActive = Not bActive

                Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication

                '
                ' Have the Active View Draw events do the work
                '
                pMxDoc = pDoc.Document
                pActiveView = pMxDoc.FocusMap
                ' Switching off keeps the AfterDraw subscription; the handler simply skips drawing
                ' while bActive is False.
                If bActive Then

                    m_pActiveViewEvents = pMxDoc.FocusMap

                End If
                ' The refresh runs both ways, painting the lines when turned on and clearing them
                ' when turned off.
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
        ''' Runs after every draw phase but draws only after the geography phase with the toggle on;
        ''' the duplicate search is repeated on each such redraw.
        ''' </summary>
        Private Sub ET_ActiveViewEvents_OnAfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phasedrawn As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
            Dim lLineNumber As Long
            Dim pActivePolyline As ESRI.ArcGIS.Geometry.IPolyline
            Dim pGeometryCollection As ESRI.ArcGIS.Geometry.IGeometryCollection

            Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument = Nothing
            Dim pActiveView As ESRI.ArcGIS.Carto.IActiveView = Nothing
            Dim pDisplayTransform As ESRI.ArcGIS.Display.IDisplayTransformation
            Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers
            Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
            Dim pMap As ESRI.ArcGIS.Carto.IMap = Nothing
            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pPolylineSymbol As ESRI.ArcGIS.Display.ISimpleLineSymbol
            Dim pColor As ESRI.ArcGIS.Display.IRgbColor
            Dim dPolylineWd As Double
            Dim dOnePixelPoints As Double
            Dim pSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim j As Integer

            Try
                ' This guard tests the editor's edit state rather than bDoIt, so nothing is drawn
                ' outside an edit session.
                If m_pEditor.EditState <> ESRI.ArcGIS.Editor.esriEditState.esriStateEditing Then Exit Sub

                '****************************************************************
                '   Draw the duplicate polylines
                '****************************************************************
                If phasedrawn = ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography And bActive Then

                    Dim pDoc As ESRI.ArcGIS.Framework.IApplication = CogoTools.AppContext.MxApplication
                    pMxDoc = pDoc.Document
                    pMap = pMxDoc.FocusMap

                    '
                    ' Get Active View
                    pActiveView = pMxDoc.FocusMap
                    ' The display argument is replaced by the focus map's screen display, so the
                    ' lines are drawn there and sized with its transformation.
                    display = pActiveView.ScreenDisplay
                    pDisplayTransform = display.DisplayTransformation

                    pPolylineSymbol = New ESRI.ArcGIS.Display.SimpleLineSymbol
                    pPolylineSymbol.Style = ESRI.ArcGIS.Display.esriSimpleLineStyle.esriSLSSolid
                    ' Unlike the fixed point marker, the width comes from the settings. With a
                    ' reference scale it is raised to 1.1 times the width in points that draws as
                    ' one device pixel at the reference scale, if smaller.
                    dPolylineWd = CogoTools.SettingsAccess.Settings.DupWidth

                    ' Worked case: at 96 dpi, map scale 5000 and reference scale 1000,
                    ' dOnePixelPoints is (72 / 96) * 5000 / 1000 = 3.75; a DupWidth of 2 is below
                    ' that, so the width becomes 4.125. With no reference scale the setting is
                    ' used unchanged.
                    If pMxDoc.FocusMap.ReferenceScale > 0 Then
                        dOnePixelPoints = (72.0 / pDisplayTransform.Resolution) * pMxDoc.FocusMap.MapScale / pMxDoc.FocusMap.ReferenceScale
                        If dPolylineWd < dOnePixelPoints Then
                            dPolylineWd = dOnePixelPoints * 1.1
                        End If
                    End If

                    pPolylineSymbol.Width = dPolylineWd
                    pColor = New ESRI.ArcGIS.Display.RgbColor
                    ' The line colour comes from the DupColor setting shared with the point
                    ' command.
                    pColor.Red = CogoTools.SettingsAccess.Settings.DupColor.R
                    pColor.Green = CogoTools.SettingsAccess.Settings.DupColor.G
                    pColor.Blue = CogoTools.SettingsAccess.Settings.DupColor.B
                    pPolylineSymbol.Color = pColor

                    ' Get the current layer.
                    pEditLayers = m_pEditor
                    pFeatureLayer = pEditLayers.CurrentLayer


                    ' With no current layer the toggle is cleared, and later redraws draw nothing
                    ' until it is clicked again.
                    If pFeatureLayer Is Nothing Then
                        bActive = False
                        Exit Sub
                    End If


                    pGeoDataset = pFeatureLayer
                    pSpatialRef = pGeoDataset.SpatialReference

                    ' The symbol is set once before the loop because every duplicate line is drawn
                    ' with it.
                    display.SetSymbol(pPolylineSymbol)

                    ' A hidden layer, or one whose shape type is not polyline, draws nothing and
                    ' leaves the toggle on.
                    If pFeatureLayer.Visible Then

                        ' Check for polyline type
                        If pFeatureLayer.FeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline Then

                            ' Fuzzy goes before MaxDups here, the reverse of the order the point
                            ' command passes them to ET_FindDupPoints.
                            Dim param1 As Double = CogoTools.SettingsAccess.Settings.Fuzzy
                            Dim param2 As Integer = CogoTools.SettingsAccess.Settings.MaxDups

                            pGeometryCollection = CogoTools.GeometryChecks.ET_FindDupPolylines(pActiveView, pFeatureLayer.FeatureClass, pSpatialRef, CogoTools.StringTable.GetString(17033), param1, param2, bActive)
                            ' When the search returns Nothing the handler ends quietly.
                            If pGeometryCollection Is Nothing Then Exit Sub

                            For j = 0 To pGeometryCollection.GeometryCount - 1

                                ' Each returned geometry is used as a polyline and drawn after
                                ' reprojection, with no emptiness test.
                                pActivePolyline = pGeometryCollection.Geometry(j)
                                ' The layer's spatial reference is assigned so Project can convert
                                ' the line in place into the map's spatial reference.
                                pActivePolyline.SpatialReference = pSpatialRef
                                pActivePolyline.Project(pMap.SpatialReference)

                                display.DrawPolyline(pActivePolyline)
                            Next j
                        End If
                    End If

                End If

            Catch ex As Exception
                ' Because this runs on every qualifying redraw, a persistent error brings the box
                ' back on each refresh.
                Dim vbResult As Microsoft.VisualBasic.MsgBoxResult = MsgBox(CogoTools.StringTable.GetString(339) & Err.Number & CogoTools.StringTable.GetString(352) & Err.Description _
                    & CogoTools.StringTable.GetString(26049) & lLineNumber & CogoTools.StringTable.GetString(26056) & Err.Source & CogoTools.StringTable.GetString(26356), MsgBoxStyle.OkOnly)

            Finally
                ' Only the document and the map go through ET_ReleaseObject; the other references
                ' are left to go out of scope.
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                Call CogoTools.ArcObjectHelpers.ET_ReleaseObject(pMap)
            End Try

        End Sub

#End Region

    End Class

End Namespace
