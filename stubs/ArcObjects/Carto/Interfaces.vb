' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Carto): interfaces and enums of the map, layers,
' graphics and selection. Written for this project; not ESRI's code.
Option Strict Off

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Carto

    Public Enum esriViewDrawPhase
        esriViewNone = 0
        esriViewBackground = 1
        esriViewGeography = 2
        esriViewGeoSelection = 4
        esriViewGraphics = 8
        esriViewGraphicSelection = 16
        esriViewForeground = 32
        esriViewAll = 63
    End Enum

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
        esriSelectionResultAdd = 1
        esriSelectionResultSubtract = 2
        esriSelectionResultAnd = 3
        esriSelectionResultXOR = 4
    End Enum

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
        ReadOnly Property Valid As Boolean
        ReadOnly Property AreaOfInterest As IEnvelope
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Property Selectable As Boolean
        Function Search(queryFilter As IQueryFilter, recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IFeatureSelection
        Sub SelectFeatures(filter As IQueryFilter, method As esriSelectionResultEnum, justOne As Boolean)
        Property SelectionSet As ISelectionSet
        Sub Clear()
        Sub Add(feature As IFeature)
        Sub SelectionChanged()
    End Interface

    Public Interface IDisplayTable
        ReadOnly Property DisplayTable As ITable
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
        Sub Reset()
    End Interface

    Public Interface IMap
        Property Name As String
        Property SpatialReference As ISpatialReference
        Property MapScale As Double
        Property ReferenceScale As Double
        Sub AddLayer(layer As ILayer)
        Sub DeleteLayer(layer As ILayer)
        ReadOnly Property Layer(index As Integer) As ILayer
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer
        Sub ClearSelection()
        ReadOnly Property SelectionCount As Integer
        Sub SelectFeature(layer As ILayer, feature As IFeature)
        ReadOnly Property FeatureSelection As IEnumFeature
    End Interface

    Public Interface IActiveView
        ReadOnly Property ScreenDisplay As IScreenDisplay
        Property Extent As IEnvelope
        ReadOnly Property FullExtent As IEnvelope
        ReadOnly Property FocusMap As IMap
        Sub Refresh()
        Sub PartialRefresh(phase As esriViewDrawPhase, data As Object, envelope As IEnvelope)
    End Interface

    Public Delegate Sub IActiveViewEvents_AfterDrawEventHandler(Display As IDisplay, phase As esriViewDrawPhase)
    Public Delegate Sub IActiveViewEvents_SelectionChangedEventHandler()
    Public Delegate Sub IActiveViewEvents_ItemAddedEventHandler(Item As Object)
    Public Delegate Sub IActiveViewEvents_ItemDeletedEventHandler(Item As Object)
    Public Delegate Sub IActiveViewEvents_ContentsChangedEventHandler()

    Public Interface IActiveViewEvents_Event
        Event AfterDraw As IActiveViewEvents_AfterDrawEventHandler
        Event SelectionChanged As IActiveViewEvents_SelectionChangedEventHandler
        Event ItemAdded As IActiveViewEvents_ItemAddedEventHandler
        Event ItemDeleted As IActiveViewEvents_ItemDeletedEventHandler
        Event ContentsChanged As IActiveViewEvents_ContentsChangedEventHandler
    End Interface

    ''' <summary>Calling SelectionChanged tells the map's listeners that the selection changed.</summary>
    Public Interface ISelectionEvents
        Sub SelectionChanged()
    End Interface

    Public Interface IMapAdmin2
        Sub FireChangeVersion(oldVersion As IVersion, newVersion As IVersion)
        Sub FireChangeFeatureClass(oldClass As IFeatureClass, newClass As IFeatureClass)
        Sub FireChangeTable(oldTable As ITable, newTable As ITable)
    End Interface

    Public Interface IRelQueryTableManage
        Sub VersionChanged(oldWorkspace As IFeatureWorkspace, newWorkspace As IFeatureWorkspace, tableVersionChanges As ICollectionTableVersionChanges)
    End Interface

    ' ---- graphics ----

    Public Interface IElement
        Property Geometry As IGeometry
        Property Locked As Boolean
    End Interface

    Public Interface IElementProperties
        Property Name As String
        Property Type As String
        Property CustomProperty As Object
    End Interface

    Public Interface ILineElement
        Property Symbol As ILineSymbol
    End Interface

    Public Interface IMarkerElement
        Property Symbol As IMarkerSymbol
    End Interface

    Public Interface IFillShapeElement
        Property Symbol As IFillSymbol
    End Interface

    Public Interface IPolygonElement
    End Interface

    Public Interface ICircleElement
    End Interface

    Public Interface IEllipseElement
    End Interface

    Public Interface IRectangleElement
    End Interface

    Public Interface IGroupElement
        Sub AddElement(element As IElement)
        ReadOnly Property ElementCount As Integer
        ReadOnly Property Element(index As Integer) As IElement
    End Interface

    Public Interface IElementCollection
        Sub Add(element As IElement, Optional zorder As Integer = -1)
        ReadOnly Property Count As Integer
        Sub QueryItem(index As Integer, ByRef element As IElement, ByRef zorder As Integer)
        Sub Clear()
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(element As IElement, zorder As Integer)
        Sub DeleteElement(element As IElement)
        Sub DeleteAllElements()
        Sub UpdateElement(element As IElement)
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Interface IGraphicsContainerSelect
        ReadOnly Property ElementSelectionCount As Integer
        ReadOnly Property SelectedElement(index As Integer) As IElement
        Sub SelectElement(element As IElement)
        Sub UnselectElement(element As IElement)
        Sub UnselectAllElements()
        Sub SelectAllElements()
        Function ElementSelected(element As IElement) As Boolean
    End Interface

End Namespace
