' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): fields of the in-memory geodatabase
' (a small working replacement), written for this project. It is not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>Geometry definition of a shape field.</summary>
    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit

        Public Sub New()
        End Sub

        Public Sub New(geometryType As esriGeometryType, hasZ As Boolean, hasM As Boolean, Optional spatialReference As ISpatialReference = Nothing)
            Me.GeometryType = geometryType
            Me.HasZ = hasZ
            Me.HasM = hasM
            Me.SpatialReference = spatialReference
        End Sub

        Public Property HasZ As Boolean Implements IGeometryDef.HasZ, IGeometryDefEdit.HasZ
        Public Property HasM As Boolean Implements IGeometryDef.HasM, IGeometryDefEdit.HasM
        Public Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType, IGeometryDefEdit.GeometryType
        Public Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference, IGeometryDefEdit.SpatialReference
    End Class

    Public Class GeometryDefClass
        Inherits GeometryDef
    End Class

    ''' <summary>A field: name, type and the checks values stored in it must pass.</summary>
    Public Class Field
        Implements IField, IFieldEdit

        Private m_name As String = String.Empty
        Private m_alias As String

        Public Sub New()
        End Sub

        Public Sub New(name As String, type As esriFieldType, Optional length As Integer = 0, Optional isNullable As Boolean = True, Optional defaultValue As Object = Nothing)
            m_name = name
            Me.Type = type
            Me.Length = If(length = 0 AndAlso type = esriFieldType.esriFieldTypeString, 255, length)
            Me.IsNullable = isNullable AndAlso type <> esriFieldType.esriFieldTypeOID
            Me.DefaultValue = defaultValue
            Me.Editable = (type <> esriFieldType.esriFieldTypeOID)
        End Sub

        Public Property Name As String Implements IField.Name, IFieldEdit.Name
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
            End Set
        End Property

        Public Property AliasName As String Implements IField.AliasName, IFieldEdit.AliasName
            Get
                Return If(String.IsNullOrEmpty(m_alias), m_name, m_alias)
            End Get
            Set(value As String)
                m_alias = value
            End Set
        End Property

        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
        Public Property Editable As Boolean = True Implements IField.Editable, IFieldEdit.Editable
        Public Property IsNullable As Boolean = True Implements IField.IsNullable, IFieldEdit.IsNullable
        Public Property DefaultValue As Object Implements IField.DefaultValue, IFieldEdit.DefaultValue
        Public Property Length As Integer Implements IField.Length, IFieldEdit.Length
        Public Property Precision As Integer Implements IField.Precision, IFieldEdit.Precision
        Public Property Scale As Integer Implements IField.Scale, IFieldEdit.Scale
        Public Property GeometryDef As IGeometryDef Implements IField.GeometryDef, IFieldEdit.GeometryDef

        ''' <summary>True when the value can be stored in this field (converted to its type).</summary>
        Public Function CheckValue(value As Object) As Boolean Implements IField.CheckValue
            Dim converted As Object = Nothing
            Return TryConvert(value, converted)
        End Function

        ''' <summary>Converts a value to the field's type; False when that is not possible.</summary>
        Friend Function TryConvert(value As Object, ByRef converted As Object) As Boolean
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                converted = DBNull.Value
                Return IsNullable
            End If
            Try
                Select Case Type
                    Case esriFieldType.esriFieldTypeSmallInteger
                        converted = CShort(value)
                    Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID
                        converted = CInt(value)
                    Case esriFieldType.esriFieldTypeSingle
                        converted = CSng(value)
                    Case esriFieldType.esriFieldTypeDouble
                        converted = CDbl(value)
                    Case esriFieldType.esriFieldTypeString, esriFieldType.esriFieldTypeGUID, esriFieldType.esriFieldTypeGlobalID, esriFieldType.esriFieldTypeXML
                        Dim s As String = CStr(value)
                        If Type = esriFieldType.esriFieldTypeString AndAlso Length > 0 AndAlso s.Length > Length Then Return False
                        converted = s
                    Case esriFieldType.esriFieldTypeDate
                        converted = CDate(value)
                    Case esriFieldType.esriFieldTypeGeometry
                        If Not TypeOf value Is IGeometry Then Return False
                        converted = value
                    Case Else
                        converted = value
                End Select
                Return True
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is FormatException
                Return False
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return m_name & " (" & Type.ToString() & ")"
        End Function
    End Class

    Public Class FieldClass
        Inherits Field
    End Class

    ''' <summary>An ordered set of fields; FindField is case-insensitive and gives -1 when absent.</summary>
    Public Class Fields
        Implements IFields, IFieldsEdit

        Private ReadOnly m_fields As New List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property

        Public ReadOnly Property Field(index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IFields.FindField
            If name Is Nothing Then Return -1
            name = name.Trim()
            For i As Integer = 0 To m_fields.Count - 1
                If String.Equals(m_fields(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            ' A qualified name (TABLE.FIELD) matches on its last part.
            Dim dot As Integer = name.LastIndexOf("."c)
            If dot >= 0 Then Return FindField(name.Substring(dot + 1))
            Return -1
        End Function

        Public Function FindFieldByAliasName(name As String) As Integer Implements IFields.FindFieldByAliasName
            For i As Integer = 0 To m_fields.Count - 1
                If String.Equals(m_fields(i).AliasName, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Sub AddField(field As IField) Implements IFieldsEdit.AddField
            If field Is Nothing Then Throw New ArgumentNullException(NameOf(field))
            If FindField(field.Name) >= 0 Then Throw New ArgumentException("A field named " & field.Name & " already exists.")
            m_fields.Add(field)
        End Sub

        Public Sub DeleteField(field As IField) Implements IFieldsEdit.DeleteField
            m_fields.Remove(field)
        End Sub
    End Class

    Public Class FieldsClass
        Inherits Fields
    End Class

End Namespace
