' Part of the stand-in for ArcObjects: a small working replacement written for this project, not ESRI's code.
' The envelope: an axis-parallel rectangle. A new envelope is empty (NaN bounds).

Imports ESRI.ArcGIS.esriSystem
Imports Pt = ESRI.ArcGIS.Geometry.Point

Namespace ESRI.ArcGIS.Geometry

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope, IArea, IRelationalOperator, IProximityOperator

        Friend m_xmin As Double = Double.NaN
        Friend m_ymin As Double = Double.NaN
        Friend m_xmax As Double = Double.NaN
        Friend m_ymax As Double = Double.NaN

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_xmin) OrElse Double.IsNaN(m_ymin) OrElse Double.IsNaN(m_xmax) OrElse Double.IsNaN(m_ymax)
            End Get
        End Property

        Public Property XMin As Double Implements IEnvelope.XMin
            Get
                Return m_xmin
            End Get
            Set(value As Double)
                m_xmin = value
            End Set
        End Property

        Public Property YMin As Double Implements IEnvelope.YMin
            Get
                Return m_ymin
            End Get
            Set(value As Double)
                m_ymin = value
            End Set
        End Property

        Public Property XMax As Double Implements IEnvelope.XMax
            Get
                Return m_xmax
            End Get
            Set(value As Double)
                m_xmax = value
            End Set
        End Property

        Public Property YMax As Double Implements IEnvelope.YMax
            Get
                Return m_ymax
            End Get
            Set(value As Double)
                m_ymax = value
            End Set
        End Property

        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                Return If(IsEmpty, 0.0, m_xmax - m_xmin)
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                Return If(IsEmpty, 0.0, m_ymax - m_ymin)
            End Get
        End Property

        Private Function Corner(x As Double, y As Double) As IPoint
            Dim p = OwnedCopy(New Pt(), Me)
            If Not IsEmpty Then p.m_x = x : p.m_y = y
            Return p
        End Function

        Public ReadOnly Property LowerLeft As IPoint Implements IEnvelope.LowerLeft
            Get
                Return Corner(m_xmin, m_ymin)
            End Get
        End Property

        Public ReadOnly Property LowerRight As IPoint Implements IEnvelope.LowerRight
            Get
                Return Corner(m_xmax, m_ymin)
            End Get
        End Property

        Public ReadOnly Property UpperLeft As IPoint Implements IEnvelope.UpperLeft
            Get
                Return Corner(m_xmin, m_ymax)
            End Get
        End Property

        Public ReadOnly Property UpperRight As IPoint Implements IEnvelope.UpperRight
            Get
                Return Corner(m_xmax, m_ymax)
            End Get
        End Property

        ''' <summary>Sets the bounds; they are put in order when given the wrong way round.</summary>
        Public Sub PutCoords(XMin As Double, YMin As Double, XMax As Double, YMax As Double) Implements IEnvelope.PutCoords
            m_xmin = Math.Min(XMin, XMax) : m_xmax = Math.Max(XMin, XMax)
            m_ymin = Math.Min(YMin, YMax) : m_ymax = Math.Max(YMin, YMax)
        End Sub

        ''' <summary>Grows each side by dx and dy, or scales width and height by them about the centre (asRatio).</summary>
        Public Sub Expand(dx As Double, dy As Double, asRatio As Boolean) Implements IEnvelope.Expand
            If IsEmpty Then Return
            If asRatio Then
                Dim cx = (m_xmin + m_xmax) / 2, cy = (m_ymin + m_ymax) / 2
                Dim hw = (m_xmax - m_xmin) / 2 * dx, hh = (m_ymax - m_ymin) / 2 * dy
                PutCoords(cx - hw, cy - hh, cx + hw, cy + hh)
            Else
                PutCoords(m_xmin - dx, m_ymin - dy, m_xmax + dx, m_ymax + dy)
            End If
        End Sub

        ''' <summary>Grows this envelope to take in inEnvelope.</summary>
        Public Sub Union(inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Return
            If IsEmpty Then
                PutCoords(inEnvelope.XMin, inEnvelope.YMin, inEnvelope.XMax, inEnvelope.YMax)
                Return
            End If
            m_xmin = Math.Min(m_xmin, inEnvelope.XMin) : m_ymin = Math.Min(m_ymin, inEnvelope.YMin)
            m_xmax = Math.Max(m_xmax, inEnvelope.XMax) : m_ymax = Math.Max(m_ymax, inEnvelope.YMax)
        End Sub

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return Width * Height
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return Corner((m_xmin + m_xmax) / 2, (m_ymin + m_ymax) / 2)
            End Get
        End Property

        Public Function Contains(other As IGeometry) As Boolean Implements IRelationalOperator.Contains
            Return TopoOps.Contains(Me, other)
        End Function

        Public Function Disjoint(other As IGeometry) As Boolean Implements IRelationalOperator.Disjoint
            Return TopoOps.Disjoint(Me, other)
        End Function

        Public Function ReturnDistance(other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return TopoOps.Distance(Me, other)
        End Function

        Public Function ReturnNearestPoint(p As IPoint, extension As esriSegmentExtension) As IPoint Implements IProximityOperator.ReturnNearestPoint
            If IsEmpty Then Return OwnedCopy(New Pt(), Me)
            Dim r = OwnedCopy(CopyPoint(p), Me)
            r.m_x = Math.Max(m_xmin, Math.Min(m_xmax, p.X))
            r.m_y = Math.Max(m_ymin, Math.Min(m_ymax, p.Y))
            Return r
        End Function

        Friend Overrides Sub ExtendBounds(b As Bounds)
            If IsEmpty Then Return
            b.Add(m_xmin, m_ymin)
            b.Add(m_xmax, m_ymax)
        End Sub

        Friend Overrides Sub VisitPoints(action As Action(Of Pt))
            Dim lo = NewXY(m_xmin, m_ymin), hi = NewXY(m_xmax, m_ymax)
            action(lo)
            action(hi)
            m_xmin = lo.m_x : m_ymin = lo.m_y : m_xmax = hi.m_x : m_ymax = hi.m_y
        End Sub

        Friend Overrides Sub CopyDataFrom(other As GeometryBase)
            Dim o = CType(other, Envelope)
            m_xmin = o.m_xmin : m_ymin = o.m_ymin : m_xmax = o.m_xmax : m_ymax = o.m_ymax
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "Envelope({0}, {1}, {2}, {3})", m_xmin, m_ymin, m_xmax, m_ymax)
        End Function
    End Class

    Public Class EnvelopeClass
        Inherits Envelope
    End Class

End Namespace
