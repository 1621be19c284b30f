' Provides an ArcMap toggle command that, while checked, draws a marker on each vertex of a
' configured feature layer whenever the focus map finishes its geography drawing phase. OnCreate
' stores the application and hooks the editor's start and stop editing events. OnClick flips the
' checked flag, hooks the focus map's AfterDraw event, makes sure a vertices layer name is saved
' in the settings, and refreshes the view. The AfterDraw handler builds a marker symbol from the
' settings, asks GeometryChecks for the vertex points and draws them. The checked flag is the
' shared state that decides whether anything is drawn.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SystemUI
Imports CogoTools

Namespace CytaRen
    <ComClass(ETDrawVertices.ClassId, ETDrawVertices.InterfaceId, ETDrawVertices.EventsId), _
        ProgId("CytaRen.ETDrawVertices")> _
    Public NotInheritable Class ETDrawVertices
        Inherits BaseCommand

        ''' <summary>
        ''' These three GUIDs are the class, interface and event identities that the ComClass
        ''' attribute gives the COM object; changing ClassId gives it a new CLSID, so an existing
        ''' registration no longer matches it.
        ''' </summary>
        Public Const ClassId As String = "4f544e06-6f34-4677-8471-d536d5bf9de2"
        Public Const InterfaceId As String = "7bf18710-b10d-4215-95c6-870db6e1e170"
        Public Const EventsId As String = "5cb675da-ab99-45f1-94da-b7773023602f"

        Private m_pEditor As ESRI.ArcGIS.Editor.IEditor
        ''' <summary>
        ''' Declared WithEvents as the Editor class so OnStartEditing and OnStopEditing can be bound
        ''' with Handles; assigning a new object here unhooks the previous one.
        ''' </summary>
        Private WithEvents m_pEditorEvents As ESRI.ArcGIS.Editor.Editor
        ''' <summary>
        ''' Holds the focus map so its AfterDraw event reaches DrawVertices_AfterDraw; only the most
        ''' recently assigned map raises that handler.
        ''' </summary>
        Private WithEvents m_pActiveViewEvents As ESRI.ArcGIS.Carto.Map
        Private m_layerExists As Boolean
        ''' <summary>
        ''' Flipped by OnClick, reported by Checked and tested by AfterDraw, so it alone decides
        ''' whether vertices are drawn.
        ''' </summary>
        Private m_checked As Boolean

        ''' <summary>
        ''' Fills the BaseCommand fields that ArcMap reads for the command's name, help topic and
        ''' button image; the caption, message and tooltip are left empty.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            m_category = "OnCreate"
            m_caption = ""
            m_message = ""
            m_toolTip = ""
            m_name = "ET Show Vertices"
            m_helpID = 1029
            m_helpFile = CogoTools.AppContext.HelpFilePath
            m_bitmap = ToolImageResources.draw_vertices1
        End Sub

        <ComRegisterFunction(), ComVisible(False)> _
        Public Shared Sub RegisterFunction(ByVal registerType As Type)
            ArcGISCategoryRegistration(registerType)
        End Sub

        <ComUnregisterFunction(), ComVisible(False)> _
        Public Shared Sub UnregisterFunction(ByVal registerType As Type)
            ArcGISCategoryUnregistration(registerType)
        End Sub

        Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
            ' Doubled braces produce literal braces, so the key ends in the GUID wrapped in single
            ' braces, e.g. CLSID\{4f544e06-...}, matching the COM registration path.
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Register(regKey)
        End Sub

        Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
            Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
            MxCommands.Unregister(regKey)
        End Sub

        Public Overrides Sub OnCreate(ByVal hook As Object)
            Try
                StringTables.Initialize()
                ' When the weighted sum of these four IntTableA entries is not 28, the command
                ' clears m_enabled and returns before the hook is read, so no editor or event
                ' wiring happens.
                If 2 * StringTables.IntTableA(5) + StringTables.IntTableA(2) + StringTables.IntTableA(9) + 2 * StringTables.IntTableA(8) <> 28 Then
                    Me.m_enabled = False
                    Exit Sub
                End If

                If Not hook Is Nothing Then
                    ' Any hook that is not an IMxApplication leaves m_pEditor and the editor event
                    ' field as Nothing, so the two editing handlers are never raised.
                    If TypeOf hook Is IMxApplication Then
                        CogoTools.AppContext.MxApplication = CType(hook, IMxApplication)
                        m_pEditor = EditorAccess.GetEditor()
                        m_pEditorEvents = CType(m_pEditor, ESRI.ArcGIS.Editor.Editor)
                    End If
                End If
            Catch ex As Exception
                MsgBox(Err.Description, vbOKOnly, "OnCreate")
            End Try
        End Sub

        Public Overrides ReadOnly Property Enabled() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Lets ArcMap draw the button as pressed while the vertex display is on.
        ''' </summary>
        Public Overrides ReadOnly Property Checked() As Boolean
            Get
                Return m_checked
            End Get
        End Property

        ''' <summary>
        ''' Runs when editing starts: it rechecks the ET_Vertices edit layer and, if the display is
        ''' on, rehooks AfterDraw to the current focus map, which may have changed since OnClick,
        ''' then refreshes so the vertices are redrawn.
        ''' </summary>
        Private Sub RefreshLayerState() Handles m_pEditorEvents.OnStartEditing
            Dim pActiveView As IActiveView = Nothing
            Dim pMxDoc As IMxDocument = Nothing

            Try
                m_layerExists = LayerUtilities.IsValidEditLayer("ET_Vertices")
                If m_checked Then
                    Dim pApp As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
                    pMxDoc = CType(pApp.Document, IMxDocument)
                    pActiveView = CType(pMxDoc.FocusMap, IActiveView)
                    m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)
                    pActiveView.Refresh()
                    pActiveView = Nothing
                    pMxDoc = Nothing
                End If
            Catch ex As Exception
                ' A failed check is recorded as no usable layer rather than keeping the earlier
                ' result.
                m_layerExists = False
                MsgBox("Error: " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbNewLine & "ETDrawVertices.RefreshLayerState")
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                ArcObjectHelpers.ET_ReleaseObject(pActiveView)
            End Try
        End Sub

        ''' <summary>
        ''' Runs when editing stops and only re-evaluates whether the ET_Vertices edit layer is
        ''' valid; it does not redraw.
        ''' </summary>
        Private Sub UpdateLayerState() Handles m_pEditorEvents.OnStopEditing
            Try
                m_layerExists = LayerUtilities.IsValidEditLayer("ET_Vertices")
            Catch ex As Exception
                MsgBox("Error: " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbNewLine & "ETDrawVertices.UpdateLayerState")
            End Try
        End Sub

        Public Overrides Sub OnClick()
            Dim pMxDoc As IMxDocument = Nothing
            Dim pActiveView As IActiveView = Nothing

            Try
                ' The flag flips before any other work, so if a later step throws, the command
                ' still stays in its new state.
                m_checked = Not (m_checked)

                Dim pApp As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
                pMxDoc = CType(pApp.Document, IMxDocument)
                pActiveView = pMxDoc.FocusMap

                ' The current extent is passed to the layer prompt below.
                Dim pEnvelope As IEnvelope = pActiveView.Extent

                If m_checked = True Then

                    ' Hooks AfterDraw only when turning on; turning off leaves the map hooked, and
                    ' the handler then draws nothing because m_checked is False.
                    m_pActiveViewEvents = CType(pMxDoc.FocusMap, ESRI.ArcGIS.Carto.Map)

                    Dim pFeatLayer As IFeatureLayer
                    Dim sLayerName As String = SettingsAccess.Settings.VerticesLayer

                    pFeatLayer = LayerUtilities.GetFeatureLayerByName(sLayerName)

                    ' Only when the configured layer cannot be found is the user asked for a name;
                    ' the choice is written to the settings and saved so later draws look it up.
                    If pFeatLayer Is Nothing Then
                        Dim pStringVertex As String
                        Dim pDialog As ComboPromptWithFlagsForm = New ComboPromptWithFlagsForm
                        pStringVertex = pDialog.getModalResult("", "ET_VertexPoints", "ET_VertexPoints", pEnvelope, , False, False)
                        ' A non-empty answer is used as typed; an empty answer falls back to
                        ' ET_VertexPoints.
                        If Len(pStringVertex) Then
                            SettingsAccess.Settings.VerticesLayer = pStringVertex
                        Else
                            SettingsAccess.Settings.VerticesLayer = "ET_VertexPoints"
                        End If
                        SettingsAccess.Settings.Save()
                    End If
                End If

                ' The refresh raises AfterDraw, which draws the vertices when on and leaves them
                ' off the redrawn map when off.
                pActiveView.Refresh()

                Exit Sub
            Catch ex As Exception
                ' Errors here are reported with a message.
                MsgBox("Error: " & Err.Number & vbNewLine & Err.Description & vbNewLine & Err.Source & vbNewLine & "ETDrawVertices.OnClick")
                Exit Sub
            Finally
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                ArcObjectHelpers.ET_ReleaseObject(pActiveView)
            End Try
        End Sub

        ''' <summary>
        ''' Called for each draw phase of the hooked map; nothing is drawn unless the phase is
        ''' geography and the command is checked.
        ''' </summary>
        Private Sub DrawVertices_AfterDraw(ByVal display As ESRI.ArcGIS.Display.IDisplay, ByVal phase As ESRI.ArcGIS.Carto.esriViewDrawPhase) Handles m_pActiveViewEvents.AfterDraw

            Dim lWidth As Long
            Dim pMxDoc As IMxDocument = Nothing
            Dim pPointCol As IPointCollection
            Dim pActiveView As IActiveView
            Dim pDispTrans As IDisplayTransformation
            Dim pRectangle As tagRECT
            Dim pSimpleMarkerSymbol As ISimpleMarkerSymbol
            Dim pColor As IRgbColor
            Dim dSize As Double
            Dim pPoint As IPoint
            Dim pSpatialRef As ISpatialReference
            Dim i As Integer
            Dim pGeoDataset As IGeoDataset
            Dim pEditLayers As IEditLayers
            Dim pPixelSizeApprox As Double
            Dim pFeatLayer As IFeatureLayer
            Dim iMaxVertices As Integer
            Dim pMap As IMap = Nothing

            Try
                If phase = esriViewDrawPhase.esriViewGeography And m_checked = True Then

                    Dim pApp As IApplication = CType(CogoTools.AppContext.MxApplication, IApplication)
                    pMxDoc = CType(pApp.Document, IMxDocument)
                    pActiveView = pMxDoc.FocusMap
                    pDispTrans = display.DisplayTransformation

                    'Make the renderer
                    pSimpleMarkerSymbol = New SimpleMarkerSymbol
                    ' A VertexMarker value that matches none of these constants leaves the new
                    ' symbol's default style.
                    Select Case SettingsAccess.Settings.VertexMarker
                        Case c_CrossVertexMarker
                            pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSCross
                        Case c_SquareVertexMarker
                            pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSSquare
                        Case c_X_VerteMarker
                            pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSX
                        Case c_DiamondVertexMarker
                            pSimpleMarkerSymbol.Style = esriSimpleMarkerStyle.esriSMSDiamond
                    End Select

                    dSize = SettingsAccess.Settings.VertexSize
                    ' Example: at 96 dpi, map scale 20000 and reference scale 10000, the floor is
                    ' (72/96)*2 = 1.5, so a VertexSize of 1 becomes 1.65 while a size of 2 stays
                    ' 2. Without a reference scale the setting is used unchanged.
                    If pMxDoc.FocusMap.ReferenceScale > 0 Then
                        'use reference scale if available
                        'so that vertex size will consistent as the map zoomed in
                        'and out.
                        pRectangle = pDispTrans.DeviceFrame
                        ' lWidth is only reported in the error message below.
                        lWidth = pRectangle.right - pRectangle.left
                        ' This is the symbol size in points that draws as one device pixel once
                        ' the reference scale is applied at the current scale.
                        pPixelSizeApprox = (72.0 / pDispTrans.Resolution) * pMxDoc.FocusMap.MapScale / pMxDoc.FocusMap.ReferenceScale
                        ' Sizes below one pixel are raised to 1.1 pixels' worth. This floor
                        ' applies only when a reference scale is
                        ' set.
                        If dSize < pPixelSizeApprox Then
                            dSize = pPixelSizeApprox * 1.1
                        End If
                    End If

                    pSimpleMarkerSymbol.Size = dSize

                    pSimpleMarkerSymbol.Angle = 0
                    pColor = New RgbColor
                    pColor.Red = SettingsAccess.Settings.VertexColor.R
                    pColor.Green = SettingsAccess.Settings.VertexColor.G
                    pColor.Blue = SettingsAccess.Settings.VertexColor.B
                    pSimpleMarkerSymbol.Color = pColor

                    ' This cap is handed to ET_GetVertices along with the view and layer.
                    iMaxVertices = SettingsAccess.Settings.MaxVertices

                    'Get Feature Layer
                    Dim sLayerName As String = SettingsAccess.Settings.VerticesLayer
                    pFeatLayer = LayerUtilities.GetFeatureLayerByName(sLayerName)

                    'Check that there IS a feature layer
                    If pFeatLayer Is Nothing Then
                        Exit Sub
                    End If

                    pGeoDataset = pFeatLayer
                    pSpatialRef = pGeoDataset.SpatialReference
                    pMap = pMxDoc.FocusMap

                    'be sure our layer is turned on.
                    If pFeatLayer.Visible = False Then
                        Exit Sub
                    End If

                    ' The points come back in the layer's coordinates; a Nothing result means
                    ' nothing is drawn this pass.
                    pPointCol = GeometryChecks.ET_GetVertices(pActiveView, pFeatLayer, pSpatialRef, m_checked, iMaxVertices)

                    If pPointCol Is Nothing Then Exit Sub

                    'Draw the vertices
                    For i = 0 To pPointCol.PointCount - 1
                        pPoint = pPointCol.Point(i)
                        If Not pPoint.IsEmpty Then
                            ' Giving each point the layer's spatial reference before Project tells
                            ' Project which system to convert from, so the marker lands in the
                            ' map's coordinate system.
                            pPoint.SpatialReference = pSpatialRef
                            pPoint.Project(pMap.SpatialReference)
                            ' A point that comes out empty after projection is skipped instead of
                            ' drawn.
                            If Not pPoint.IsEmpty Then
                                display.SetSymbol(CType(pSimpleMarkerSymbol, ISymbol))
                                display.DrawPoint(pPoint)
                            End If
                        End If
                    Next i

                End If

                Exit Sub
            Catch ex As Exception
                MsgBox("Error: " & Err.Number & vbNewLine & Err.Description & vbNewLine & lWidth & vbNewLine & Err.Source & vbNewLine & "ETDrawVertices.DrawVertices")
                Exit Sub
            Finally
                ' Only the document and map are released through the helper; the other locals are
                ' just set to Nothing.
                ArcObjectHelpers.ET_ReleaseObject(pMxDoc)
                ArcObjectHelpers.ET_ReleaseObject(pMap)
                pActiveView = Nothing
                pFeatLayer = Nothing
                pEditLayers = Nothing
                pDispTrans = Nothing
                pPoint = Nothing
                pPointCol = Nothing
                pGeoDataset = Nothing
                pSpatialRef = Nothing
            End Try
        End Sub

    End Class
End Namespace
