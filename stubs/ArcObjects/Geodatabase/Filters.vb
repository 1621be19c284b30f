' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): query and spatial filters and selection
' sets of the in-memory geodatabase (a small working replacement), written for this project. It is
' not ESRI's code. Spatial tests are NetTopologySuite predicates on the converted geometries.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.Geometries.Prepared

Namespace ESRI.ArcGIS.Geodatabase

    Public Class QueryFilter
        Implements IQueryFilter

        Private m_whereClause As String = String.Empty
        Private m_subFields As String = "*"
        Private ReadOnly m_outputSR As New Dictionary(Of String, ISpatialReference)(StringComparer.OrdinalIgnoreCase)

        Public Property WhereClause As String Implements IQueryFilter.WhereClause
            Get
                Return m_whereClause
            End Get
            Set(value As String)
                m_whereClause = If(value, String.Empty)
            End Set
        End Property

        Public Property SubFields As String Implements IQueryFilter.SubFields
            Get
                Return m_subFields
            End Get
            Set(value As String)
                m_subFields = If(String.IsNullOrEmpty(value), "*", value)
            End Set
        End Property

        Public Sub AddField(subField As String) Implements IQueryFilter.AddField
            If m_subFields = "*" OrElse String.IsNullOrEmpty(m_subFields) Then
                m_subFields = subField
            Else
                m_subFields &= "," & subField
            End If
        End Sub

        ''' <summary>The spatial reference shapes of that field are to be output in (held; one coordinate system is used).</summary>
        Public Property OutputSpatialReference(fieldName As String) As ISpatialReference Implements IQueryFilter.OutputSpatialReference
            Get
                Dim sr As ISpatialReference = Nothing
                If fieldName IsNot Nothing AndAlso m_outputSR.TryGetValue(fieldName, sr) Then Return sr
                Return Nothing
            End Get
            Set(value As ISpatialReference)
                m_outputSR(If(fieldName, String.Empty)) = value
            End Set
        End Property
    End Class

    Public Class QueryFilterClass
        Inherits QueryFilter
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter

        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String = String.Empty Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel
        Public Property SpatialRelDescription As String = String.Empty Implements ISpatialFilter.SpatialRelDescription

        Public Shadows Sub set_OutputSpatialReference(fieldName As String, outputSpatialReference As ISpatialReference) Implements ISpatialFilter.set_OutputSpatialReference
            Me.OutputSpatialReference(fieldName) = outputSpatialReference
        End Sub
    End Class

    Public Class SpatialFilterClass
        Inherits SpatialFilter
    End Class

    ''' <summary>The test a filter makes on a stored row: its where clause and, for a spatial filter, the relation.</summary>
    Friend Class FilterTest
        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_where As WhereClause
        Private ReadOnly m_rel As esriSpatialRelEnum
        Private ReadOnly m_query As NetTopologySuite.Geometries.Geometry
        Private ReadOnly m_prepared As IPreparedGeometry
        Private ReadOnly m_pattern As String
        Private ReadOnly m_spatial As Boolean
        Private m_values As Object()

        Public Sub New(cls As FeatureClass, filter As IQueryFilter)
            m_class = cls
            If filter Is Nothing Then
                m_where = WhereClause.Parse(Nothing)
                Return
            End If
            m_where = WhereClause.Parse(filter.WhereClause)
            Dim sf = TryCast(filter, ISpatialFilter)
            If sf IsNot Nothing AndAlso sf.Geometry IsNot Nothing Then
                m_spatial = True
                m_rel = sf.SpatialRel
                m_pattern = sf.SpatialRelDescription
                m_query = GeometryAccess.ToNts(sf.Geometry)
                If m_query IsNot Nothing AndAlso Not m_query.IsEmpty Then m_prepared = PreparedGeometryFactory.Prepare(m_query)
            End If
        End Sub

        Public Function Matches(values As Object()) As Boolean
            If m_spatial Then
                If m_prepared Is Nothing Then Return False
                Dim g = TryCast(values(m_class.ShapeFieldIndex), IGeometry)
                If g Is Nothing Then Return False
                Dim n = GeometryAccess.ToNts(g)
                If n Is Nothing OrElse n.IsEmpty Then Return False
                If Not SpatialMatch(n) Then Return False
            End If
            m_values = values
            Return m_where.Matches(AddressOf GetValue)
        End Function

        Private Function GetValue(name As String) As Object
            Dim idx = m_class.FindField(name)
            If idx < 0 Then Throw New ArgumentException("Invalid where clause: no field named " & name)
            Return m_values(idx)
        End Function

        Private Function SpatialMatch(n As NetTopologySuite.Geometries.Geometry) As Boolean
            Select Case m_rel
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects, esriSpatialRelEnum.esriSpatialRelIndexIntersects
                    Return m_query.EnvelopeInternal.Intersects(n.EnvelopeInternal)
                Case esriSpatialRelEnum.esriSpatialRelTouches
                    Return m_prepared.Touches(n)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps
                    Return m_prepared.Overlaps(n)
                Case esriSpatialRelEnum.esriSpatialRelCrosses
                    Return m_prepared.Crosses(n)
                Case esriSpatialRelEnum.esriSpatialRelWithin
                    ' The query geometry lies within the feature.
                    Return m_prepared.Within(n)
                Case esriSpatialRelEnum.esriSpatialRelContains
                    ' The query geometry contains the feature.
                    Return m_prepared.Contains(n)
                Case esriSpatialRelEnum.esriSpatialRelRelation
                    If String.IsNullOrEmpty(m_pattern) Then Return m_prepared.Intersects(n)
                    Return m_query.Relate(n, m_pattern.Replace("RELATE(G1, G2, '", "").Replace("')", ""))
                Case Else
                    Return m_prepared.Intersects(n)
            End Select
        End Function
    End Class

    Public Class EnumIDs
        Implements IEnumIDs

        Private ReadOnly m_ids As List(Of Integer)
        Private m_pos As Integer

        Friend Sub New(ids As IEnumerable(Of Integer))
            m_ids = New List(Of Integer)(ids)
        End Sub

        ''' <summary>The next id, or -1 after the last.</summary>
        Public Function [Next]() As Integer Implements IEnumIDs.Next
            If m_pos >= m_ids.Count Then Return -1
            m_pos += 1
            Return m_ids(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumIDs.Reset
            m_pos = 0
        End Sub
    End Class

    ''' <summary>Features in a fixed order.</summary>
    Public Class EnumFeature
        Implements IEnumFeature

        Private ReadOnly m_items As List(Of IFeature)
        Private m_pos As Integer

        Public Sub New(items As IEnumerable(Of IFeature))
            m_items = New List(Of IFeature)(items)
        End Sub

        Public Function [Next]() As IFeature Implements IEnumFeature.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumFeature.Reset
            m_pos = 0
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property
    End Class

    ''' <summary>A set of selected OIDs of one feature class, in the order they were selected.</summary>
    Public Class SelectionSet
        Implements ISelectionSet2

        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_ids As New List(Of Integer)
        Private ReadOnly m_set As New HashSet(Of Integer)

        Public Sub New(cls As FeatureClass)
            m_class = cls
        End Sub

        Public ReadOnly Property FeatureClass As FeatureClass
            Get
                Return m_class
            End Get
        End Property

        ''' <summary>The selected OIDs that still exist in the class.</summary>
        Public ReadOnly Property OIDs As IList(Of Integer)
            Get
                Dim l As New List(Of Integer)
                For Each id In m_ids
                    If m_class Is Nothing OrElse m_class.ContainsOid(id) Then l.Add(id)
                Next
                Return l
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return OIDs.Count
            End Get
        End Property

        Public ReadOnly Property IDs As IEnumIDs Implements ISelectionSet.IDs
            Get
                Return New EnumIDs(OIDs)
            End Get
        End Property

        Public ReadOnly Property Target As ITable Implements ISelectionSet.Target
            Get
                Return m_class
            End Get
        End Property

        Public Sub Search(queryFilter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            cursor = New FeatureCursor(m_class, m_class.MatchingIds(queryFilter, OIDs), FeatureCursor.CursorMode.Search, queryFilter)
        End Sub

        Public Sub Update(queryFilter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet2.Update
            cursor = New FeatureCursor(m_class, m_class.MatchingIds(queryFilter, OIDs), FeatureCursor.CursorMode.Update, queryFilter)
        End Sub

        Public Sub Add(OID As Integer) Implements ISelectionSet.Add
            If m_set.Add(OID) Then m_ids.Add(OID)
        End Sub

        Public Sub AddList(count As Integer, ByRef OIDList As Integer) Implements ISelectionSet.AddList
            If count > 0 Then Add(OIDList)
        End Sub

        Public Sub RemoveList(count As Integer, ByRef OIDList As Integer) Implements ISelectionSet.RemoveList
            If count > 0 Then Remove(OIDList)
        End Sub

        Public Sub AddRange(ids As IEnumerable(Of Integer))
            For Each id In ids
                Add(id)
            Next
        End Sub

        Public Sub Remove(oid As Integer)
            If m_set.Remove(oid) Then m_ids.Remove(oid)
        End Sub

        Public Sub Clear()
            m_ids.Clear()
            m_set.Clear()
        End Sub

        Public Function Contains(oid As Integer) As Boolean
            Return m_set.Contains(oid)
        End Function
    End Class

End Namespace
