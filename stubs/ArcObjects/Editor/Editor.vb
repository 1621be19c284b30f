' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Editor): the editor (edit session, target layer, edit
' operations, edit selection, snapping that returns the point it is given) and the anchor point. A small
' working replacement, written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.Editor

    Public Enum esriEditState
        esriStateNotEditing = 0
        esriStateEditing = 1
        esriStateEditingUnfocused = 2
    End Enum

    Public Enum esriSnapToleranceUnits
        esriSnapTolerancePixels = 0
        esriSnapToleranceMapUnits = 1
    End Enum

    Public Interface IEditor
        ReadOnly Property Display As IScreenDisplay
        ReadOnly Property EditState As esriEditState
        ReadOnly Property Map As IMap
        ReadOnly Property EditWorkspace As IWorkspace
        ReadOnly Property Parent As ESRI.ArcGIS.Framework.IApplication
        ReadOnly Property EditSelection As IEnumFeature
        ReadOnly Property SelectionCount As Integer
        Sub StartEditing(workspace As IWorkspace)
        Sub StopEditing(saveChanges As Boolean)
        Sub StartOperation()
        Sub StopOperation(menuText As String)
        Sub AbortOperation()
        Sub InvertAgent(loc As IPoint, hDC As Integer)
        Function HasEdits() As Boolean
    End Interface

    Public Interface IEditLayers
        ReadOnly Property CurrentLayer As IFeatureLayer
        ReadOnly Property CurrentSubtype As Integer
        Sub SetCurrentLayer(layer As IFeatureLayer, subtype As Integer)
        Function IsEditable(layer As IFeatureLayer) As Boolean
    End Interface

    Public Interface ISnapEnvironment
        Function SnapPoint(point As IPoint) As Boolean
        Property SnapTolerance As Double
        Property SnapToleranceUnits As esriSnapToleranceUnits
    End Interface

    Public Delegate Sub IEditEvents_OnStartEditingEventHandler()
    Public Delegate Sub IEditEvents_OnStopEditingEventHandler(save As Boolean)
    Public Delegate Sub IEditEvents_OnSelectionChangedEventHandler()
    Public Delegate Sub IEditEvents_OnCurrentTaskChangedEventHandler()
    Public Delegate Sub IEditEvents_OnCurrentLayerChangedEventHandler()
    Public Delegate Sub IEditEvents_OnCreateFeatureEventHandler(obj As IObject)
    Public Delegate Sub IEditEvents_OnChangeFeatureEventHandler(obj As IObject)
    Public Delegate Sub IEditEvents_OnDeleteFeatureEventHandler(obj As IObject)
    Public Delegate Sub IEditEvents_OnSketchModifiedEventHandler()
    Public Delegate Sub IEditEvents_OnSketchFinishedEventHandler()
    Public Delegate Sub IEditEvents2_OnStartOperationEventHandler()
    Public Delegate Sub IEditEvents2_OnStopOperationEventHandler()
    Public Delegate Sub IEditEvents2_OnAbortOperationEventHandler()
    Public Delegate Sub IEditEvents2_OnSetupChangedEventHandler()
    Public Delegate Sub IEditEvents2_OnEndOperationEventHandler()
    Public Delegate Sub IEditEvents2_OnContextMenuEventHandler()

    Public Interface IEditEvents_Event
        Event OnStartEditing As IEditEvents_OnStartEditingEventHandler
        Event OnStopEditing As IEditEvents_OnStopEditingEventHandler
        Event OnSelectionChanged As IEditEvents_OnSelectionChangedEventHandler
        Event OnCurrentTaskChanged As IEditEvents_OnCurrentTaskChangedEventHandler
        Event OnCurrentLayerChanged As IEditEvents_OnCurrentLayerChangedEventHandler
        Event OnCreateFeature As IEditEvents_OnCreateFeatureEventHandler
        Event OnChangeFeature As IEditEvents_OnChangeFeatureEventHandler
        Event OnDeleteFeature As IEditEvents_OnDeleteFeatureEventHandler
        Event OnSketchModified As IEditEvents_OnSketchModifiedEventHandler
        Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler
    End Interface

    ''' <summary>
    ''' Operation events, and the three events the project's code names its own way
    ''' (OnSetupChanged, OnEndOperation, OnContextMenu); those three fire only through their Raise methods.
    ''' </summary>
    Public Interface IEditEvents2_Event
        Event OnStartOperation As IEditEvents2_OnStartOperationEventHandler
        Event OnStopOperation As IEditEvents2_OnStopOperationEventHandler
        Event OnAbortOperation As IEditEvents2_OnAbortOperationEventHandler
        Event OnSetupChanged As IEditEvents2_OnSetupChangedEventHandler
        Event OnEndOperation As IEditEvents2_OnEndOperationEventHandler
        Event OnContextMenu As IEditEvents2_OnContextMenuEventHandler
    End Interface

    ''' <summary>
    ''' The editor. The host starts a session with StartEditing(workspace) (raises OnStartEditing),
    ''' sets the target layer with CurrentLayer or SetCurrentLayer (raises OnCurrentLayerChanged) and
    ''' ends with StopEditing(save) (raises OnStopEditing; False rolls the workspace back). Edit
    ''' operations are journaled in Operations (AbortOperation rolls the operation back). Features
    ''' stored during the session raise OnCreateFeature/OnChangeFeature, deletions OnDeleteFeature; a
    ''' selection change of the map raises OnSelectionChanged. Every event also has a Raise method.
    ''' </summary>
    Public Class Editor
        Implements IEditor, IEditLayers, ISnapEnvironment, IEditEvents_Event, IEditEvents2_Event

        Private m_map As ESRI.ArcGIS.Carto.Map
        Private m_app As ESRI.ArcGIS.Framework.IApplication
        Private m_workspace As Workspace
        Private m_state As esriEditState = esriEditState.esriStateNotEditing
        Private m_currentLayer As IFeatureLayer
        Private m_operationOpen As Boolean
        Private ReadOnly m_operations As New List(Of String)
        Private ReadOnly m_agentPoints As New List(Of IPoint)

        Public Event OnStartEditing As IEditEvents_OnStartEditingEventHandler Implements IEditEvents_Event.OnStartEditing
        Public Event OnStopEditing As IEditEvents_OnStopEditingEventHandler Implements IEditEvents_Event.OnStopEditing
        Public Event OnSelectionChanged As IEditEvents_OnSelectionChangedEventHandler Implements IEditEvents_Event.OnSelectionChanged
        Public Event OnCurrentTaskChanged As IEditEvents_OnCurrentTaskChangedEventHandler Implements IEditEvents_Event.OnCurrentTaskChanged
        Public Event OnCurrentLayerChanged As IEditEvents_OnCurrentLayerChangedEventHandler Implements IEditEvents_Event.OnCurrentLayerChanged
        Public Event OnCreateFeature As IEditEvents_OnCreateFeatureEventHandler Implements IEditEvents_Event.OnCreateFeature
        Public Event OnChangeFeature As IEditEvents_OnChangeFeatureEventHandler Implements IEditEvents_Event.OnChangeFeature
        Public Event OnDeleteFeature As IEditEvents_OnDeleteFeatureEventHandler Implements IEditEvents_Event.OnDeleteFeature
        Public Event OnSketchModified As IEditEvents_OnSketchModifiedEventHandler Implements IEditEvents_Event.OnSketchModified
        Public Event OnSketchFinished As IEditEvents_OnSketchFinishedEventHandler Implements IEditEvents_Event.OnSketchFinished
        Public Event OnStartOperation As IEditEvents2_OnStartOperationEventHandler Implements IEditEvents2_Event.OnStartOperation
        Public Event OnStopOperation As IEditEvents2_OnStopOperationEventHandler Implements IEditEvents2_Event.OnStopOperation
        Public Event OnAbortOperation As IEditEvents2_OnAbortOperationEventHandler Implements IEditEvents2_Event.OnAbortOperation
        Public Event OnSetupChanged As IEditEvents2_OnSetupChangedEventHandler Implements IEditEvents2_Event.OnSetupChanged
        Public Event OnEndOperation As IEditEvents2_OnEndOperationEventHandler Implements IEditEvents2_Event.OnEndOperation
        Public Event OnContextMenu As IEditEvents2_OnContextMenuEventHandler Implements IEditEvents2_Event.OnContextMenu

        Public Sub New()
        End Sub

        Public Sub New(map As ESRI.ArcGIS.Carto.Map, Optional application As ESRI.ArcGIS.Framework.IApplication = Nothing)
            m_app = application
            Me.Map = map
        End Sub

        ''' <summary>Raise OnCreateFeature/OnChangeFeature/OnDeleteFeature when features are stored or deleted.</summary>
        Public Property RaiseFeatureEvents As Boolean = True

        Public ReadOnly Property Parent As ESRI.ArcGIS.Framework.IApplication Implements IEditor.Parent
            Get
                Return m_app
            End Get
        End Property

        Friend Sub SetParent(app As ESRI.ArcGIS.Framework.IApplication)
            m_app = app
        End Sub

        ''' <summary>The map edited (its selection changes raise OnSelectionChanged).</summary>
        Public Property Map As IMap Implements IEditor.Map
            Get
                Return m_map
            End Get
            Set(value As IMap)
                If m_map IsNot Nothing Then RemoveHandler m_map.SelectionChanged, AddressOf MapSelectionChanged
                m_map = TryCast(value, ESRI.ArcGIS.Carto.Map)
                If m_map IsNot Nothing Then AddHandler m_map.SelectionChanged, AddressOf MapSelectionChanged
            End Set
        End Property

        Private Sub MapSelectionChanged()
            RaiseEvent OnSelectionChanged()
        End Sub

        Public ReadOnly Property Display As IScreenDisplay Implements IEditor.Display
            Get
                If m_map Is Nothing Then Return Nothing
                Return m_map.ScreenDisplay
            End Get
        End Property

        Public ReadOnly Property EditState As esriEditState Implements IEditor.EditState
            Get
                Return m_state
            End Get
        End Property

        Public ReadOnly Property EditWorkspace As IWorkspace Implements IEditor.EditWorkspace
            Get
                Return m_workspace
            End Get
        End Property

        ' ---- session ----

        ''' <summary>Starts an edit session on the workspace; the target layer defaults to the first editable feature layer.</summary>
        Public Sub StartEditing(workspace As IWorkspace) Implements IEditor.StartEditing
            If m_state = esriEditState.esriStateEditing Then Throw New System.Runtime.InteropServices.COMException("An edit session is already in progress.")
            Dim ws = TryCast(workspace, Workspace)
            If ws Is Nothing Then Throw New ArgumentException("Not an editable workspace.")
            m_workspace = ws
            ws.StartEditing(True)
            AddHandler ws.RowStored, AddressOf WorkspaceRowStored
            AddHandler ws.RowDeleted, AddressOf WorkspaceRowDeleted
            m_state = esriEditState.esriStateEditing
            m_operations.Clear()
            m_operationOpen = False
            If m_currentLayer Is Nothing OrElse Not IsEditable(m_currentLayer) Then
                m_currentLayer = Nothing
                If m_map IsNot Nothing Then
                    For Each fl In m_map.FeatureLayers
                        If IsEditable(fl) Then
                            m_currentLayer = fl
                            Exit For
                        End If
                    Next
                End If
            End If
            RaiseEvent OnStartEditing()
        End Sub

        ''' <summary>Ends the session; False discards every change made in it.</summary>
        Public Sub StopEditing(saveChanges As Boolean) Implements IEditor.StopEditing
            If m_state <> esriEditState.esriStateEditing Then Return
            Dim ws = m_workspace
            RemoveHandler ws.RowStored, AddressOf WorkspaceRowStored
            RemoveHandler ws.RowDeleted, AddressOf WorkspaceRowDeleted
            ws.StopEditing(saveChanges)
            m_state = esriEditState.esriStateNotEditing
            m_operationOpen = False
            m_workspace = Nothing
            RaiseEvent OnStopEditing(saveChanges)
        End Sub

        Public Function HasEdits() As Boolean Implements IEditor.HasEdits
            Return m_operations.Count > 0
        End Function

        Private Sub WorkspaceRowStored(row As IObject, isNew As Boolean)
            If Not RaiseFeatureEvents Then Return
            If isNew Then
                RaiseEvent OnCreateFeature(row)
            Else
                RaiseEvent OnChangeFeature(row)
            End If
        End Sub

        Private Sub WorkspaceRowDeleted(row As IObject)
            If RaiseFeatureEvents Then RaiseEvent OnDeleteFeature(row)
        End Sub

        ' ---- operations ----

        ''' <summary>The names given to StopOperation, in order.</summary>
        Public ReadOnly Property Operations As IList(Of String)
            Get
                Return m_operations.AsReadOnly()
            End Get
        End Property

        Public ReadOnly Property IsOperationOpen As Boolean
            Get
                Return m_operationOpen
            End Get
        End Property

        Public Sub StartOperation() Implements IEditor.StartOperation
            If m_state <> esriEditState.esriStateEditing Then Throw New System.Runtime.InteropServices.COMException("There is no edit session.")
            If m_operationOpen Then Throw New System.Runtime.InteropServices.COMException("An edit operation is already in progress.")
            m_workspace.StartEditOperation()
            m_operationOpen = True
            RaiseEvent OnStartOperation()
        End Sub

        Public Sub StopOperation(menuText As String) Implements IEditor.StopOperation
            If m_state <> esriEditState.esriStateEditing Then Throw New System.Runtime.InteropServices.COMException("There is no edit session.")
            If m_operationOpen Then m_workspace.StopEditOperation()
            m_operationOpen = False
            m_operations.Add(If(menuText, String.Empty))
            RaiseEvent OnStopOperation()
        End Sub

        ''' <summary>Rolls back the changes made since StartOperation.</summary>
        Public Sub AbortOperation() Implements IEditor.AbortOperation
            If Not m_operationOpen Then Return
            m_workspace.AbortEditOperation()
            m_operationOpen = False
            RaiseEvent OnAbortOperation()
        End Sub

        ''' <summary>Records the point where the snapping agent was drawn.</summary>
        Public Sub InvertAgent(loc As IPoint, hDC As Integer) Implements IEditor.InvertAgent
            If loc Is Nothing Then Return
            m_agentPoints.Add(loc)
            If m_agentPoints.Count > 1000 Then m_agentPoints.RemoveRange(0, 500)
        End Sub

        Public ReadOnly Property LastAgentPoint As IPoint
            Get
                If m_agentPoints.Count = 0 Then Return Nothing
                Return m_agentPoints(m_agentPoints.Count - 1)
            End Get
        End Property

        ' ---- edit selection ----

        ''' <summary>The selected features of the map's editable layers.</summary>
        Public ReadOnly Property EditSelection As IEnumFeature Implements IEditor.EditSelection
            Get
                Return New EnumFeature(EditableSelection())
            End Get
        End Property

        Public ReadOnly Property SelectionCount As Integer Implements IEditor.SelectionCount
            Get
                Return EditableSelection().Count
            End Get
        End Property

        Private Function EditableSelection() As List(Of IFeature)
            Dim l As New List(Of IFeature)
            If m_map Is Nothing OrElse m_state <> esriEditState.esriStateEditing Then Return l
            For Each fl In m_map.FeatureLayers
                If Not IsEditable(fl) Then Continue For
                l.AddRange(m_map.SelectedFeatures(fl.FeatureClass))
            Next
            Return l
        End Function

        ' ---- target layer ----

        Public Property CurrentLayer As IFeatureLayer Implements IEditLayers.CurrentLayer
            Get
                Return m_currentLayer
            End Get
            Set(value As IFeatureLayer)
                SetCurrentLayer(value, 0)
            End Set
        End Property

        Public Property CurrentSubtype As Integer Implements IEditLayers.CurrentSubtype

        Public Sub SetCurrentLayer(layer As IFeatureLayer, subtype As Integer) Implements IEditLayers.SetCurrentLayer
            Dim changed As Boolean = layer IsNot m_currentLayer
            m_currentLayer = layer
            CurrentSubtype = subtype
            If changed Then RaiseEvent OnCurrentLayerChanged()
        End Sub

        ''' <summary>True while editing, for a layer whose feature class belongs to the edit workspace.</summary>
        Public Function IsEditable(layer As IFeatureLayer) As Boolean Implements IEditLayers.IsEditable
            If layer Is Nothing OrElse m_state <> esriEditState.esriStateEditing Then Return False
            Dim ds = TryCast(layer.FeatureClass, IDataset)
            Return ds IsNot Nothing AndAlso ds.Workspace Is m_workspace
        End Function

        ' ---- snapping ----

        ''' <summary>Leaves the point as it is and answers False (no snap).</summary>
        Public Function SnapPoint(point As IPoint) As Boolean Implements ISnapEnvironment.SnapPoint
            Return False
        End Function

        Public Property SnapTolerance As Double = 10 Implements ISnapEnvironment.SnapTolerance
        Public Property SnapToleranceUnits As esriSnapToleranceUnits Implements ISnapEnvironment.SnapToleranceUnits

        ' ---- raising events for the host ----

        Public Sub RaiseOnStartEditing()
            RaiseEvent OnStartEditing()
        End Sub

        Public Sub RaiseOnStopEditing(save As Boolean)
            RaiseEvent OnStopEditing(save)
        End Sub

        Public Sub RaiseOnSelectionChanged()
            RaiseEvent OnSelectionChanged()
        End Sub

        Public Sub RaiseOnCurrentTaskChanged()
            RaiseEvent OnCurrentTaskChanged()
        End Sub

        Public Sub RaiseOnCurrentLayerChanged()
            RaiseEvent OnCurrentLayerChanged()
        End Sub

        Public Sub RaiseOnCreateFeature(obj As IObject)
            RaiseEvent OnCreateFeature(obj)
        End Sub

        Public Sub RaiseOnChangeFeature(obj As IObject)
            RaiseEvent OnChangeFeature(obj)
        End Sub

        Public Sub RaiseOnDeleteFeature(obj As IObject)
            RaiseEvent OnDeleteFeature(obj)
        End Sub

        Public Sub RaiseOnSketchModified()
            RaiseEvent OnSketchModified()
        End Sub

        Public Sub RaiseOnSketchFinished()
            RaiseEvent OnSketchFinished()
        End Sub

        Public Sub RaiseOnStartOperation()
            RaiseEvent OnStartOperation()
        End Sub

        Public Sub RaiseOnStopOperation()
            RaiseEvent OnStopOperation()
        End Sub

        Public Sub RaiseOnSetupChanged()
            RaiseEvent OnSetupChanged()
        End Sub

        Public Sub RaiseOnEndOperation()
            RaiseEvent OnEndOperation()
        End Sub

        Public Sub RaiseOnContextMenu()
            RaiseEvent OnContextMenu()
        End Sub
    End Class

    Public Class EditorClass
        Inherits Editor
    End Class

    Public Interface IAnchorPoint
        Property Symbol As ISymbol
        ReadOnly Property Point As IPoint
        Sub MoveTo(point As IPoint, display As IDisplay)
        Sub Draw(display As IDisplay)
        Function HitTest(point As IPoint, tolerance As Double) As Boolean
    End Interface

    ''' <summary>A point marker that can be moved and hit-tested (distance within the tolerance, in map units).</summary>
    Public Class AnchorPoint
        Implements IAnchorPoint

        Private m_point As IPoint

        Public Property Symbol As ISymbol Implements IAnchorPoint.Symbol
        Public Property DrawCount As Integer

        Public ReadOnly Property Point As IPoint Implements IAnchorPoint.Point
            Get
                Return m_point
            End Get
        End Property

        Public Sub MoveTo(point As IPoint, display As IDisplay) Implements IAnchorPoint.MoveTo
            If point Is Nothing Then Return
            m_point = GeometryAccess.CopyPoint(point)
        End Sub

        Public Sub Draw(display As IDisplay) Implements IAnchorPoint.Draw
            DrawCount += 1
            If display IsNot Nothing AndAlso m_point IsNot Nothing Then
                If Symbol IsNot Nothing Then display.SetSymbol(Symbol)
                display.DrawPoint(m_point)
            End If
        End Sub

        Public Function HitTest(point As IPoint, tolerance As Double) As Boolean Implements IAnchorPoint.HitTest
            If point Is Nothing OrElse m_point Is Nothing Then Return False
            Dim x1, y1, x2, y2 As Double
            GeometryAccess.PointXY(point, x1, y1)
            GeometryAccess.PointXY(m_point, x2, y2)
            Return Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2)) <= tolerance
        End Function
    End Class

    Public Class AnchorPointClass
        Inherits AnchorPoint
    End Class

End Namespace
