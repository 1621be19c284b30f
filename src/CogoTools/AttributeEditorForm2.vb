Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
Partial Friend Class AttributeEditorForm2
    Private pAppDisplay As IAppDisplay
    Private pMxDoc As IMxDocument
    Private pDefaultPoint As IPoint
    Private olditem As Long
    Private oldchildren As Long
    Private newItem As Long
    Private newChildren As Long
    Private falsepoint As Integer
    Private Z As Integer
    Private pActiveView As IActiveView
    Private objs As Object
    Private objb As Object
    Private bl As Boolean
    Private currentItem As Long
    Private psegment As ISegment
    Private dValue As Double
    Private secondtimezero As Boolean
    Private oldtimezero As Boolean
    Private first As Integer
    Private second As Integer
    Private frmDigitizeLine As IPolyline
    Private bFirst As Boolean = True

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
        ' Form events are attached here with AddHandler instead of Handles clauses; adding a
        ' Handles clause for the same event would make its handler run twice.
        AddHandler Me.FormClosed, AddressOf AttributeEditorForm2_FormClosed
        AddHandler Me.Load, AddressOf AttributeEditorForm2_Load
        AddHandler Me.Resize, AddressOf AttributeEditorForm2_Resize
    End Sub

    ''' <summary>
    ''' Write-only: the form keeps the reference it is given and offers no way to read it back.
    ''' </summary>
    Public WriteOnly Property MxDocument() As IMxDocument
        Set(ByVal value As IMxDocument)
            pMxDoc = value
        End Set
    End Property

    Public WriteOnly Property AppDisplay() As IAppDisplay
        Set(ByVal value As IAppDisplay)
            pAppDisplay = value
        End Set
    End Property

    ''' <summary>
    ''' The given point is kept as the form's default point.
    ''' </summary>
    Public WriteOnly Property AnchorPoint() As IPoint
        Set(ByVal value As IPoint)
            pDefaultPoint = value
        End Set
    End Property
End Class
End Namespace
