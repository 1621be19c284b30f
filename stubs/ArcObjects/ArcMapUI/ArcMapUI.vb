' Part of the stand-in for ArcObjects (ESRI.ArcGIS.ArcMapUI): the ArcMap document, application interface
' and table windows, a plain stand-in for the ArcMap host. Written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxApplication
        ReadOnly Property Display As IAppDisplay
    End Interface

    Public Interface IMxDocument
        Property FocusMap As IMap
        Property ActiveView As IActiveView
        Property SearchTolerance As Double
        Property SearchTolerancePixels As Integer
        Sub UpdateContents()
        ReadOnly Property Maps As IList(Of IMap)
    End Interface

    Public Delegate Sub IDocumentEvents_NewDocumentEventHandler()
    Public Delegate Sub IDocumentEvents_OpenDocumentEventHandler()
    Public Delegate Sub IDocumentEvents_CloseDocumentEventHandler()
    Public Delegate Sub IDocumentEvents_ActiveViewChangedEventHandler()
    Public Delegate Sub IDocumentEvents_MapsChangedEventHandler()

    Public Interface IDocumentEvents_Event
        Event NewDocument As IDocumentEvents_NewDocumentEventHandler
        Event OpenDocument As IDocumentEvents_OpenDocumentEventHandler
        Event CloseDocument As IDocumentEvents_CloseDocumentEventHandler
        Event ActiveViewChanged As IDocumentEvents_ActiveViewChangedEventHandler
        Event MapsChanged As IDocumentEvents_MapsChangedEventHandler
    End Interface

    ''' <summary>
    ''' The ArcMap document: one focus map (also the active view), the command bars and the search
    ''' tolerance. SearchTolerance is in map units: the value set, or else SearchTolerancePixels turned
    ''' into map units by the focus map's display transformation.
    ''' </summary>
    Public Class MxDocument
        Implements IMxDocument, IDocument, IDocumentEvents_Event

        Private m_focusMap As IMap
        Private m_activeView As IActiveView
        Private ReadOnly m_maps As New List(Of IMap)
        Private ReadOnly m_commandBars As CommandBars
        Private m_searchTolerance As Double = Double.NaN
        Private ReadOnly m_parent As IApplication

        Public Event NewDocument As IDocumentEvents_NewDocumentEventHandler Implements IDocumentEvents_Event.NewDocument
        Public Event OpenDocument As IDocumentEvents_OpenDocumentEventHandler Implements IDocumentEvents_Event.OpenDocument
        Public Event CloseDocument As IDocumentEvents_CloseDocumentEventHandler Implements IDocumentEvents_Event.CloseDocument
        Public Event ActiveViewChanged As IDocumentEvents_ActiveViewChangedEventHandler Implements IDocumentEvents_Event.ActiveViewChanged
        Public Event MapsChanged As IDocumentEvents_MapsChangedEventHandler Implements IDocumentEvents_Event.MapsChanged

        Public Sub New(Optional parent As IApplication = Nothing, Optional map As IMap = Nothing)
            m_parent = parent
            m_commandBars = New CommandBars(parent)
            If map Is Nothing Then map = New Map()
            m_maps.Add(map)
            m_focusMap = map
            m_activeView = TryCast(map, IActiveView)
        End Sub

        Public ReadOnly Property Parent As IApplication Implements IDocument.Parent
            Get
                Return m_parent
            End Get
        End Property

        Public Property Title As String = "Untitled" Implements IDocument.Title

        Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
            Get
                Return m_commandBars
            End Get
        End Property

        ''' <summary>The command bars as their class, for the host to register its bars.</summary>
        Public ReadOnly Property Bars As CommandBars
            Get
                Return m_commandBars
            End Get
        End Property

        Public ReadOnly Property Maps As IList(Of IMap) Implements IMxDocument.Maps
            Get
                Return m_maps.AsReadOnly()
            End Get
        End Property

        ''' <summary>The focus map; setting it also makes it the active view.</summary>
        Public Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return m_focusMap
            End Get
            Set(value As IMap)
                If value Is Nothing Then Return
                If Not m_maps.Contains(value) Then
                    m_maps.Add(value)
                    RaiseEvent MapsChanged()
                End If
                m_focusMap = value
                m_activeView = TryCast(value, IActiveView)
                RaiseEvent ActiveViewChanged()
            End Set
        End Property

        Public Property ActiveView As IActiveView Implements IMxDocument.ActiveView
            Get
                Return m_activeView
            End Get
            Set(value As IActiveView)
                m_activeView = value
                RaiseEvent ActiveViewChanged()
            End Set
        End Property

        Public Property SearchTolerancePixels As Integer = 3 Implements IMxDocument.SearchTolerancePixels

        Public Property SearchTolerance As Double Implements IMxDocument.SearchTolerance
            Get
                If Not Double.IsNaN(m_searchTolerance) Then Return m_searchTolerance
                Dim av = m_activeView
                If av Is Nothing OrElse av.ScreenDisplay Is Nothing Then Return SearchTolerancePixels
                Return av.ScreenDisplay.DisplayTransformation.ToMapDistance(SearchTolerancePixels)
            End Get
            Set(value As Double)
                m_searchTolerance = value
            End Set
        End Property

        Public Property UpdateContentsCount As Integer

        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
            UpdateContentsCount += 1
        End Sub

        Public Sub RaiseNewDocument()
            RaiseEvent NewDocument()
        End Sub

        Public Sub RaiseOpenDocument()
            RaiseEvent OpenDocument()
        End Sub

        Public Sub RaiseCloseDocument()
            RaiseEvent CloseDocument()
        End Sub
    End Class

    Public Class MxDocumentClass
        Inherits MxDocument
    End Class

    Public Interface ITableWindow
        Function FindViaFeatureLayer(featureLayer As IFeatureLayer, onlyVisible As Boolean) As ITableWindow
        Sub Refresh()
        Sub Show(visible As Boolean)
        Property FeatureLayer As IFeatureLayer
        Property Application As IApplication
        ReadOnly Property IsVisible As Boolean
    End Interface

    ''' <summary>
    ''' A table window. Show(True) opens it (Shared OpenWindows); FindViaFeatureLayer finds an open one
    ''' showing the layer; Refresh is counted.
    ''' </summary>
    Public Class TableWindow
        Implements ITableWindow

        Private Shared ReadOnly s_open As New List(Of TableWindow)

        Public Property FeatureLayer As IFeatureLayer Implements ITableWindow.FeatureLayer
        Public Property Application As IApplication Implements ITableWindow.Application
        Public Property RefreshCount As Integer

        Public Shared ReadOnly Property OpenWindows As IList(Of TableWindow)
            Get
                SyncLock s_open
                    Return s_open.ToArray()
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property IsVisible As Boolean Implements ITableWindow.IsVisible
            Get
                SyncLock s_open
                    Return s_open.Contains(Me)
                End SyncLock
            End Get
        End Property

        Public Sub Show(visible As Boolean) Implements ITableWindow.Show
            SyncLock s_open
                If visible Then
                    If Not s_open.Contains(Me) Then s_open.Add(Me)
                Else
                    s_open.Remove(Me)
                End If
            End SyncLock
        End Sub

        Public Function FindViaFeatureLayer(featureLayer As IFeatureLayer, onlyVisible As Boolean) As ITableWindow Implements ITableWindow.FindViaFeatureLayer
            SyncLock s_open
                For Each w In s_open
                    If w.FeatureLayer Is featureLayer Then Return w
                Next
            End SyncLock
            Return Nothing
        End Function

        Public Sub Refresh() Implements ITableWindow.Refresh
            RefreshCount += 1
        End Sub

        Public Shared Sub CloseAll()
            SyncLock s_open
                s_open.Clear()
            End SyncLock
        End Sub
    End Class

    Public Class TableWindowClass
        Inherits TableWindow
    End Class

End Namespace
