' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Framework): the ArcMap application, a plain stand-in
' for the host. Written for this project; not ESRI's code.
Option Strict Off

Imports System.Collections.Generic
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Framework

    ''' <summary>
    ''' The application. New AppRef() builds a document with one map, a status bar, the editor
    ''' (extension "esriEditor.Editor") and the topology extension ("esriEditorExt.TopologyExtension").
    ''' The host reaches them through MxDocument, Map, Editor and TopologyExtension, registers other
    ''' extensions with AddExtension and its command bars with MxDocument.Bars.
    ''' </summary>
    Public Class AppRef
        Implements IApplication, IMxApplication

        Private ReadOnly m_document As MxDocument
        Private ReadOnly m_statusBar As New StatusBar()
        Private ReadOnly m_extensions As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_editor As ESRI.ArcGIS.Editor.Editor
        Private ReadOnly m_topology As ESRI.ArcGIS.EditorExt.TopologyExtension
        Private m_currentTool As ICommandItem

        Public Sub New()
            Me.New(New ESRI.ArcGIS.Carto.Map())
        End Sub

        Public Sub New(map As ESRI.ArcGIS.Carto.Map)
            m_document = New MxDocument(Me, map)
            m_editor = New ESRI.ArcGIS.Editor.Editor(map, Me)
            m_topology = New ESRI.ArcGIS.EditorExt.TopologyExtension(m_editor)
            AddExtension("esriEditor.Editor", m_editor)
            AddExtension("Editor", m_editor)
            AddExtension("esriEditorExt.TopologyExtension", m_topology)
            AddExtension("TopologyExtension", m_topology)
        End Sub

        Public ReadOnly Property Document As IDocument Implements IApplication.Document
            Get
                Return m_document
            End Get
        End Property

        Public ReadOnly Property MxDocument As MxDocument
            Get
                Return m_document
            End Get
        End Property

        ''' <summary>The focus map of the document.</summary>
        Public ReadOnly Property Map As ESRI.ArcGIS.Carto.Map
            Get
                Return TryCast(m_document.FocusMap, ESRI.ArcGIS.Carto.Map)
            End Get
        End Property

        Public ReadOnly Property Editor As ESRI.ArcGIS.Editor.Editor
            Get
                Return m_editor
            End Get
        End Property

        Public ReadOnly Property TopologyExtension As ESRI.ArcGIS.EditorExt.TopologyExtension
            Get
                Return m_topology
            End Get
        End Property

        ''' <summary>The screen display of the focus map.</summary>
        Public ReadOnly Property Display As IAppDisplay Implements IMxApplication.Display
            Get
                Dim av = m_document.ActiveView
                If av Is Nothing Then Return Nothing
                Return TryCast(av.ScreenDisplay, IAppDisplay)
            End Get
        End Property

        Public ReadOnly Property StatusBar As IStatusBar Implements IApplication.StatusBar
            Get
                Return m_statusBar
            End Get
        End Property

        ''' <summary>The active tool; setting another one calls Deactivate on the tool it replaces.</summary>
        Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
            Get
                Return m_currentTool
            End Get
            Set(value As ICommandItem)
                If value Is m_currentTool Then Return
                If m_currentTool IsNot Nothing Then
                    Dim oldTool = TryCast(m_currentTool.Command, ESRI.ArcGIS.ADF.BaseClasses.BaseTool)
                    If oldTool IsNot Nothing Then oldTool.Deactivate()
                End If
                m_currentTool = value
            End Set
        End Property

        Public Property hWnd As Integer Implements IApplication.hWnd
        Public ReadOnly Property Name As String Implements IApplication.Name
            Get
                Return "ArcMap"
            End Get
        End Property

        Public Property Caption As String = "ArcMap" Implements IApplication.Caption

        ''' <summary>Registers an extension under a ProgID, name or {GUID}.</summary>
        Public Sub AddExtension(id As String, extension As Object)
            m_extensions(id) = extension
        End Sub

        Public Function FindExtensionByCLSID(extensionCLSID As UID) As Object Implements IApplication.FindExtensionByCLSID
            If extensionCLSID Is Nothing OrElse extensionCLSID.Value Is Nothing Then Return Nothing
            Dim ext As Object = Nothing
            If m_extensions.TryGetValue(CStr(extensionCLSID.Value), ext) Then Return ext
            Return Nothing
        End Function

        Public Function FindExtensionByName(extensionName As String) As Object Implements IApplication.FindExtensionByName
            Dim ext As Object = Nothing
            If extensionName IsNot Nothing AndAlso m_extensions.TryGetValue(extensionName, ext) Then Return ext
            Return Nothing
        End Function
    End Class

    Public Class AppRefClass
        Inherits AppRef
    End Class

End Namespace
