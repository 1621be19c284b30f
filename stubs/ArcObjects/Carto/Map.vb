' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Carto): the map (layers, graphics container, selection,
' active view) and feature layers, a small working replacement. Written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Carto

    Public Class EnumLayer
        Implements IEnumLayer

        Private ReadOnly m_items As List(Of ILayer)
        Private m_pos As Integer

        Public Sub New(items As IEnumerable(Of ILayer))
            m_items = New List(Of ILayer)(items)
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumLayer.Reset
            m_pos = 0
        End Sub
    End Class

    ''' <summary>
    ''' A map and its active view. The host adds layers (AddLayer), sets the display (ScreenDisplay.
    ''' Transformation) and fires the view events with RaiseAfterDraw / RaiseSelectionChanged.
    ''' Refresh and PartialRefresh are counted, and the view redraws once the call has returned:
    ''' AfterDraw is raised for each phase asked for (see Redraw).
    ''' </summary>
    Public Class Map
        Implements IMap, IActiveView, IGraphicsContainer, IGraphicsContainerSelect, IActiveViewEvents_Event, ISelectionEvents, IMapAdmin2

        Private ReadOnly m_layers As New List(Of ILayer)
        Private ReadOnly m_elements As New List(Of IElement)
        Private ReadOnly m_selectedElements As New List(Of IElement)
        Private m_elementPos As Integer
        Private ReadOnly m_display As New ScreenDisplay()
        Private m_spatialReference As ISpatialReference
        Private ReadOnly m_partialRefreshes As New List(Of esriViewDrawPhase)
        Private ReadOnly m_versionEvents As New List(Of String)
        Private m_phasesToDraw As esriViewDrawPhase
        Private m_drawing As Boolean
        Private m_window As System.Windows.Forms.Control

        Public Event AfterDraw As IActiveViewEvents_AfterDrawEventHandler Implements IActiveViewEvents_Event.AfterDraw
        Public Event SelectionChanged As IActiveViewEvents_SelectionChangedEventHandler Implements IActiveViewEvents_Event.SelectionChanged
        Public Event ItemAdded As IActiveViewEvents_ItemAddedEventHandler Implements IActiveViewEvents_Event.ItemAdded
        Public Event ItemDeleted As IActiveViewEvents_ItemDeletedEventHandler Implements IActiveViewEvents_Event.ItemDeleted
        Public Event ContentsChanged As IActiveViewEvents_ContentsChangedEventHandler Implements IActiveViewEvents_Event.ContentsChanged

        Public Sub New()
        End Sub

        Public Property Name As String = "Layers" Implements IMap.Name

        ''' <summary>The map's spatial reference; the first layer added sets it when it is still Nothing.</summary>
        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference
            Get
                Return m_spatialReference
            End Get
            Set(value As ISpatialReference)
                m_spatialReference = value
                m_display.Transformation.SpatialReference = value
            End Set
        End Property

        ''' <summary>Map units per metre (1 for metre-based maps) used for MapScale.</summary>
        Public Property MetersPerMapUnit As Double = 1

        ''' <summary>
        ''' The scale 1:MapScale of the visible area: map width (in metres) over the device width on
        ''' paper. Setting it zooms around the centre.
        ''' </summary>
        Public Property MapScale As Double Implements IMap.MapScale
            Get
                Dim paperMetersPerPixel As Double = 0.0254 / m_display.Transformation.Resolution
                Return m_display.Transformation.UnitsPerPixel * MetersPerMapUnit / paperMetersPerPixel
            End Get
            Set(value As Double)
                If value <= 0 Then Return
                Dim paperMetersPerPixel As Double = 0.0254 / m_display.Transformation.Resolution
                m_display.Transformation.UnitsPerPixel = value * paperMetersPerPixel / MetersPerMapUnit
            End Set
        End Property

        Public Property ReferenceScale As Double Implements IMap.ReferenceScale

        ' ---- layers ----

        ''' <summary>Appends a layer (Layer(0) is the first added).</summary>
        Public Sub AddLayer(layer As ILayer) Implements IMap.AddLayer
            If layer Is Nothing OrElse m_layers.Contains(layer) Then Return
            m_layers.Add(layer)
            Dim fl = TryCast(layer, FeatureLayer)
            If fl IsNot Nothing Then fl.m_map = Me
            If m_spatialReference Is Nothing AndAlso TypeOf layer Is IGeoDataset Then
                SpatialReference = DirectCast(layer, IGeoDataset).SpatialReference
            End If
            RaiseEvent ItemAdded(layer)
            RaiseEvent ContentsChanged()
        End Sub

        Public Sub DeleteLayer(layer As ILayer) Implements IMap.DeleteLayer
            If m_layers.Remove(layer) Then
                Dim fl = TryCast(layer, FeatureLayer)
                If fl IsNot Nothing AndAlso fl.m_map Is Me Then fl.m_map = Nothing
                RaiseEvent ItemDeleted(layer)
                RaiseEvent ContentsChanged()
            End If
        End Sub

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(index)
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        ''' <summary>
        ''' The layers; with a UID whose value names an interface (e.g. "IFeatureLayer" or
        ''' "ESRI.ArcGIS.Carto.IFeatureLayer"), only the layers implementing it.
        ''' </summary>
        Public ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer Implements IMap.Layers
            Get
                Dim filterType As Type = Nothing
                If uid IsNot Nothing AndAlso uid.Value IsNot Nothing Then filterType = FindInterface(CStr(uid.Value))
                Dim l As New List(Of ILayer)
                For Each lyr In m_layers
                    If filterType Is Nothing OrElse filterType.IsInstanceOfType(lyr) Then l.Add(lyr)
                Next
                Return New EnumLayer(l)
            End Get
        End Property

        Private Shared Function FindInterface(name As String) As Type
            name = name.Trim()
            For Each t In GetType(Map).Assembly.GetTypes()
                If Not t.IsInterface OrElse Not t.IsPublic Then Continue For
                If String.Equals(t.FullName, name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase) Then Return t
                Dim g = t.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
                If g.Length > 0 AndAlso String.Equals("{" & DirectCast(g(0), System.Runtime.InteropServices.GuidAttribute).Value & "}", name, StringComparison.OrdinalIgnoreCase) Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>The feature layers of the map, in order.</summary>
        Public ReadOnly Property FeatureLayers As IList(Of FeatureLayer)
            Get
                Dim l As New List(Of FeatureLayer)
                For Each lyr In m_layers
                    Dim fl = TryCast(lyr, FeatureLayer)
                    If fl IsNot Nothing Then l.Add(fl)
                Next
                Return l
            End Get
        End Property

        ' ---- selection ----

        ''' <summary>Clears the feature selection of every layer and raises SelectionChanged.</summary>
        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each fl In FeatureLayers
                fl.ClearSilently()
            Next
            RaiseSelectionChanged()
        End Sub

        Public ReadOnly Property SelectionCount As Integer Implements IMap.SelectionCount
            Get
                Dim n As Integer = 0
                For Each fl In FeatureLayers
                    If fl.SelectionSet IsNot Nothing Then n += fl.SelectionSet.Count
                Next
                Return n
            End Get
        End Property

        Public Sub SelectFeature(layer As ILayer, feature As IFeature) Implements IMap.SelectFeature
            Dim fs = TryCast(layer, IFeatureSelection)
            If fs IsNot Nothing AndAlso feature IsNot Nothing Then fs.Add(feature)
        End Sub

        ''' <summary>The selected features of all layers.</summary>
        Public ReadOnly Property FeatureSelection As IEnumFeature Implements IMap.FeatureSelection
            Get
                Return New EnumFeature(SelectedFeatures(Nothing))
            End Get
        End Property

        Friend Function SelectedFeatures(onlyClass As IFeatureClass) As List(Of IFeature)
            Dim l As New List(Of IFeature)
            For Each fl In FeatureLayers
                If onlyClass IsNot Nothing AndAlso fl.FeatureClass IsNot onlyClass Then Continue For
                Dim ss = TryCast(fl.SelectionSet, SelectionSet)
                If ss Is Nothing OrElse ss.FeatureClass Is Nothing Then Continue For
                For Each oid In ss.OIDs
                    Dim f = ss.FeatureClass.FetchFeature(oid)
                    If f IsNot Nothing Then l.Add(f)
                Next
            Next
            Return l
        End Function

        ''' <summary>ISelectionEvents.SelectionChanged: tells the listeners the selection changed.</summary>
        Public Sub FireSelectionChanged() Implements ISelectionEvents.SelectionChanged
            RaiseSelectionChanged()
        End Sub

        ' ---- events for the host ----

        Public Sub RaiseAfterDraw(display As IDisplay, phase As esriViewDrawPhase)
            RaiseEvent AfterDraw(If(display, m_display), phase)
        End Sub

        Public Sub RaiseAfterDraw(phase As esriViewDrawPhase)
            RaiseEvent AfterDraw(m_display, phase)
        End Sub

        Public Sub RaiseSelectionChanged()
            RaiseEvent SelectionChanged()
        End Sub

        Public Sub RaiseContentsChanged()
            RaiseEvent ContentsChanged()
        End Sub

        ' ---- active view ----

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_display
            End Get
        End Property

        ''' <summary>The screen display as its class, for the host (transformation, recorded input, drawing record).</summary>
        Public ReadOnly Property Display As ScreenDisplay
            Get
                Return m_display
            End Get
        End Property

        ''' <summary>The visible extent (the display transformation's VisibleBounds).</summary>
        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return m_display.Transformation.VisibleBounds
            End Get
            Set(value As IEnvelope)
                m_display.Transformation.VisibleBounds = value
            End Set
        End Property

        ''' <summary>The envelope of all feature layers' data.</summary>
        Public ReadOnly Property FullExtent As IEnvelope Implements IActiveView.FullExtent
            Get
                Dim env As New NetTopologySuite.Geometries.Envelope()
                For Each fl In FeatureLayers
                    Dim fc = TryCast(fl.FeatureClass, FeatureClass)
                    If fc Is Nothing Then Continue For
                    Dim e = GeometryAccess.EnvelopeBounds(fc.Extent)
                    If Not e.IsNull Then env.ExpandToInclude(e)
                Next
                Return GeometryAccess.MakeEnvelope(env, m_spatialReference)
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public Property RefreshCount As Integer

        Public ReadOnly Property PartialRefreshes As IList(Of esriViewDrawPhase)
            Get
                Return m_partialRefreshes.AsReadOnly()
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            RefreshCount += 1
            Invalidate(esriViewDrawPhase.esriViewAll)
        End Sub

        Public Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope) Implements IActiveView.PartialRefresh
            m_partialRefreshes.Add(phase)
            If m_partialRefreshes.Count > 10000 Then m_partialRefreshes.RemoveRange(0, 5000)
            Invalidate(phase)
        End Sub

        ''' <summary>
        ''' Asks for the phases to be drawn after the caller returns, as ArcMap's view does: the host's map
        ''' window (the control whose handle is ScreenDisplay.hWnd) repaints and its Paint draws them; with no
        ''' such window the draw waits in this thread's message queue. A refresh asked for while AfterDraw
        ''' runs belongs to the draw under way, so a handler that refreshes there does not redraw for ever.
        ''' </summary>
        Private Sub Invalidate(phases As esriViewDrawPhase)
            If m_drawing Then Return
            Dim waiting As Boolean = m_phasesToDraw <> esriViewDrawPhase.esriViewNone
            m_phasesToDraw = m_phasesToDraw Or phases
            Dim window As System.Windows.Forms.Control = System.Windows.Forms.Control.FromHandle(New IntPtr(m_display.hWnd))
            If window IsNot Nothing Then
                If window IsNot m_window Then AddHandler window.Paint, Sub(s, e) Redraw()
                m_window = window
                window.Invalidate()
            ElseIf Not waiting Then
                If m_window Is Nothing Then m_window = New System.Windows.Forms.Control()
                If Not m_window.IsHandleCreated Then m_window.CreateControl()
                m_window.BeginInvoke(New Action(AddressOf Redraw))
            End If
        End Sub

        ''' <summary>Draws the phases asked for since the last draw: raises AfterDraw for each, in drawing order.</summary>
        Private Sub Redraw()
            Dim phases As esriViewDrawPhase = m_phasesToDraw
            m_phasesToDraw = esriViewDrawPhase.esriViewNone
            m_drawing = True
            Try
                Dim phase As esriViewDrawPhase = esriViewDrawPhase.esriViewBackground
                While phase <= esriViewDrawPhase.esriViewForeground
                    If (phases And phase) <> 0 Then RaiseEvent AfterDraw(m_display, phase)
                    phase = CType(phase * 2, esriViewDrawPhase)
                End While
            Finally
                m_drawing = False
            End Try
        End Sub

        ' ---- graphics container ----

        Public ReadOnly Property Elements As IList(Of IElement)
            Get
                Return m_elements.AsReadOnly()
            End Get
        End Property

        Public Sub AddElement(element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            If element Is Nothing Then Return
            m_elements.Add(element)
        End Sub

        Public Sub DeleteElement(element As IElement) Implements IGraphicsContainer.DeleteElement
            m_elements.Remove(element)
            m_selectedElements.Remove(element)
        End Sub

        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            m_elements.Clear()
            m_selectedElements.Clear()
        End Sub

        Public Sub UpdateElement(element As IElement) Implements IGraphicsContainer.UpdateElement
        End Sub

        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_elementPos = 0
        End Sub

        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If m_elementPos >= m_elements.Count Then Return Nothing
            m_elementPos += 1
            Return m_elements(m_elementPos - 1)
        End Function

        Public ReadOnly Property ElementSelectionCount As Integer Implements IGraphicsContainerSelect.ElementSelectionCount
            Get
                Return m_selectedElements.Count
            End Get
        End Property

        Public ReadOnly Property SelectedElement(index As Integer) As IElement Implements IGraphicsContainerSelect.SelectedElement
            Get
                Return m_selectedElements(index)
            End Get
        End Property

        Public Sub SelectElement(element As IElement) Implements IGraphicsContainerSelect.SelectElement
            If element IsNot Nothing AndAlso m_elements.Contains(element) AndAlso Not m_selectedElements.Contains(element) Then m_selectedElements.Add(element)
        End Sub

        Public Sub UnselectElement(element As IElement) Implements IGraphicsContainerSelect.UnselectElement
            m_selectedElements.Remove(element)
        End Sub

        Public Sub UnselectAllElements() Implements IGraphicsContainerSelect.UnselectAllElements
            m_selectedElements.Clear()
        End Sub

        Public Sub SelectAllElements() Implements IGraphicsContainerSelect.SelectAllElements
            m_selectedElements.Clear()
            m_selectedElements.AddRange(m_elements)
        End Sub

        Public Function ElementSelected(element As IElement) As Boolean Implements IGraphicsContainerSelect.ElementSelected
            Return m_selectedElements.Contains(element)
        End Function

        ' ---- IMapAdmin2 (recorded) ----

        ''' <summary>The FireChange* calls received, as "Version", "FeatureClass", "Table" entries.</summary>
        Public ReadOnly Property VersionEvents As IList(Of String)
            Get
                Return m_versionEvents.AsReadOnly()
            End Get
        End Property

        Public Sub FireChangeVersion(oldVersion As IVersion, newVersion As IVersion) Implements IMapAdmin2.FireChangeVersion
            m_versionEvents.Add("Version")
        End Sub

        Public Sub FireChangeFeatureClass(oldClass As IFeatureClass, newClass As IFeatureClass) Implements IMapAdmin2.FireChangeFeatureClass
            m_versionEvents.Add("FeatureClass")
        End Sub

        Public Sub FireChangeTable(oldTable As ITable, newTable As ITable) Implements IMapAdmin2.FireChangeTable
            m_versionEvents.Add("Table")
        End Sub
    End Class

    Public Class MapClass
        Inherits Map
    End Class

    ''' <summary>A layer showing a feature class, with its feature selection.</summary>
    Public Class FeatureLayer
        Implements IFeatureLayer, IGeoDataset, IFeatureSelection, IDisplayTable

        Private m_featureClass As IFeatureClass
        Private m_selection As ISelectionSet
        Friend m_map As Map

        Public Sub New()
        End Sub

        Public Sub New(featureClass As IFeatureClass, Optional name As String = Nothing)
            Me.FeatureClass = featureClass
            If name IsNot Nothing Then Me.Name = name
        End Sub

        Public Property Name As String = String.Empty Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable

        Public ReadOnly Property Valid As Boolean Implements ILayer.Valid
            Get
                Return m_featureClass IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return Extent
            End Get
        End Property

        ''' <summary>The feature class; setting it names the layer after the class when unnamed and empties the selection.</summary>
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_featureClass
            End Get
            Set(value As IFeatureClass)
                m_featureClass = value
                If String.IsNullOrEmpty(Name) AndAlso value IsNot Nothing Then Name = value.AliasName
                m_selection = Nothing
            End Set
        End Property

        Public ReadOnly Property Map As Map
            Get
                Return m_map
            End Get
        End Property

        Public Function Search(queryFilter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureLayer.Search
            If m_featureClass Is Nothing Then Return Nothing
            Return m_featureClass.Search(queryFilter, recycling)
        End Function

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Dim gd = TryCast(m_featureClass, IGeoDataset)
                If gd Is Nothing Then Return Nothing
                Return gd.SpatialReference
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim gd = TryCast(m_featureClass, IGeoDataset)
                If gd Is Nothing Then Return Nothing
                Return gd.Extent
            End Get
        End Property

        Public ReadOnly Property DisplayTable As ITable Implements IDisplayTable.DisplayTable
            Get
                Return TryCast(m_featureClass, ITable)
            End Get
        End Property

        ' ---- selection ----

        ''' <summary>The selection (an empty set of the layer's class when nothing was selected).</summary>
        Public Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                If m_selection Is Nothing Then m_selection = New SelectionSet(TryCast(m_featureClass, FeatureClass))
                Return m_selection
            End Get
            Set(value As ISelectionSet)
                m_selection = value
            End Set
        End Property

        Private ReadOnly Property OwnSet As SelectionSet
            Get
                Dim s = TryCast(SelectionSet, SelectionSet)
                If s Is Nothing Then
                    ' A foreign set: copy its ids into one of ours.
                    s = New SelectionSet(TryCast(m_featureClass, FeatureClass))
                    Dim ids = m_selection.IDs
                    Dim id = ids.Next()
                    While id <> -1
                        s.Add(id)
                        id = ids.Next()
                    End While
                    m_selection = s
                End If
                Return s
            End Get
        End Property

        ''' <summary>
        ''' Selects the features matching the filter (Nothing = all), combined with the current selection
        ''' by method; justOne keeps only the first match. Does not raise SelectionChanged by itself.
        ''' </summary>
        Public Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            Dim fc = TryCast(m_featureClass, FeatureClass)
            If fc Is Nothing Then Return
            Dim found = fc.MatchingIds(filter, Nothing)
            If justOne AndAlso found.Count > 1 Then found = found.GetRange(0, 1)
            Dim s = OwnSet
            Select Case method
                Case esriSelectionResultEnum.esriSelectionResultNew
                    s.Clear()
                    s.AddRange(found)
                Case esriSelectionResultEnum.esriSelectionResultAdd
                    s.AddRange(found)
                Case esriSelectionResultEnum.esriSelectionResultSubtract
                    For Each id In found
                        s.Remove(id)
                    Next
                Case esriSelectionResultEnum.esriSelectionResultAnd
                    Dim keep As New HashSet(Of Integer)(found)
                    For Each id In s.OIDs
                        If Not keep.Contains(id) Then s.Remove(id)
                    Next
                Case esriSelectionResultEnum.esriSelectionResultXOR
                    For Each id In found
                        If s.Contains(id) Then s.Remove(id) Else s.Add(id)
                    Next
            End Select
        End Sub

        Public Sub Clear() Implements IFeatureSelection.Clear
            ClearSilently()
        End Sub

        Friend Sub ClearSilently()
            If m_selection IsNot Nothing Then OwnSet.Clear()
        End Sub

        Public Sub Add(feature As IFeature) Implements IFeatureSelection.Add
            If feature Is Nothing Then Return
            OwnSet.Add(feature.OID)
        End Sub

        ''' <summary>Tells the map's listeners the selection changed.</summary>
        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged
            If m_map IsNot Nothing Then m_map.RaiseSelectionChanged()
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class FeatureLayerClass
        Inherits FeatureLayer
    End Class

End Namespace
