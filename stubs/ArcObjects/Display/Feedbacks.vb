' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Display): new-geometry feedbacks and rubber bands, a
' small working replacement. Feedbacks collect the points a tool hands them and Stop builds the
' geometry; rubber bands return the geometry of the gesture the host recorded on the screen display
' (ScreenDisplay.TrackedPoints). Written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Display

    ''' <summary>What all feedbacks share: the display, symbol, the points collected and the current mouse point.</summary>
    Public MustInherit Class FeedbackBase
        Implements IDisplayFeedback

        Protected ReadOnly m_points As New List(Of IPoint)
        Protected m_current As IPoint
        Protected m_started As Boolean

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display
        Public Property Symbol As ISymbol Implements IDisplayFeedback.Symbol
        Public Property RefreshCount As Integer

        ''' <summary>The points given by Start and AddPoint (copies).</summary>
        Public ReadOnly Property Points As IList(Of IPoint)
            Get
                Return m_points.AsReadOnly()
            End Get
        End Property

        ''' <summary>The last point given by MoveTo.</summary>
        Public ReadOnly Property CurrentPoint As IPoint
            Get
                Return m_current
            End Get
        End Property

        Public ReadOnly Property IsStarted As Boolean
            Get
                Return m_started
            End Get
        End Property

        Public Overridable Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            If point Is Nothing Then Return
            m_current = GeometryAccess.CopyPoint(point)
        End Sub

        Public Overridable Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
            RefreshCount += 1
        End Sub

        Public Overridable Sub Start(point As IPoint)
            m_points.Clear()
            m_current = Nothing
            m_started = True
            If point IsNot Nothing Then m_points.Add(GeometryAccess.CopyPoint(point))
        End Sub

        Public Overridable Sub AddPoint(point As IPoint)
            If point Is Nothing Then Return
            m_points.Add(GeometryAccess.CopyPoint(point))
        End Sub

        Protected Sub Finish()
            m_started = False
            m_points.Clear()
            m_current = Nothing
        End Sub
    End Class

    ''' <summary>Stop returns the polyline through the points from Start and AddPoint (Nothing with fewer than two).</summary>
    Public Class NewLineFeedback
        Inherits FeedbackBase
        Implements INewLineFeedback

        Public Overrides Sub Start(point As IPoint) Implements INewLineFeedback.Start
            MyBase.Start(point)
        End Sub

        Public Overrides Sub AddPoint(point As IPoint) Implements INewLineFeedback.AddPoint
            MyBase.AddPoint(point)
        End Sub

        Public Function [Stop]() As IPolyline Implements INewLineFeedback.Stop
            Dim pts As New List(Of IPoint)(m_points)
            Dim sr = If(Display IsNot Nothing, Display.DisplayTransformation.SpatialReference, Nothing)
            Finish()
            If pts.Count < 2 Then Return Nothing
            Return GeometryAccess.MakePolyline(pts, sr)
        End Function
    End Class

    Public Class NewLineFeedbackClass
        Inherits NewLineFeedback
    End Class

    ''' <summary>Stop returns the polygon through the points from Start and AddPoint (Nothing with fewer than three).</summary>
    Public Class NewPolygonFeedback
        Inherits FeedbackBase
        Implements INewPolygonFeedback

        Public Overrides Sub Start(point As IPoint) Implements INewPolygonFeedback.Start
            MyBase.Start(point)
        End Sub

        Public Overrides Sub AddPoint(point As IPoint) Implements INewPolygonFeedback.AddPoint
            MyBase.AddPoint(point)
        End Sub

        Public Function [Stop]() As IPolygon Implements INewPolygonFeedback.Stop
            Dim pts As New List(Of IPoint)(m_points)
            Dim sr = If(Display IsNot Nothing, Display.DisplayTransformation.SpatialReference, Nothing)
            Finish()
            If pts.Count < 3 Then Return Nothing
            Return GeometryAccess.MakePolygon(pts, sr)
        End Function
    End Class

    Public Class NewPolygonFeedbackClass
        Inherits NewPolygonFeedback
    End Class

    ''' <summary>Stop returns the full circle centred on the Start point through the last MoveTo point.</summary>
    Public Class NewCircleFeedback
        Inherits FeedbackBase
        Implements INewCircleFeedback

        Public Overrides Sub Start(point As IPoint) Implements INewCircleFeedback.Start
            MyBase.Start(point)
        End Sub

        Public Function [Stop]() As ICircularArc Implements INewCircleFeedback.Stop
            Dim center As IPoint = If(m_points.Count > 0, m_points(0), Nothing)
            Dim edge As IPoint = m_current
            Dim sr = If(Display IsNot Nothing, Display.DisplayTransformation.SpatialReference, Nothing)
            Finish()
            If center Is Nothing OrElse edge Is Nothing Then Return Nothing
            Dim cx, cy, ex, ey As Double
            GeometryAccess.PointXY(center, cx, cy)
            GeometryAccess.PointXY(edge, ex, ey)
            Dim r As Double = Math.Sqrt((ex - cx) * (ex - cx) + (ey - cy) * (ey - cy))
            If r = 0 Then Return Nothing
            Return GeometryAccess.MakeCircle(center, r, sr)
        End Function
    End Class

    Public Class NewCircleFeedbackClass
        Inherits NewCircleFeedback
    End Class

    ''' <summary>Stop returns a smooth curve through the points (cubic Bezier spans) as a polyline.</summary>
    Public Class NewBezierCurveFeedback
        Inherits FeedbackBase
        Implements INewBezierCurveFeedback

        Public Overrides Sub Start(point As IPoint) Implements INewBezierCurveFeedback.Start
            MyBase.Start(point)
        End Sub

        Public Overrides Sub AddPoint(point As IPoint) Implements INewBezierCurveFeedback.AddPoint
            MyBase.AddPoint(point)
        End Sub

        Public Function [Stop]() As IPolyline Implements INewBezierCurveFeedback.Stop
            Dim pts As New List(Of IPoint)(m_points)
            Dim sr = If(Display IsNot Nothing, Display.DisplayTransformation.SpatialReference, Nothing)
            Finish()
            If pts.Count < 2 Then Return Nothing
            Return GeometryAccess.MakeBezierPolyline(pts, sr)
        End Function
    End Class

    Public Class NewBezierCurveFeedbackClass
        Inherits NewBezierCurveFeedback
    End Class

    ''' <summary>Holds the geometries being moved; Start and MoveTo give the offset (DeltaX, DeltaY) and MovedGeometries.</summary>
    Public Class MoveGeometryFeedback
        Inherits FeedbackBase
        Implements IMoveGeometryFeedback

        Private ReadOnly m_geometries As New List(Of IGeometry)
        Private m_origin As IPoint

        Public Sub ClearGeometry() Implements IMoveGeometryFeedback.ClearGeometry
            m_geometries.Clear()
        End Sub

        Public Sub AddGeometry(geometry As IGeometry) Implements IMoveGeometryFeedback.AddGeometry
            If geometry IsNot Nothing Then m_geometries.Add(geometry)
        End Sub

        Public Overrides Sub Start(point As IPoint) Implements IMoveGeometryFeedback.Start
            MyBase.Start(point)
            m_origin = If(point Is Nothing, Nothing, GeometryAccess.CopyPoint(point))
        End Sub

        Public ReadOnly Property Geometries As IList(Of IGeometry)
            Get
                Return m_geometries.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property DeltaX As Double
            Get
                If m_origin Is Nothing OrElse m_current Is Nothing Then Return 0
                Dim ox, oy, cx, cy As Double
                GeometryAccess.PointXY(m_origin, ox, oy)
                GeometryAccess.PointXY(m_current, cx, cy)
                Return cx - ox
            End Get
        End Property

        Public ReadOnly Property DeltaY As Double
            Get
                If m_origin Is Nothing OrElse m_current Is Nothing Then Return 0
                Dim ox, oy, cx, cy As Double
                GeometryAccess.PointXY(m_origin, ox, oy)
                GeometryAccess.PointXY(m_current, cx, cy)
                Return cy - oy
            End Get
        End Property

        ''' <summary>Copies of the geometries moved by (DeltaX, DeltaY).</summary>
        Public Function MovedGeometries() As IList(Of IGeometry)
            Dim l As New List(Of IGeometry)
            For Each g In m_geometries
                l.Add(GeometryAccess.Translate(g, DeltaX, DeltaY))
            Next
            Return l
        End Function
    End Class

    Public Class MoveGeometryFeedbackClass
        Inherits MoveGeometryFeedback
    End Class

    ''' <summary>A set of feedbacks moved and refreshed together.</summary>
    Public Class GroupFeedback
        Implements IDisplayFeedback, ISet

        Private ReadOnly m_items As New List(Of Object)
        Private m_pos As Integer
        Private m_display As IScreenDisplay

        Public Property Display As IScreenDisplay Implements IDisplayFeedback.Display
            Get
                Return m_display
            End Get
            Set(value As IScreenDisplay)
                m_display = value
                For Each f In m_items
                    Dim df = TryCast(f, IDisplayFeedback)
                    If df IsNot Nothing Then df.Display = value
                Next
            End Set
        End Property

        Public Property Symbol As ISymbol Implements IDisplayFeedback.Symbol

        Public Sub MoveTo(point As IPoint) Implements IDisplayFeedback.MoveTo
            For Each f In m_items
                Dim df = TryCast(f, IDisplayFeedback)
                If df IsNot Nothing Then df.MoveTo(point)
            Next
        End Sub

        Public Sub Refresh(hDC As Integer) Implements IDisplayFeedback.Refresh
            For Each f In m_items
                Dim df = TryCast(f, IDisplayFeedback)
                If df IsNot Nothing Then df.Refresh(hDC)
            Next
        End Sub

        Public Sub Add(unk As Object) Implements ISet.Add
            If unk Is Nothing OrElse m_items.Contains(unk) Then Return
            m_items.Add(unk)
            Dim df = TryCast(unk, IDisplayFeedback)
            If df IsNot Nothing AndAlso m_display IsNot Nothing AndAlso df.Display Is Nothing Then df.Display = m_display
        End Sub

        Public Sub Remove(unk As Object) Implements ISet.Remove
            m_items.Remove(unk)
        End Sub

        Public Sub RemoveAll() Implements ISet.RemoveAll
            m_items.Clear()
            m_pos = 0
        End Sub

        Public Sub Reset() Implements ISet.Reset
            m_pos = 0
        End Sub

        Public Function [Next]() As Object Implements ISet.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public ReadOnly Property Count As Integer Implements ISet.Count
            Get
                Return m_items.Count
            End Get
        End Property
    End Class

    Public Class GroupFeedbackClass
        Inherits GroupFeedback
    End Class

    ' ---- rubber bands ----

    ''' <summary>Base of the rubber bands: reads the gesture recorded on the screen display.</summary>
    Public MustInherit Class RubberBandBase
        Implements IRubberBand

        Public Function TrackNew(screenDisplay As IScreenDisplay, symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim sd = TryCast(screenDisplay, ScreenDisplay)
            If sd Is Nothing Then Return Nothing
            Dim pts = sd.TakeTrackedMapPoints()
            If pts.Count = 0 Then Return Nothing
            Return Build(pts, sd.DisplayTransformation.SpatialReference)
        End Function

        ''' <summary>Changes nothing and answers False: there is no interactive edit of an existing shape.</summary>
        Public Function TrackExisting(screenDisplay As IScreenDisplay, symbol As ISymbol, geometry As IGeometry) As Boolean Implements IRubberBand.TrackExisting
            Return False
        End Function

        Protected MustOverride Function Build(points As List(Of IPoint), sr As ISpatialReference) As IGeometry
    End Class

    ''' <summary>The envelope spanned by the first and last recorded points.</summary>
    Public Class RubberEnvelope
        Inherits RubberBandBase

        Protected Overrides Function Build(points As List(Of IPoint), sr As ISpatialReference) As IGeometry
            Dim x1, y1, x2, y2 As Double
            GeometryAccess.PointXY(points(0), x1, y1)
            GeometryAccess.PointXY(points(points.Count - 1), x2, y2)
            Return GeometryAccess.MakeEnvelope(Math.Min(x1, x2), Math.Min(y1, y2), Math.Max(x1, x2), Math.Max(y1, y2), sr)
        End Function
    End Class

    Public Class RubberEnvelopeClass
        Inherits RubberEnvelope
    End Class

    ''' <summary>A polyline through the recorded points (Nothing with fewer than two).</summary>
    Public Class RubberLine
        Inherits RubberBandBase

        Protected Overrides Function Build(points As List(Of IPoint), sr As ISpatialReference) As IGeometry
            If points.Count < 2 Then Return Nothing
            Return GeometryAccess.MakePolyline(points, sr)
        End Function
    End Class

    Public Class RubberLineClass
        Inherits RubberLine
    End Class

    ''' <summary>A polygon through the recorded points (Nothing with fewer than three).</summary>
    Public Class RubberPolygon
        Inherits RubberBandBase

        Protected Overrides Function Build(points As List(Of IPoint), sr As ISpatialReference) As IGeometry
            If points.Count < 3 Then Return Nothing
            Return GeometryAccess.MakePolygon(points, sr)
        End Function
    End Class

    Public Class RubberPolygonClass
        Inherits RubberPolygon
    End Class

    ''' <summary>A full circle: centre at the first recorded point, through the last (Nothing with a zero radius).</summary>
    Public Class RubberCircle
        Inherits RubberBandBase

        Protected Overrides Function Build(points As List(Of IPoint), sr As ISpatialReference) As IGeometry
            If points.Count < 2 Then Return Nothing
            Dim cx, cy, ex, ey As Double
            GeometryAccess.PointXY(points(0), cx, cy)
            GeometryAccess.PointXY(points(points.Count - 1), ex, ey)
            Dim r As Double = Math.Sqrt((ex - cx) * (ex - cx) + (ey - cy) * (ey - cy))
            If r = 0 Then Return Nothing
            Return GeometryAccess.MakeCircle(points(0), r, sr)
        End Function
    End Class

    Public Class RubberCircleClass
        Inherits RubberCircle
    End Class

End Namespace
