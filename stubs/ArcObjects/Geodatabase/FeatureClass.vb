' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): feature classes and features of the
' in-memory geodatabase (a small working replacement), written for this project. It is not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' An in-memory feature class. Rows are kept as value arrays by OID; features handed out are
    ''' copies (with cloned shapes) that write back on Store.
    ''' </summary>
    Public Class FeatureClass
        Implements IFeatureClass, ITable, IDataset, IGeoDataset

        Private Shared s_nextClassId As Integer = 1

        Private ReadOnly m_workspace As Workspace
        Private ReadOnly m_fields As New Fields()
        Private m_rows As New SortedDictionary(Of Integer, Object())
        Private m_nextOid As Integer = 1
        Private m_alias As String
        Private ReadOnly m_classId As Integer

        Friend Class Snapshot
            Public Rows As SortedDictionary(Of Integer, Object())
            Public NextOid As Integer
        End Class

        Friend Sub New(workspace As Workspace, name As String, shapeType As esriGeometryType, hasZ As Boolean, hasM As Boolean,
                       spatialReference As ISpatialReference, extraFields As IEnumerable(Of IField))
            m_workspace = workspace
            Me.Name = name
            Me.ShapeType = shapeType
            Me.SpatialReference = spatialReference
            m_classId = s_nextClassId
            s_nextClassId += 1
            m_fields.AddField(New Field("OBJECTID", esriFieldType.esriFieldTypeOID, 0, False))
            Dim shapeField As New Field("SHAPE", esriFieldType.esriFieldTypeGeometry)
            shapeField.GeometryDef = New GeometryDef(shapeType, hasZ, hasM, spatialReference)
            m_fields.AddField(shapeField)
            If extraFields IsNot Nothing Then
                For Each f In extraFields
                    If f IsNot Nothing Then m_fields.AddField(f)
                Next
            End If
        End Sub

        ' ---- IDataset / IGeoDataset ----

        Public ReadOnly Property Name As String Implements IDataset.Name

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_workspace
            End Get
        End Property

        Public Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference

        ''' <summary>The envelope of all shapes (an empty envelope when there are none).</summary>
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim env As New NetTopologySuite.Geometries.Envelope()
                Dim si As Integer = ShapeFieldIndex
                For Each values In m_rows.Values
                    Dim g = TryCast(values(si), IGeometry)
                    If g Is Nothing Then Continue For
                    Dim n = GeometryAccess.ToNts(g)
                    If n IsNot Nothing AndAlso Not n.IsEmpty Then env.ExpandToInclude(n.EnvelopeInternal)
                Next
                Return GeometryAccess.MakeEnvelope(env, SpatialReference)
            End Get
        End Property

        ' ---- IClass / IObjectClass ----

        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IClass.FindField
            Return m_fields.FindField(name)
        End Function

        ''' <summary>Adds a field; existing rows get its default value.</summary>
        Public Sub AddField(field As IField) Implements IClass.AddField
            m_fields.AddField(field)
            Dim dv As Object = DefaultOf(field)
            Dim keys As New List(Of Integer)(m_rows.Keys)
            For Each k In keys
                Dim old = m_rows(k)
                Dim arr(old.Length) As Object
                Array.Copy(old, arr, old.Length)
                arr(old.Length) = dv
                m_rows(k) = arr
            Next
        End Sub

        Public Sub DeleteField(field As IField) Implements IClass.DeleteField
            Dim idx As Integer = m_fields.FindField(field.Name)
            If idx < 2 Then Throw New ArgumentException("This field cannot be deleted.")
            m_fields.DeleteField(m_fields.Field(idx))
            Dim keys As New List(Of Integer)(m_rows.Keys)
            For Each k In keys
                Dim l As New List(Of Object)(m_rows(k))
                l.RemoveAt(idx)
                m_rows(k) = l.ToArray()
            Next
        End Sub

        Public ReadOnly Property HasOID As Boolean Implements IClass.HasOID
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property OIDFieldName As String Implements IClass.OIDFieldName
            Get
                Return m_fields.Field(0).Name
            End Get
        End Property

        Public Property AliasName As String Implements IObjectClass.AliasName
            Get
                Return If(String.IsNullOrEmpty(m_alias), Name, m_alias)
            End Get
            Set(value As String)
                m_alias = value
            End Set
        End Property

        Public ReadOnly Property ObjectClassID As Integer Implements IObjectClass.ObjectClassID
            Get
                Return m_classId
            End Get
        End Property

        Public ReadOnly Property FeatureClassID As Integer Implements IFeatureClass.FeatureClassID
            Get
                Return m_classId
            End Get
        End Property

        ' ---- IFeatureClass ----

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return m_fields.Field(1).Name
            End Get
        End Property

        Friend ReadOnly Property ShapeFieldIndex As Integer
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property HasZ As Boolean
            Get
                Return m_fields.Field(1).GeometryDef.HasZ
            End Get
        End Property

        Public ReadOnly Property HasM As Boolean
            Get
                Return m_fields.Field(1).GeometryDef.HasM
            End Get
        End Property

        ''' <summary>Number of features matching the filter; Nothing counts all.</summary>
        Public Function FeatureCount(queryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            If queryFilter Is Nothing Then Return m_rows.Count
            Return MatchingIds(queryFilter, Nothing).Count
        End Function

        Public Function RowCount(queryFilter As IQueryFilter) As Integer Implements ITable.RowCount
            Return FeatureCount(queryFilter)
        End Function

        Public Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New FeatureCursor(Me, MatchingIds(filter, Nothing), FeatureCursor.CursorMode.Search, filter)
        End Function

        Public Function Update(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Update
            Return New FeatureCursor(Me, MatchingIds(filter, Nothing), FeatureCursor.CursorMode.Update, filter)
        End Function

        Public Function Insert(useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return New FeatureCursor(Me, New List(Of Integer)(), FeatureCursor.CursorMode.Insert, Nothing)
        End Function

        ''' <summary>Creates a feature with a new OID and default values; it is in the class at once.</summary>
        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim oid As Integer = m_nextOid
            m_nextOid += 1
            Dim values = DefaultRow(oid)
            m_rows(oid) = values
            Return New Feature(Me, oid, CopyRow(values, True), True)
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return New FeatureBuffer(Me, DefaultRow(-1))
        End Function

        ''' <summary>The feature with this OID; throws when there is none, as ArcObjects does.</summary>
        Public Function GetFeature(ID As Integer) As IFeature Implements IFeatureClass.GetFeature
            Dim f = FetchFeature(ID)
            If f Is Nothing Then Throw New System.Runtime.InteropServices.COMException("A feature with OID " & ID & " was not found.")
            Return f
        End Function

        Public Function GetRow(OID As Integer) As IRow Implements ITable.GetRow
            Return GetFeature(OID)
        End Function

        Public Function [Select](queryFilter As IQueryFilter, selType As esriSelectionType, selOption As esriSelectionOption, selectionContainer As IWorkspace) As ISelectionSet Implements IFeatureClass.Select
            Dim s As New SelectionSet(Me)
            If selOption = esriSelectionOption.esriSelectionOptionEmpty Then Return s
            Dim ids = MatchingIds(queryFilter, Nothing)
            If selOption = esriSelectionOption.esriSelectionOptionOnlyOne AndAlso ids.Count > 1 Then ids = ids.GetRange(0, 1)
            s.AddRange(ids)
            Return s
        End Function

        ' ---- host helpers ----

        ''' <summary>Adds a feature with a shape and values given by field name; returns its OID.</summary>
        Public Function AddFeature(shape As IGeometry, ParamArray nameValuePairs As Object()) As Integer
            Dim f = CreateFeature()
            f.Shape = shape
            For i As Integer = 0 To nameValuePairs.Length - 2 Step 2
                Dim idx = FindField(CStr(nameValuePairs(i)))
                If idx < 0 Then Throw New ArgumentException("No field named " & CStr(nameValuePairs(i)))
                f.Value(idx) = nameValuePairs(i + 1)
            Next
            f.Store()
            Return f.OID
        End Function

        ''' <summary>The OIDs of all features, in order.</summary>
        Public ReadOnly Property OIDs As IList(Of Integer)
            Get
                Return New List(Of Integer)(m_rows.Keys)
            End Get
        End Property

        ' ---- internals ----

        Friend Function ContainsOid(oid As Integer) As Boolean
            Return m_rows.ContainsKey(oid)
        End Function

        ''' <summary>The ids of the rows that pass the filter, in OID order (restricted to candidates when given).</summary>
        Friend Function MatchingIds(filter As IQueryFilter, candidates As IEnumerable(Of Integer)) As List(Of Integer)
            Dim result As New List(Of Integer)
            Dim test = New FilterTest(Me, filter)
            Dim source As IEnumerable(Of Integer) = If(candidates, CType(m_rows.Keys, IEnumerable(Of Integer)))
            For Each oid In source
                Dim values As Object() = Nothing
                If Not m_rows.TryGetValue(oid, values) Then Continue For
                If test.Matches(values) Then result.Add(oid)
            Next
            Return result
        End Function

        Friend Function FetchFeature(oid As Integer) As Feature
            Dim values As Object() = Nothing
            If Not m_rows.TryGetValue(oid, values) Then Return Nothing
            Return New Feature(Me, oid, CopyRow(values, True), False)
        End Function

        Friend Function StoredValues(oid As Integer) As Object()
            Dim values As Object() = Nothing
            m_rows.TryGetValue(oid, values)
            Return values
        End Function

        Friend Sub StoreRow(f As Feature)
            If f.m_deleted Then Throw New System.Runtime.InteropServices.COMException("The feature has been deleted.")
            Dim isNew As Boolean = f.m_isNew OrElse Not m_rows.ContainsKey(f.OID)
            m_rows(f.OID) = StoredRow(f.m_values)
            f.m_isNew = False
            m_workspace.OnRowStored(f, isNew)
        End Sub

        Friend Function InsertBuffer(buffer As FeatureBuffer) As Integer
            Dim oid As Integer = m_nextOid
            m_nextOid += 1
            Dim values = StoredRow(buffer.m_values)
            values(0) = oid
            m_rows(oid) = values
            m_workspace.OnRowStored(New Feature(Me, oid, CopyRow(values, True), False), True)
            Return oid
        End Function

        ''' <summary>A copy of the row to store: its shape carries the class's spatial reference, as a geodatabase's does.</summary>
        Private Function StoredRow(values As Object()) As Object()
            Dim stored = CopyRow(values, True)
            Dim g = TryCast(stored(ShapeFieldIndex), IGeometry)
            If g IsNot Nothing AndAlso SpatialReference IsNot Nothing Then g.SpatialReference = SpatialReference
            Return stored
        End Function

        Friend Sub DeleteRow(f As Feature)
            If m_rows.Remove(f.OID) Then
                f.m_deleted = True
                m_workspace.OnRowDeleted(f)
            End If
        End Sub

        Private Function DefaultRow(oid As Integer) As Object()
            Dim values(m_fields.FieldCount - 1) As Object
            For i As Integer = 0 To values.Length - 1
                values(i) = DefaultOf(m_fields.Field(i))
            Next
            values(0) = oid
            values(1) = Nothing
            Return values
        End Function

        Private Shared Function DefaultOf(field As IField) As Object
            If field.Type = esriFieldType.esriFieldTypeGeometry Then Return Nothing
            Dim dv = field.DefaultValue
            If dv Is Nothing OrElse TypeOf dv Is DBNull Then Return DBNull.Value
            Dim converted As Object = Nothing
            Dim f = TryCast(field, Field)
            If f IsNot Nothing AndAlso f.TryConvert(dv, converted) Then Return converted
            Return dv
        End Function

        ''' <summary>Copies a value array; shapes are cloned so stored rows never share a geometry object.</summary>
        Friend Shared Function CopyRow(values As Object(), cloneShapes As Boolean) As Object()
            Dim c(values.Length - 1) As Object
            For i As Integer = 0 To values.Length - 1
                Dim g = TryCast(values(i), IGeometry)
                If g IsNot Nothing AndAlso cloneShapes Then
                    c(i) = GeometryAccess.CloneGeometry(g)
                Else
                    c(i) = values(i)
                End If
            Next
            Return c
        End Function

        ''' <summary>Converts a value for field index i, as storing it would; throws when it does not fit.</summary>
        Friend Function ConvertValue(index As Integer, value As Object) As Object
            Dim f = TryCast(m_fields.Field(index), Field)
            If f Is Nothing Then Return value
            If f.Type = esriFieldType.esriFieldTypeGeometry Then
                If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
                Return value
            End If
            Dim converted As Object = Nothing
            If f.TryConvert(value, converted) Then Return converted
            Throw New System.Runtime.InteropServices.COMException("The value does not fit field " & f.Name & ".")
        End Function

        Friend Function TakeSnapshot() As Snapshot
            Dim rows As New SortedDictionary(Of Integer, Object())
            For Each kv In m_rows
                rows(kv.Key) = CopyRow(kv.Value, False)
            Next
            Return New Snapshot With {.Rows = rows, .NextOid = m_nextOid}
        End Function

        Friend Sub RestoreSnapshot(s As Snapshot)
            m_rows = New SortedDictionary(Of Integer, Object())
            For Each kv In s.Rows
                m_rows(kv.Key) = CopyRow(kv.Value, False)
            Next
            ' OIDs are not reused after a rollback.
        End Sub

        ''' <summary>A copy of this class (fields and rows) in another workspace: used for versions.</summary>
        Friend Function CopyTo(ws As Workspace) As FeatureClass
            Dim extra As New List(Of IField)
            For i As Integer = 2 To m_fields.FieldCount - 1
                extra.Add(m_fields.Field(i))
            Next
            Dim fc As New FeatureClass(ws, Name, ShapeType, HasZ, HasM, SpatialReference, extra)
            fc.m_alias = m_alias
            For Each kv In m_rows
                fc.m_rows(kv.Key) = CopyRow(kv.Value, True)
            Next
            fc.m_nextOid = m_nextOid
            Return fc
        End Function

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>A feature: a copy of a row that writes back to its class on Store.</summary>
    Public Class Feature
        Implements IFeature

        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_oid As Integer
        Friend m_values As Object()
        Friend m_isNew As Boolean
        Friend m_deleted As Boolean

        Friend Sub New(cls As FeatureClass, oid As Integer, values As Object(), isNew As Boolean)
            m_class = cls
            m_oid = oid
            m_values = values
            m_isNew = isNew
        End Sub

        Public Property Value(index As Integer) As Object Implements IRowBuffer.Value
            Get
                If index = 0 Then Return m_oid
                Dim v = m_values(index)
                If v Is Nothing AndAlso index <> m_class.ShapeFieldIndex Then Return DBNull.Value
                Return v
            End Get
            Set(value As Object)
                If index = 0 Then Throw New System.Runtime.InteropServices.COMException("The OBJECTID field is not editable.")
                m_values(index) = m_class.ConvertValue(index, value)
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return m_class.Fields
            End Get
        End Property

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return m_oid
            End Get
        End Property

        Public ReadOnly Property HasOID As Boolean Implements IRow.HasOID
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Table As ITable Implements IRow.Table
            Get
                Return m_class
            End Get
        End Property

        Public ReadOnly Property [Class] As IObjectClass Implements IObject.Class
            Get
                Return m_class
            End Get
        End Property

        Public ReadOnly Property FeatureClass As FeatureClass
            Get
                Return m_class
            End Get
        End Property

        Public Property Shape As IGeometry Implements IFeature.Shape
            Get
                Return TryCast(m_values(m_class.ShapeFieldIndex), IGeometry)
            End Get
            Set(value As IGeometry)
                m_values(m_class.ShapeFieldIndex) = value
            End Set
        End Property

        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Dim g = Shape
                If g Is Nothing Then Return Nothing
                Return GeometryAccess.CloneGeometry(g)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IFeature.Extent
            Get
                Dim g = Shape
                If g Is Nothing Then Return GeometryAccess.MakeEnvelope(New NetTopologySuite.Geometries.Envelope(), m_class.SpatialReference)
                Return g.Envelope
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            m_class.StoreRow(Me)
        End Sub

        Public Sub Delete() Implements IRow.Delete
            m_class.DeleteRow(Me)
        End Sub

        Public Overrides Function ToString() As String
            Return m_class.Name & ":" & m_oid
        End Function
    End Class

    ''' <summary>Values for a feature to insert through an insert cursor.</summary>
    Public Class FeatureBuffer
        Implements IFeatureBuffer

        Private ReadOnly m_class As FeatureClass
        Friend m_values As Object()

        Friend Sub New(cls As FeatureClass, values As Object())
            m_class = cls
            m_values = values
        End Sub

        Public Property Value(index As Integer) As Object Implements IRowBuffer.Value
            Get
                Dim v = m_values(index)
                If v Is Nothing AndAlso index <> m_class.ShapeFieldIndex Then Return DBNull.Value
                Return v
            End Get
            Set(value As Object)
                If index = 0 Then Throw New System.Runtime.InteropServices.COMException("The OBJECTID field is not editable.")
                m_values(index) = m_class.ConvertValue(index, value)
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return m_class.Fields
            End Get
        End Property

        Public Property Shape As IGeometry Implements IFeatureBuffer.Shape
            Get
                Return TryCast(m_values(m_class.ShapeFieldIndex), IGeometry)
            End Get
            Set(value As IGeometry)
                m_values(m_class.ShapeFieldIndex) = value
            End Set
        End Property
    End Class

    ''' <summary>A cursor over a snapshot of matching OIDs (search/update), or an insert cursor.</summary>
    Public Class FeatureCursor
        Implements IFeatureCursor, ICursor

        Friend Enum CursorMode
            Search
            Update
            Insert
        End Enum

        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_ids As List(Of Integer)
        Private ReadOnly m_mode As CursorMode
        Private m_pos As Integer
        Private m_current As Feature

        Friend Sub New(cls As FeatureClass, ids As List(Of Integer), mode As CursorMode, filter As IQueryFilter)
            m_class = cls
            m_ids = ids
            m_mode = mode
        End Sub

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            While m_pos < m_ids.Count
                Dim oid = m_ids(m_pos)
                m_pos += 1
                Dim f = m_class.FetchFeature(oid)
                If f IsNot Nothing Then
                    m_current = f
                    Return f
                End If
            End While
            m_current = Nothing
            Return Nothing
        End Function

        Public Function NextRow() As IRow Implements ICursor.NextRow
            Return NextFeature()
        End Function

        Public Sub UpdateFeature(obj As IFeature) Implements IFeatureCursor.UpdateFeature
            If m_mode <> CursorMode.Update Then Throw New System.Runtime.InteropServices.COMException("UpdateFeature needs an update cursor.")
            Dim f = TryCast(obj, Feature)
            If f Is Nothing Then Throw New ArgumentException("Not a feature of this class.")
            f.Store()
        End Sub

        Public Sub DeleteFeature() Implements IFeatureCursor.DeleteFeature
            If m_mode <> CursorMode.Update Then Throw New System.Runtime.InteropServices.COMException("DeleteFeature needs an update cursor.")
            If m_current Is Nothing Then Throw New System.Runtime.InteropServices.COMException("There is no current feature.")
            m_current.Delete()
        End Sub

        Public Function InsertFeature(buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            If m_mode <> CursorMode.Insert Then Throw New System.Runtime.InteropServices.COMException("InsertFeature needs an insert cursor.")
            Dim b = TryCast(buffer, FeatureBuffer)
            If b Is Nothing Then Throw New ArgumentException("Not a feature buffer of this class.")
            Return m_class.InsertBuffer(b)
        End Function

        Public Sub Flush() Implements IFeatureCursor.Flush
        End Sub

        Public ReadOnly Property Fields As IFields Implements IFeatureCursor.Fields, ICursor.Fields
            Get
                Return m_class.Fields
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IFeatureCursor.FindField, ICursor.FindField
            Return m_class.FindField(name)
        End Function
    End Class

End Namespace
