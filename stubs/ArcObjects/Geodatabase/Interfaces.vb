' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): the interfaces, enums and structs of
' the in-memory geodatabase, written for this project. It is not ESRI's code.
Option Strict Off

Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
        esriFieldTypeXML = 12
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelIndexIntersects = 3
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
        esriSpatialRelRelation = 9
    End Enum

    ''' <summary>A parent feature of a topology edge: its feature class and feature id.</summary>
    Public Structure esriTopologyParent
        Public m_pFC As IFeatureClass
        Public m_FID As Integer
        Public m_bIsSelected As Boolean
    End Structure

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property IsDirectory As Boolean
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenTable(name As String) As ITable
        Function OpenFeatureClass(name As String) As IFeatureClass
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(withUndoRedo As Boolean)
        Sub StopEditing(saveEdits As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub AbortEditOperation()
        Function IsBeingEdited() As Boolean
    End Interface

    Public Interface IVersion
        Sub RefreshVersion()
        ReadOnly Property VersionName As String
    End Interface

    Public Interface IVersionedWorkspace
        Function FindVersion(name As String) As IVersion
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ISpatialReference
        ReadOnly Property Extent As IEnvelope
    End Interface

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property AliasName As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Editable As Boolean
        ReadOnly Property IsNullable As Boolean
        ReadOnly Property DefaultValue As Object
        ReadOnly Property Length As Integer
        ReadOnly Property Precision As Integer
        ReadOnly Property Scale As Integer
        ReadOnly Property GeometryDef As IGeometryDef
        Function CheckValue(value As Object) As Boolean
    End Interface

    Public Interface IFieldEdit
        Inherits IField
        Shadows Property Name As String
        Shadows Property AliasName As String
        Shadows Property Type As esriFieldType
        Shadows Property Editable As Boolean
        Shadows Property IsNullable As Boolean
        Shadows Property DefaultValue As Object
        Shadows Property Length As Integer
        Shadows Property Precision As Integer
        Shadows Property Scale As Integer
        Shadows Property GeometryDef As IGeometryDef
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(index As Integer) As IField
        Function FindField(name As String) As Integer
        Function FindFieldByAliasName(name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        Sub AddField(field As IField)
        Sub DeleteField(field As IField)
    End Interface

    Public Interface IGeometryDef
        ReadOnly Property HasZ As Boolean
        ReadOnly Property HasM As Boolean
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        Inherits IGeometryDef
        Shadows Property HasZ As Boolean
        Shadows Property HasM As Boolean
        Shadows Property GeometryType As esriGeometryType
        Shadows Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(name As String) As Integer
        Sub AddField(field As IField)
        Sub DeleteField(field As IField)
        ReadOnly Property HasOID As Boolean
        ReadOnly Property OIDFieldName As String
    End Interface

    Public Interface IObjectClass
        Inherits IClass
        ReadOnly Property AliasName As String
        ReadOnly Property ObjectClassID As Integer
    End Interface

    Public Interface ITable
        Inherits IClass
        Function RowCount(queryFilter As IQueryFilter) As Integer
        Function GetRow(OID As Integer) As IRow
    End Interface

    Public Interface IRowBuffer
        Property Value(index As Integer) As Object
        ReadOnly Property Fields As IFields
    End Interface

    Public Interface IRow
        Inherits IRowBuffer
        ReadOnly Property OID As Integer
        ReadOnly Property HasOID As Boolean
        ReadOnly Property Table As ITable
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IObject
        Inherits IRow
        ReadOnly Property [Class] As IObjectClass
    End Interface

    Public Interface IFeatureBuffer
        Inherits IRowBuffer
        Property Shape As IGeometry
    End Interface

    Public Interface IFeature
        Inherits IObject
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
        ReadOnly Property Extent As IEnvelope
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
        ReadOnly Property Fields As IFields
        Function FindField(name As String) As Integer
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Sub UpdateFeature(obj As IFeature)
        Sub DeleteFeature()
        Function InsertFeature(buffer As IFeatureBuffer) As Object
        Sub Flush()
        ReadOnly Property Fields As IFields
        Function FindField(name As String) As Integer
    End Interface

    Public Interface IEnumFeature
        Function [Next]() As IFeature
        Sub Reset()
    End Interface

    Public Interface IEnumIDs
        Function [Next]() As Integer
        Sub Reset()
    End Interface

    Public Interface IQueryFilter
        Property WhereClause As String
        Property SubFields As String
        Property OutputSpatialReference(fieldName As String) As ISpatialReference
        Sub AddField(subField As String)
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
        Property SpatialRelDescription As String
        ''' <summary>The setter of the indexed OutputSpatialReference, written out as one caller does.</summary>
        Shadows Sub set_OutputSpatialReference(fieldName As String, outputSpatialReference As ISpatialReference)
    End Interface

    Public Interface IFeatureClass
        Inherits IObjectClass
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property FeatureClassID As Integer
        Function FeatureCount(queryFilter As IQueryFilter) As Integer
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        Function Update(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        Function Insert(useBuffering As Boolean) As IFeatureCursor
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function GetFeature(ID As Integer) As IFeature
        Function [Select](queryFilter As IQueryFilter, selType As esriSelectionType, selOption As esriSelectionOption, selectionContainer As IWorkspace) As ISelectionSet
    End Interface

    Public Enum esriSelectionType
        esriSelectionTypeIDSet = 1
        esriSelectionTypeSnapshot = 2
        esriSelectionTypeHybrid = 3
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 1
        esriSelectionOptionOnlyOne = 2
        esriSelectionOptionEmpty = 3
    End Enum

    Public Enum esriSetOperation
        esriSetUnion = 1
        esriSetIntersection = 2
        esriSetDifference = 3
        esriSetSymDifference = 4
    End Enum

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        ReadOnly Property IDs As IEnumIDs
        ReadOnly Property Target As ITable
        Sub Search(queryFilter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor)
        Sub Add(OID As Integer)
        Sub AddList(count As Integer, ByRef OIDList As Integer)
        Sub RemoveList(count As Integer, ByRef OIDList As Integer)
    End Interface

    Public Interface ISelectionSet2
        Inherits ISelectionSet
        Sub Update(queryFilter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor)
    End Interface

    ''' <summary>An area of the screen to redraw. Lives here as src/ writes it (Geodatabase.IInvalidArea).</summary>
    Public Interface IInvalidArea
        Property Display As ESRI.ArcGIS.Display.IDisplay
        Sub Add(obj As Object)
        Sub AddEnvelope(envelope As IEnvelope)
        Sub Invalidate(screenCache As Short)
    End Interface

    ' Topology graph (built by the editor's map topology).

    Public Interface IEnumTopologyParent
        ReadOnly Property Count As Integer
        Function [Next]() As esriTopologyParent
        Sub Reset()
    End Interface

    Public Interface ITopologyEdge
        ReadOnly Property Geometry As IGeometry
        ReadOnly Property Parents As IEnumTopologyParent
        ReadOnly Property LeftParents(bFollowEdgeDirection As Boolean) As IEnumTopologyParent
        ReadOnly Property RightParents(bFollowEdgeDirection As Boolean) As IEnumTopologyParent
    End Interface

    Public Interface IEnumTopologyEdge
        ReadOnly Property Count As Integer
        Function [Next]() As ITopologyEdge
        Sub Reset()
    End Interface

    Public Interface ITopologyGraph
        Sub Build(pEnvelope As IEnvelope, selectedOnly As Boolean)
        ReadOnly Property Edges As IEnumTopologyEdge
        ReadOnly Property BuildExtent As IEnvelope
    End Interface

    ' Versioning (VersionChanger.vb).

    Public Interface IEnumTableVersionChanges
        Sub [Next](ByRef oldTable As ITable, ByRef newTable As ITable)
        Sub Reset()
    End Interface

    Public Interface ICollectionTableVersionChanges
        Sub Add(oldTable As ITable, newTable As ITable)
        Sub RemoveAll()
    End Interface

End Namespace
