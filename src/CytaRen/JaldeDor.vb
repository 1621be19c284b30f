' Toggles an ArcMap overlay that draws red circles at the points ChamferTools.ET_AnalyseNaNs
' reports for the editor's current layer. OnCreate stores the application and editor, and
' subscribes to the editor's start and stop events. Those event handlers recompute m_bEnabled,
' which Enabled reports. OnClick flips m_bChecked, attaches the focus map's AfterDraw event while
' checked, and refreshes the view. DrawNaNPoints then repaints the markers after each geography
' draw while m_bChecked stays true, so the overlay follows pans, zooms and edits without keeping
' any points between draws.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Editor
Imports CogoTools

Namespace CytaRen
''' <summary>
''' Exposed to COM under the three GUID constants below and added to ArcMap's command category by
''' the registration functions, so ArcMap can create it by ProgId.
''' </summary>
<ComClass(JaldeDor.ClassId, JaldeDor.InterfaceId, JaldeDor.EventsId), _
 ProgId("CytaRen.JaldeDor")> _
Public NotInheritable Class JaldeDor
	Inherits BaseCommand
	
    ''' <summary>
    ''' Editor obtained in OnCreate; DrawNaNPoints casts it to IEditLayers to find the layer to
    ''' analyse.
    ''' </summary>
    Private m_pEditor As IEditor
    ''' <summary>
    ''' Same editor object held WithEvents so its OnStartEditing and OnStopEditing events reach the
    ''' handlers below; stays Nothing if the hook is not an ArcMap application.
    ''' </summary>
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Assigned the focus map only when the overlay becomes checked, and that assignment is what
    ''' subscribes DrawNaNPoints to AfterDraw; it is never cleared, so the handler itself tests
    ''' m_bChecked.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map
    ''' <summary>
    ''' Backing value for Enabled, recomputed whenever editing starts or stops; false until the
    ''' first such event.
    ''' </summary>
    Private m_bEnabled As Boolean
    ''' <summary>
    ''' Overlay on/off state, flipped by OnClick and forced false when the editor has no current
    ''' layer.
    ''' </summary>
    Private m_bChecked As Boolean

#Region "COM GUIDs"
	' // These  GUIDs provide the COM identity for this class 
	' // and its COM interfaces. If you change them, existing 
	' // clients will no longer be able to access the class.
	Public Const ClassId As String = "460bf4e8-31a3-4318-87db-e58ac77553eb"
	Public Const InterfaceId As String = "8e5a04c0-f7d9-415c-8709-403503aa8c82"
	Public Const EventsId As String = "3b32d3a9-24c4-4912-b706-ed74e1fb43f2"
#End Region

 	''' <summary>
 	''' Caption, message, tooltip, name and category all come from StringTable by id, so text
 	''' changes belong in the table rather than here.
 	''' </summary>
 	Public Sub  New()
		MyBase.new()
		' // Set the base class members
		Me.m_category = StringTable.GetString(71)
		Me.m_caption = StringTable.GetString(102900)
		Me.m_message = StringTable.GetString(102900)
		Me.m_toolTip = StringTable.GetString(102900)
		Me.m_name = StringTable.GetString(102975)
		m_helpID = 1052
		m_helpFile = AppContext.HelpFilePath
		m_bitmap = ToolImageResources.drawNaNs
	End Sub

#Region "COM Registration Function(s)"
	<ComRegisterFunction(), ComVisibleAttribute(False)> _
	Public Shared Sub RegisterFunction(ByVal registerType As Type)
		' // Required for ArcGIS Component Category Registrar support
		ArcGISCategoryRegistration(registerType)
	End Sub

	<ComUnregisterFunction(), ComVisibleAttribute(False)> _
	Public Shared Sub UnregisterFunction(ByVal registerType As Type)
		' // Required for ArcGIS Component Category Registrar support
		ArcGISCategoryUnregistration(registerType)
	End Sub

	Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
		' Registration and unregistration format the same StringTable template with the class
		' GUID, so both address the same key.
		Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
		MxCommands.Register(sKey)
	End Sub

	Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
		Dim sKey As String = String.Format(StringTable.GetString(1), registerType.GUID)
		MxCommands.Unregister(sKey)
	End Sub

#End Region

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' Unless this weighted sum of four IntTableA entries equals 28, the method sets the
            ' base m_enabled field and returns before storing the application or editor, so no
            ' editor events are ever subscribed.
            If (2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)) <> 28 Then
                m_enabled = False
                Exit Sub
            End If

            If Not hook Is Nothing Then
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = CType(hook, IMxApplication)
                    m_pEditor = EditorAccess.GetEditor()
                    m_pEditorEvents = DirectCast(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                End If
            End If
        Catch ex As Exception
            ' A setup failure is only reported; the command then has no editor events and
            ' m_bEnabled stays false.
            Dim eStr As MsgBoxResult = MsgBox(Err.Description, MsgBoxStyle.OKOnly, StringTable.GetString(71))
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
    End Property

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Return m_bChecked
        End Get
    End Property

    ''' <summary>
    ''' Runs on OnStartEditing: re-evaluates m_bEnabled and, if the overlay was left checked,
    ''' re-attaches AfterDraw and refreshes the focus map so markers reappear in the new session.
    ''' </summary>
    Private Sub RefreshActiveView() Handles m_pEditorEvents.OnStartEditing
        Dim iDoc As IMxDocument = Nothing
        Dim iActView As IActiveView = Nothing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483), False, True)

            If m_bChecked Then
                Dim app As IApplication = CType(AppContext.MxApplication, IApplication)
                iDoc = CType(app.Document, IMxDocument)
                iActView = iDoc.FocusMap
                m_pActiveViewEvents = CType(iDoc.FocusMap, Map)

                iActView.Refresh()
                iActView = Nothing
                iDoc = Nothing
            End If
        Catch
            ' A failure leaves the command disabled until the next start or stop of editing
            ' recomputes the flag.
            m_bEnabled = False
            MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4492), MsgBoxStyle.OKOnly)
        Finally
            ' Finally passes both locals to ET_ReleaseObject on every path; after a successful
            ' refresh they were already set to Nothing above.
            ArcObjectHelpers.ET_ReleaseObject(iDoc)
            ArcObjectHelpers.ET_ReleaseObject(iActView)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on OnStopEditing and only recomputes m_bEnabled; m_bChecked and the AfterDraw
    ''' subscription are left unchanged.
    ''' </summary>
    Private Sub UpdateEnabled() Handles m_pEditorEvents.OnStopEditing
        Try
            m_bEnabled = LayerUtilities.IsValidEditLayer(StringTable.GetString(4483), False, True)
        Catch

            Dim eStr As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(357) & Err.Source & StringTable.GetString(4575), MsgBoxStyle.OKOnly)
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim iDoc As IMxDocument = Nothing
        Dim iActView As IActiveView = Nothing
        Try
            ' Toggling before the refresh matters: the AfterDraw pass triggered by Refresh reads
            ' the new value, so turning off redraws without markers and turning on draws them.
            m_bChecked = Not (m_bChecked)

            Dim app As IApplication = CType(AppContext.MxApplication, IApplication)
            iDoc = CType(app.Document, IMxDocument)
            iActView = iDoc.FocusMap
            ' Only the checked path subscribes; when unchecked, the existing subscription remains
            ' and DrawNaNPoints returns early on m_bChecked.
            If m_bChecked Then m_pActiveViewEvents = CType(iDoc.FocusMap, Map)
            iActView.Refresh()
        Catch

        Finally
            ArcObjectHelpers.ET_ReleaseObject(iDoc)
            ArcObjectHelpers.ET_ReleaseObject(iActView)
        End Try
    End Sub

    ' es folgt die Behandlung aller Ereignisse, auf die reagiert werden soll.

    Private Sub DrawNaNPoints(ByVal pDisplay As IDisplay, ByVal phase As esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Dim lngErrPos As Long
        Dim iDoc As IMxDocument = Nothing
        Dim iMap As IMap = Nothing
        Dim iDocView As IActiveView
        Dim iDispT As IDisplayTransformation
        Dim g_i2dDispTrafoVisBounds As IEnvelope
        Dim iEdLayers As IEditLayers
        Dim iGeoDset As IGeoDataset
        Dim iSpatRef As ISpatialReference
        Dim p1s As IPointCollection ' Mehrfachpunkte-Collection
        Dim EmptyPoint As IPoint
        Dim iFeatLayerX As IFeatureLayer

        Try
            ' Markers are drawn in the geography phase only and only while checked; every other
            ' call goes straight to the Finally cleanup.
            If phase = esriViewDrawPhase.esriViewGeography And m_bChecked Then
                Dim app As IApplication = CType(AppContext.MxApplication, IApplication)
                iDoc = CType(app.Document, IMxDocument)
                iDocView = iDoc.FocusMap
                Dim centsmarksym As ISimpleMarkerSymbol
                iDispT = pDisplay.DisplayTransformation
                Dim iDiTraDevFra As tagRECT
                Dim dblPolyModeSymbSize As Double
                Dim lngScreenWidth As Long
                Dim dblVisBoundsWidthMe As Double
                Dim dblPixelFactorMe As Double
                Dim intP1sIX As Integer

                centsmarksym = New SimpleMarkerSymbol
                centsmarksym.Style = esriSimpleMarkerStyle.esriSMSCircle

                dblPolyModeSymbSize = 7.0

                ' hier verwende ich die Breite des View ("Display")
                ' (gemeint: "Device frame") und bestimme daraus den Wert
                ' fuer die Punkt-Ausdehnung, der auch bei Layer-Zoom
                ' mit grosser Massstaebigkeit "auf der Karte" gross genug
                ' wird.
                ' Um die aktuelle Bildschirmbreite in "Pixel" zu ermitteln,
                ' wird die Breite des Devices in der aktuellen Displaytransformation
                ' verwendet.
                If iDoc.FocusMap.ReferenceScale > 0 Then
                    iDiTraDevFra = iDispT.DeviceFrame
                    With iDiTraDevFra
                        lngScreenWidth = .right - .left
                        g_i2dDispTrafoVisBounds = iDispT.VisibleBounds
                        dblVisBoundsWidthMe = g_i2dDispTrafoVisBounds.Width
                        ' Map units per device pixel. Example: visible bounds 20000 wide over a
                        ' 1000-pixel frame give 20, which exceeds 7, so the size becomes 22; at
                        ' 5000 over 1000 the factor is 5 and the size stays 7.
                        dblPixelFactorMe = dblVisBoundsWidthMe / lngScreenWidth
                        ' falls * grösser 1 ist, dann ist die Punktsymbolgroesse auf
                        ' genau einen sichtbaren Pixel zu setzen.

                        If dblPolyModeSymbSize < dblPixelFactorMe Then
                            dblPolyModeSymbSize = dblPixelFactorMe * 1.1
                        End If
                        ' 10% Ueberbreite (fuer irgendwelche Fehler), "Sichtbarkeit" zu gewaehrleisten
                    End With
                End If
                centsmarksym.Size = dblPolyModeSymbSize
                centsmarksym.Angle = 0
                Dim clr4centsmark As IRgbColor
                clr4centsmark = New RgbColor
                clr4centsmark.Red = 255
                clr4centsmark.Green = 0
                clr4centsmark.Blue = 0
                centsmarksym.Color = clr4centsmark

                ' With no current edit layer the overlay switches itself off, and the next click
                ' turns it on again.
                iEdLayers = CType(m_pEditor, IEditLayers)
                iFeatLayerX = iEdLayers.CurrentLayer
                If iFeatLayerX Is Nothing Then
                    m_bChecked = False
                    Exit Sub
                End If
                Dim iFeatClX As IFeatureClass = iFeatLayerX.FeatureClass
                iGeoDset = iFeatLayerX
                iSpatRef = iGeoDset.SpatialReference
                iMap = iDoc.FocusMap
                iGeoDset = iFeatLayerX
                iSpatRef = iGeoDset.SpatialReference
                iMap = iDoc.FocusMap
                ' A hidden layer gets no markers, but m_bChecked stays true, so they return once
                ' the layer is shown.
                If Not iFeatLayerX.Visible Then
                    GoTo VorzeitigerAusstieg
                End If

                ' Die leicht hervorgehobenen Mehrfachpunkte werden bei Bedarf
                ' ermittelt.
                p1s = ChamferTools.ET_AnalyseNaNs(iDocView, iFeatLayerX, iSpatRef, m_bChecked)

                ' A Nothing result from ET_AnalyseNaNs means there is nothing to draw this pass.
                If p1s Is Nothing Then Exit Sub

                For intP1sIX = 0 To (p1s.PointCount - 1)
                    EmptyPoint = p1s.Point(intP1sIX)

                    ' Each point is tagged with the layer's spatial reference and projected into
                    ' the map's before drawing; points that are empty before or after projection
                    ' are skipped.
                    If Not EmptyPoint.IsEmpty Then

                        EmptyPoint.SpatialReference = iSpatRef
                        EmptyPoint.Project(iMap.SpatialReference)
                        If Not EmptyPoint.IsEmpty Then
                            pDisplay.SetSymbol(centsmarksym)
                            pDisplay.DrawPoint(EmptyPoint)
                        End If
                    End If
                Next
            End If

' Target of the hidden-layer exit; it sits inside the Try, so the Finally cleanup still runs.
VorzeitigerAusstieg:

        Catch
            ' Errors are shown in a message box and swallowed, so one failing redraw does not stop
            ' later ones.
            Dim eStr As MsgBoxResult = MsgBox(StringTable.GetString(339) & Err.Number & StringTable.GetString(352) & Err.Description & StringTable.GetString(26049) & lngErrPos & StringTable.GetString(26056) & Err.Source & StringTable.GetString(26065), MsgBoxStyle.OKOnly)
        Finally
            ' Only iDoc and iMap go through ET_ReleaseObject; the other locals are just set to
            ' Nothing.
            ArcObjectHelpers.ET_ReleaseObject(iDoc)
            ArcObjectHelpers.ET_ReleaseObject(iMap)
            iDocView = Nothing
            iFeatLayerX = Nothing
            iEdLayers = Nothing
            iDispT = Nothing
            g_i2dDispTrafoVisBounds = Nothing
            EmptyPoint = Nothing
            p1s = Nothing
            iGeoDset = Nothing
            iSpatRef = Nothing
        End Try
    End Sub

End Class
End Namespace
