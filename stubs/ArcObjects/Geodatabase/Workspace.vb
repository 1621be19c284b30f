' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): the in-memory geodatabase (a small
' working replacement): workspaces, feature classes, features, cursors, filters and selection sets.
' Written for this project. It is not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' An in-memory workspace. The host builds data with CreateFeatureClass; tools open it through
    ''' IFeatureWorkspace. StartEditing/StopEditing(False) and edit operations with
    ''' AbortEditOperation roll the feature classes back to their state at the start.
    ''' </summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspaceEdit, IVersionedWorkspace, IVersion

        Private ReadOnly m_classes As New List(Of FeatureClass)
        Private ReadOnly m_versions As New Dictionary(Of String, Workspace)(StringComparer.OrdinalIgnoreCase)
        Private m_editing As Boolean
        Private m_sessionSnapshot As Dictionary(Of FeatureClass, FeatureClass.Snapshot)
        Private ReadOnly m_operationSnapshots As New Stack(Of Dictionary(Of FeatureClass, FeatureClass.Snapshot))

        ''' <summary>Raised when a feature is stored (isNew: first store after CreateFeature / insert).</summary>
        Public Event RowStored(row As IObject, isNew As Boolean)
        ''' <summary>Raised when a feature is deleted.</summary>
        Public Event RowDeleted(row As IObject)

        Public Sub New(Optional pathName As String = "memory", Optional versionName As String = "SDE.DEFAULT")
            Me.PathName = pathName
            m_versionName = versionName
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
        Public ReadOnly Property IsDirectory As Boolean Implements IWorkspace.IsDirectory
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property FeatureClasses As IList(Of FeatureClass)
            Get
                Return m_classes.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Creates a feature class with OBJECTID, SHAPE (of shapeType, with Z/M as asked) and the given
        ''' extra fields.
        ''' </summary>
        Public Function CreateFeatureClass(name As String, shapeType As esriGeometryType, hasZ As Boolean, hasM As Boolean,
                                           spatialReference As ISpatialReference, ParamArray fields As IField()) As FeatureClass
            If FindClass(name) IsNot Nothing Then Throw New ArgumentException("A feature class named " & name & " already exists.")
            Dim fc As New FeatureClass(Me, name, shapeType, hasZ, hasM, spatialReference, fields)
            m_classes.Add(fc)
            Return fc
        End Function

        Public Function CreateFeatureClass(name As String, shapeType As esriGeometryType, ParamArray fields As IField()) As FeatureClass
            Return CreateFeatureClass(name, shapeType, False, False, Nothing, fields)
        End Function

        Public Sub DeleteFeatureClass(fc As FeatureClass)
            m_classes.Remove(fc)
        End Sub

        Private Function FindClass(name As String) As FeatureClass
            If name Is Nothing Then Return Nothing
            For Each fc In m_classes
                If String.Equals(fc.Name, name, StringComparison.OrdinalIgnoreCase) Then Return fc
            Next
            Dim dot As Integer = name.LastIndexOf("."c)
            If dot >= 0 Then Return FindClass(name.Substring(dot + 1))
            Return Nothing
        End Function

        ''' <summary>Opens a feature class by name; throws when there is none, as ArcObjects does.</summary>
        Public Function OpenTable(name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Dim fc = FindClass(name)
            If fc Is Nothing Then Throw New System.Runtime.InteropServices.COMException("Table not found: " & name)
            Return fc
        End Function

        Public Function OpenFeatureClass(name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return DirectCast(OpenTable(name), IFeatureClass)
        End Function

        ' ---- versions ----

        Private ReadOnly m_versionName As String

        Public ReadOnly Property VersionName As String Implements IVersion.VersionName
            Get
                Return m_versionName
            End Get
        End Property

        Public Property RefreshCount As Integer

        Public Sub RefreshVersion() Implements IVersion.RefreshVersion
            RefreshCount += 1
        End Sub

        ''' <summary>
        ''' Creates a named version of this workspace: another workspace holding copies of its feature
        ''' classes and features, found later by FindVersion.
        ''' </summary>
        Public Function CreateVersion(name As String) As Workspace
            Dim v As New Workspace(PathName, name)
            For Each fc In m_classes
                v.m_classes.Add(fc.CopyTo(v))
            Next
            m_versions(name) = v
            v.m_versions(m_versionName) = Me
            For Each other In m_versions
                If other.Value IsNot v Then v.m_versions(other.Key) = other.Value
            Next
            Return v
        End Function

        Public Function FindVersion(name As String) As IVersion Implements IVersionedWorkspace.FindVersion
            If String.Equals(name, m_versionName, StringComparison.OrdinalIgnoreCase) Then Return Me
            Dim v As Workspace = Nothing
            If name IsNot Nothing AndAlso m_versions.TryGetValue(name, v) Then Return v
            Return Nothing
        End Function

        ' ---- edit session ----

        Public Sub StartEditing(withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            If m_editing Then Return
            m_editing = True
            m_sessionSnapshot = TakeSnapshot()
            m_operationSnapshots.Clear()
        End Sub

        Public Sub StopEditing(saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If Not m_editing Then Return
            If Not saveEdits AndAlso m_sessionSnapshot IsNot Nothing Then Restore(m_sessionSnapshot)
            m_editing = False
            m_sessionSnapshot = Nothing
            m_operationSnapshots.Clear()
        End Sub

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return m_editing
        End Function

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
            m_operationSnapshots.Push(TakeSnapshot())
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
            If m_operationSnapshots.Count > 0 Then m_operationSnapshots.Pop()
        End Sub

        ''' <summary>Rolls back the changes made since the matching StartEditOperation.</summary>
        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
            If m_operationSnapshots.Count > 0 Then Restore(m_operationSnapshots.Pop())
        End Sub

        Public ReadOnly Property EditOperationDepth As Integer
            Get
                Return m_operationSnapshots.Count
            End Get
        End Property

        Private Function TakeSnapshot() As Dictionary(Of FeatureClass, FeatureClass.Snapshot)
            Dim d As New Dictionary(Of FeatureClass, FeatureClass.Snapshot)
            For Each fc In m_classes
                d(fc) = fc.TakeSnapshot()
            Next
            Return d
        End Function

        Private Sub Restore(snap As Dictionary(Of FeatureClass, FeatureClass.Snapshot))
            For Each kv In snap
                kv.Key.RestoreSnapshot(kv.Value)
            Next
        End Sub

        Friend Sub OnRowStored(row As IObject, isNew As Boolean)
            RaiseEvent RowStored(row, isNew)
        End Sub

        Friend Sub OnRowDeleted(row As IObject)
            RaiseEvent RowDeleted(row)
        End Sub

        Public Overrides Function ToString() As String
            Return PathName & " (" & m_versionName & ")"
        End Function
    End Class

    ''' <summary>Collects the (old table, new table) pairs of a version change and enumerates them.</summary>
    Public Class EnumTableVersionChanges
        Implements IEnumTableVersionChanges, ICollectionTableVersionChanges

        Private ReadOnly m_pairs As New List(Of KeyValuePair(Of ITable, ITable))
        Private m_pos As Integer

        Public Sub Add(oldTable As ITable, newTable As ITable) Implements ICollectionTableVersionChanges.Add
            m_pairs.Add(New KeyValuePair(Of ITable, ITable)(oldTable, newTable))
        End Sub

        Public Sub RemoveAll() Implements ICollectionTableVersionChanges.RemoveAll
            m_pairs.Clear()
            m_pos = 0
        End Sub

        Public Sub [Next](ByRef oldTable As ITable, ByRef newTable As ITable) Implements IEnumTableVersionChanges.Next
            If m_pos < m_pairs.Count Then
                oldTable = m_pairs(m_pos).Key
                newTable = m_pairs(m_pos).Value
                m_pos += 1
            Else
                oldTable = Nothing
                newTable = Nothing
            End If
        End Sub

        Public Sub Reset() Implements IEnumTableVersionChanges.Reset
            m_pos = 0
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_pairs.Count
            End Get
        End Property
    End Class

    Public Class EnumTableVersionChangesClass
        Inherits EnumTableVersionChanges
    End Class

End Namespace
