' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Carto): graphic and group elements, element collections and the
' invalid area, a plain stand-in for the ArcMap host (they hold what they are given). Written for this
' project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Carto

    Public MustInherit Class Element
        Implements IElement, IElementProperties

        Public Property Geometry As IGeometry Implements IElement.Geometry
        Public Property Locked As Boolean Implements IElement.Locked
        Public Property Name As String = String.Empty Implements IElementProperties.Name
        Public Property Type As String = String.Empty Implements IElementProperties.Type
        Public Property CustomProperty As Object Implements IElementProperties.CustomProperty

        Public Overrides Function ToString() As String
            Return Me.GetType().Name & If(String.IsNullOrEmpty(Name), "", " '" & Name & "'")
        End Function
    End Class

    Public Class LineElement
        Inherits Element
        Implements ILineElement

        Public Property Symbol As ILineSymbol Implements ILineElement.Symbol
    End Class

    Public Class LineElementClass
        Inherits LineElement
    End Class

    Public Class MarkerElement
        Inherits Element
        Implements IMarkerElement

        Public Property Symbol As IMarkerSymbol Implements IMarkerElement.Symbol
    End Class

    Public Class MarkerElementClass
        Inherits MarkerElement
    End Class

    Public MustInherit Class FillShapeElement
        Inherits Element
        Implements IFillShapeElement

        Public Property Symbol As IFillSymbol Implements IFillShapeElement.Symbol
    End Class

    Public Class PolygonElement
        Inherits FillShapeElement
        Implements IPolygonElement
    End Class

    Public Class PolygonElementClass
        Inherits PolygonElement
    End Class

    Public Class CircleElement
        Inherits FillShapeElement
        Implements ICircleElement
    End Class

    Public Class CircleElementClass
        Inherits CircleElement
    End Class

    Public Class EllipseElement
        Inherits FillShapeElement
        Implements IEllipseElement
    End Class

    Public Class EllipseElementClass
        Inherits EllipseElement
    End Class

    Public Class RectangleElement
        Inherits FillShapeElement
        Implements IRectangleElement
    End Class

    Public Class RectangleElementClass
        Inherits RectangleElement
    End Class

    ''' <summary>Graphics held as one: its geometry is the envelope around its elements.</summary>
    Public Class GroupElement
        Inherits Element
        Implements IGroupElement

        Private ReadOnly m_elements As New List(Of IElement)

        Public Sub AddElement(element As IElement) Implements IGroupElement.AddElement
            m_elements.Add(element)
            Dim env As IEnvelope = New Envelope()
            For Each e As IElement In m_elements
                If e.Geometry IsNot Nothing Then env.Union(e.Geometry.Envelope)
            Next
            Geometry = env
        End Sub

        Public ReadOnly Property ElementCount As Integer Implements IGroupElement.ElementCount
            Get
                Return m_elements.Count
            End Get
        End Property

        Public ReadOnly Property Element(index As Integer) As IElement Implements IGroupElement.Element
            Get
                Return m_elements(index)
            End Get
        End Property
    End Class

    Public Class GroupElementClass
        Inherits GroupElement
    End Class

    Public Class ElementCollection
        Implements IElementCollection

        Private ReadOnly m_items As New List(Of KeyValuePair(Of IElement, Integer))

        Public Sub Add(element As IElement, Optional zorder As Integer = -1) Implements IElementCollection.Add
            m_items.Add(New KeyValuePair(Of IElement, Integer)(element, zorder))
        End Sub

        Public ReadOnly Property Count As Integer Implements IElementCollection.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public Sub QueryItem(index As Integer, ByRef element As IElement, ByRef zorder As Integer) Implements IElementCollection.QueryItem
            element = m_items(index).Key
            zorder = m_items(index).Value
        End Sub

        Public Sub Clear() Implements IElementCollection.Clear
            m_items.Clear()
        End Sub
    End Class

    Public Class ElementCollectionClass
        Inherits ElementCollection
    End Class

    ''' <summary>
    ''' An area to redraw: Add collects geometries (or features/elements with a shape), Invalidate
    ''' tells the display to redraw their envelope and counts the call.
    ''' </summary>
    Public Class InvalidArea
        Implements IInvalidArea

        Private ReadOnly m_items As New List(Of Object)

        Public Property Display As IDisplay Implements IInvalidArea.Display
        Public Property InvalidateCount As Integer
        Public Property LastCache As Short

        Public ReadOnly Property Items As IList(Of Object)
            Get
                Return m_items.AsReadOnly()
            End Get
        End Property

        Public Sub Add(obj As Object) Implements IInvalidArea.Add
            If obj IsNot Nothing Then m_items.Add(obj)
        End Sub

        Public Sub AddEnvelope(envelope As IEnvelope) Implements IInvalidArea.AddEnvelope
            If envelope IsNot Nothing Then m_items.Add(envelope)
        End Sub

        ''' <summary>The envelope of everything added (Nothing when nothing with a shape was added).</summary>
        Public Function Envelope() As IEnvelope
            Dim env As New NetTopologySuite.Geometries.Envelope()
            Dim sr As ISpatialReference = Nothing
            For Each o In m_items
                Dim g As IGeometry = TryCast(o, IGeometry)
                If g Is Nothing AndAlso TypeOf o Is IFeature Then g = DirectCast(o, IFeature).Shape
                If g Is Nothing AndAlso TypeOf o Is IElement Then g = DirectCast(o, IElement).Geometry
                If g Is Nothing Then Continue For
                Dim n = GeometryAccess.ToNts(g)
                If n Is Nothing OrElse n.IsEmpty Then Continue For
                env.ExpandToInclude(n.EnvelopeInternal)
                If sr Is Nothing Then sr = g.SpatialReference
            Next
            If env.IsNull Then Return Nothing
            Return GeometryAccess.MakeEnvelope(env, sr)
        End Function

        Public Sub Invalidate(screenCache As Short) Implements IInvalidArea.Invalidate
            InvalidateCount += 1
            LastCache = screenCache
            Dim sd = TryCast(Display, IScreenDisplay)
            If sd IsNot Nothing Then sd.Invalidate(Envelope(), True, screenCache)
        End Sub
    End Class

    Public Class InvalidAreaClass
        Inherits InvalidArea
    End Class

End Namespace
