' Adds an ArcMap toggle command that draws direction arrows on the polyline features of the
' current edit layer. Each click flips bArrows, which Checked reports, and binds to the focus
' map's events so that its AfterDraw handler can paint arrows after the geography phase. Editor
' start, stop and sketch-change events, along with map selection changes, rerun IsSALicensed. That
' handler updates bEnabled and, while arrows are on, refreshes the map so they redraw. Drawing is
' delegated to GeometryChecks.ET_ArrowPoints, using a marker symbol built from the saved colour,
' size, count and location settings.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ET = ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices.Marshal
Imports CogoTools

Namespace CytaRen
<ProgId("CytaRen.ETDrawArrows"), ComClass(ETDrawArrows.ClassId, ETDrawArrows.InterfaceId, ETDrawArrows.EventsId)> _
Public NotInheritable Class ETDrawArrows
    Inherits BaseCommand

    #Region "COM GUIDs"
    ''' <summary>
    ''' Fixed COM identities used by the ComClass attribute and by registration.
    ''' </summary>
    Public Const ClassId As String = "366dc31a-0830-46f3-a0d0-f8f28f644646"
    Public Const InterfaceId As String = "27e6e8f2-13fe-4094-9328-32555b417b78"
    Public Const EventsId As String = "9caae8ac-1bd8-4461-ad4d-2913c1908aa3"
    #End Region

    Private m_pEditor As IEditor
    Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
    ''' <summary>
    ''' Holds the focus map once arrows are turned on; while it is set, that map's AfterDraw and
    ''' SelectionChanged events reach this class.
    ''' </summary>
    Private WithEvents m_pActiveViewEvents As Map

    #Region "class constructor"
    ''' <summary>
    ''' The help topic is 1030, and the toolbar bitmap comes from the arrow1 resource.
    ''' </summary>
    Public Sub New()

        m_category = ETG_CAPTION_CATEGORY
        m_caption = ETG_CAPTION_ARROWS
        m_message = ETG_CAPTION_ARROWS
        m_toolTip = ETG_CAPTION_ARROWS
        m_name = ETG_CAPTION_CATEGORY & "_" & ETG_CAPTION_ARROWS
        m_helpID = 1030
        m_helpFile = AppContext.HelpFilePath
        m_bitmap = ToolImageResources.arrow1

    End Sub
    #End Region

    #Region "COM Registration Function(s)"
    <ComVisible(False), ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        Dim regKey As String = String.Format(KeyMemo, registerType.GUID)
        MxCommands.Register(regKey)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        Dim regKey As String = String.Format(KeyMemo, registerType.GUID)
        MxCommands.Unregister(regKey)
    End Sub
    #End Region

    Dim bEnabled As Boolean
    ''' <summary>
    ''' The arrow display toggle, flipped by each click. AfterDraw resets it to False when the
    ''' editor has no current layer.
    ''' </summary>
    Dim bArrows As Boolean

    Public Overrides Sub OnCreate(ByVal hook As Object)
        Try
            StringTables.Initialize()
            ' The same gate as the other commands: unless the weighted sum of these four IntTableA
            ' entries equals 28, the command is disabled and no editor is bound.
            Dim kk As Integer = 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8)
            If kk <> 28 Then
                m_enabled = False
                Exit Sub
            End If
            If Not hook Is Nothing Then
                ' A hook that is not an IMxApplication disables the command; a null hook leaves
                ' m_enabled untouched.
                If TypeOf hook Is IMxApplication Then
                    AppContext.MxApplication = hook
                    m_pEditor = EditorAccess.getEditor()
                    m_pEditorEvents = m_pEditor
                    m_enabled = bEnabled
                Else
                    m_enabled = False
                End If
            End If

        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(Err.Description, , ETG_CAPTION_CATEGORY)
        End Try
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Enabled = bEnabled
        End Get
    End Property

    ''' <summary>
    ''' The button shows as pressed only while the command is enabled and arrows are on. When the
    ''' command is disabled it reads unpressed, even if bArrows is still True.
    ''' </summary>
    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            If bEnabled = True Then
                Return bArrows
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Shared handler for four events. It re-checks the edit layer and, when arrows are on, forces
    ''' a redraw so they follow edits, selection changes and session start or stop.
    ''' </summary>
    Private Sub IsSALicensed() Handles m_pEditorEvents.OnSketchModified, m_pActiveViewEvents.SelectionChanged, m_pEditorEvents.OnStartEditing, m_pEditorEvents.OnStopEditing
        Dim pActiveView As IActiveView = Nothing
        Dim pMxDoc As IMxDocument = Nothing
        Try
            bEnabled = LayerUtilities.IsValidEditLayer("StandardArcEditor")
            If bArrows = True Then
                Dim pApp As IApplication
                pApp = CType(AppContext.MxApplication, IApplication)
                pMxDoc = pApp.Document
                pActiveView = pMxDoc.FocusMap
                ' Re-binding the event field moves the AfterDraw subscription to whichever map is
                ' in focus now.
                m_pActiveViewEvents = pMxDoc.FocusMap
                ' The refresh triggers a redraw, and that redraw raises AfterDraw, where the
                ' arrows are painted.
                pActiveView.Refresh()
                pActiveView = Nothing
                pMxDoc = Nothing
            End If
        Catch ex As Exception
            bEnabled = False
            Dim ret As MsgBoxResult = MsgBox(ERROR01 & Err.Number & CRLF & ERROR02 & Err.Description & CRLF & ERROR03 & Err.Source & CRLF & "Enabled", , )
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pActiveView)
        End Try
    End Sub

    Private Sub IsAXAvailable()
        Try
            bEnabled = LayerUtilities.IsValidEditLayer("StandardArcEditor")
        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(ERROR01 & Err.Number & CRLF & ERROR02 & Err.Description & CRLF & ERROR03 & Err.Source & CRLF & "IsAXAvailable", , )
        End Try
    End Sub

    Public Overrides Sub OnClick()
        Dim pActiveView As IActiveView = Nothing
        Dim pMxDoc As IMxDocument = Nothing

        Try

            ' Turning arrows off leaves the map events bound. AfterDraw still fires, but it draws
            ' nothing because it checks bArrows.
            bArrows = Not bArrows
            'Show arrows if checked
            Dim pApp As IApplication
            pApp = CType(AppContext.MxApplication, IApplication)
            pMxDoc = pApp.Document
            pActiveView = pMxDoc.FocusMap
            If bArrows = True Then
                m_pActiveViewEvents = pMxDoc.FocusMap
            End If
            ' Refreshes in both states, so arrows appear after switching on and vanish after
            ' switching off.
            pActiveView.Refresh()

        Catch

        Finally
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pActiveView)
        End Try
    End Sub

    ''' <summary>
    ''' Paints arrows on top of the drawn map. It returns early outside an edit session, in any
    ''' phase other than geography, and when arrows are off.
    ''' </summary>
    Private Sub m_pActiveViewEvents_AfterDraw(ByVal display As IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw
        Dim pApp As IApplication = Nothing
        Dim pMxDoc As IMxDocument = Nothing
        Dim pActiveView As IActiveView = Nothing
        Dim pGeoDataset As IGeoDataset
        Dim pSrRef As ISpatialReference
        Dim m_pEditLayer As IEditLayers
        Dim pMrkerSymb As IArrowMarkerSymbol
        Dim pTransf As IDisplayTransformation
        Dim pRGB As IRgbColor
        Dim dOnePixelPoints As Double
        Dim dOverSize As Double
        Dim dMaxArrows As Integer
        Dim sPosition As String
        Dim lErrPoint As Long

        Dim iFcType As Integer
        Dim pMap As IMap = Nothing
        Try
            If m_pEditor.EditState <> esriEditState.esriStateEditing Then
                Exit Sub
            End If
            ' AfterDraw fires once per draw phase. Limiting drawing to esriViewGeography draws
            ' arrows once per redraw, after the features.
            If phase = ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGeography Then
                If bArrows = True Then
                    pApp = CType(AppContext.MxApplication, IApplication)
                    pMxDoc = CType(pApp.Document, IMxDocument)
                    pActiveView = pMxDoc.FocusMap
                    pTransf = display.DisplayTransformation

                    pRGB = New RgbColor
                    pRGB.Red = SettingsAccess.Settings.ArrowsColor.R
                    pRGB.Green = SettingsAccess.Settings.ArrowsColor.G
                    pRGB.Blue = SettingsAccess.Settings.ArrowsColor.B
                    pMrkerSymb = New ArrowMarkerSymbol
                    pMrkerSymb.Style = esriArrowMarkerStyle.esriAMSPlain
                    dOverSize = SettingsAccess.Settings.ArrowsSize
                    dMaxArrows = SettingsAccess.Settings.MaxArrows
                    sPosition = SettingsAccess.Settings.ArrowsLocation

                    Dim dMaxRat As Double
                    ' The location setting picks the ratio passed to ET_ArrowPoints: the
                    ' ETG_CAPTION_ARROWSLOC01 choice gives 1, and any other value gives 0.5.
                    Select Case sPosition
                        Case ETG_CAPTION_ARROWSLOC01
                            dMaxRat = 1
                        Case Else
                            dMaxRat = 0.5
                    End Select

                    ' With a reference scale set, the arrow size has a lower limit of two device
                    ' pixels, in points at the reference scale.
                    If pMxDoc.FocusMap.ReferenceScale > 0 Then
                        ' For example, a resolution of 96, a map scale of 2000 and a reference
                        ' scale of 1000 give (72/96)*2 = 1.5 points per pixel. The minimum size is
                        ' then 3, so a configured size of 2 is raised to 3. With no reference
                        ' scale, the configured size is used unchanged.
                        dOnePixelPoints = (72.0 / pTransf.Resolution) * pMxDoc.FocusMap.MapScale / pMxDoc.FocusMap.ReferenceScale
                        If dOverSize < (dOnePixelPoints * 2) Then
                            dOverSize = (dOnePixelPoints * 2)
                        End If
                    End If


                    pMrkerSymb.Size = dOverSize
                    pMrkerSymb.Color = pRGB
                    Dim pMarkerSymbol As IMarkerSymbol = pMrkerSymb


                    'Check if editing is started on a valid featureclass
                    m_pEditLayer = CType(m_pEditor, IEditLayers)
                    Dim pLayer As IFeatureLayer = m_pEditLayer.CurrentLayer

                    ' With no current edit layer there is nothing to decorate, so arrows are
                    ' switched off and later redraws skip drawing.
                    If pLayer Is Nothing Then
                        bArrows = False
                        Exit Sub
                    End If

                    pGeoDataset = pLayer
                    pSrRef = pGeoDataset.SpatialReference
                    pMap = pMxDoc.FocusMap

                    If pLayer.Visible = True Then
                        ' Only visible layers whose shape type is polyline get arrows; the shape
                        ' type is compared as an integer enum value.
                        iFcType = CInt(pLayer.FeatureClass.ShapeType)

                        If iFcType = esriGeometryType.esriGeometryPolyline Then
                            Dim res As Boolean
                            ' Passes the map view, the feature class and its spatial reference,
                            ' the display being drawn, the marker symbol, the maximum arrow count
                            ' and the location ratio.
                            res = GeometryChecks.ET_ArrowPoints(pActiveView, pLayer.FeatureClass, pSrRef, LayerFindID01, bArrows, display, pMrkerSymb, pMarkerSymbol, dMaxArrows, dMaxRat)
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            Dim ret As MsgBoxResult = MsgBox(ERROR01 & Err.Number & CRLF & ERROR02 & Err.Description & CRLF & "err point=" & CStr(lErrPoint) & CRLF & ERROR03 & Err.Source & CRLF & "Draw Arrows_Afterdraw", , )
        Finally
            ' Runs even after the early Exit Sub returns, so the document and map references are
            ' released on every path.
            ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
            ArcObjectHelpers.ET_ReleaseObject(pMap)
        End Try
    End Sub


End Class
End Namespace
