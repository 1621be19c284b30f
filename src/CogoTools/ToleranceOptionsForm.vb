' Holds the ArcMap context a tolerance dialog works with. The caller passes in the map document,
' the application display and a target point through write-only properties, and each one only
' stores the reference in a private field. The form offers no way to read these values back, so
' callers must set them after construction and before any form code relies on them.
#Region "Imports"
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ArcMapUI
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
#End Region

#Region "Frame: Tolerance Options"
Namespace CogoTools
Friend Class ToleranceOptionsForm
    Inherits Form

#Region "Class Members"
#Region "Private Declarations"
    Private pAppDisp As IAppDisplay
    Private pMxDoc As IMxDocument    ' map document
    Private pCent As IPoint
    Private lCurNumSketch As Long
    Private lStartNum As Long
    Private lStartNumSketch As Long
    Private lEndNumSketch As Long
    Private sUID1 As Integer
    Private sUID2 As Integer
    Private pActView As IActiveView
    Private pZValue As Object
    Private pMValue As Object
    Private bChange As Boolean
    Private lFeatCount As Long
#End Region

    ''' <summary>
    ''' Controls are built in InitializeComponent before any property can be assigned.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Public Declarations"

    ''' <summary>
    ''' Stores the reference as given, with no check, so Nothing is kept as is.
    ''' </summary>
    Public WriteOnly Property MxDocument() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Set(ByVal Value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            Me.pMxDoc = Value

        End Set
    End Property

    Public WriteOnly Property AppDisplay() As ESRI.ArcGIS.Display.IAppDisplay
        Set(ByVal Value As ESRI.ArcGIS.Display.IAppDisplay)
            Me.pAppDisp = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the reference to the caller's point object, not a copy of it.
    ''' </summary>
    Public WriteOnly Property TargetPoint() As ESRI.ArcGIS.Geometry.IPoint
        Set(ByVal Value As ESRI.ArcGIS.Geometry.IPoint)
            Me.pCent = Value

        End Set
    End Property

#End Region

#End Region
End Class
End Namespace

#End Region
