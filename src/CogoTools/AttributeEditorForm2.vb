' A host hands this form the map document, the display and an optional anchor point through
' write-only properties before showing it. Load then sizes the window from saved settings and
' places it at the anchor when the placer succeeds. It also fills the grid from the editor's
' current layer. Resize copies normal-state dimensions into the settings values, and FormClosed
' saves them so the size carries over. FormClosed also clears AppContext.ToolHost when it refers
' to this instance.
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
        AddHandler Me.FormClosed, AddressOf AttributeEditorForm2_FormClosed
        AddHandler Me.Load, AddressOf AttributeEditorForm2_Load
        AddHandler Me.Resize, AddressOf AttributeEditorForm2_Resize
    End Sub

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
    ''' This is read only in Load, so it must be set before the form is shown; left as Nothing, the
    ''' form keeps its default position.
    ''' </summary>
    Public WriteOnly Property AnchorPoint() As IPoint
        Set(ByVal value As IPoint)
            pDefaultPoint = value
        End Set
    End Property

    ''' <summary>
    ''' Lists the fields of the editor's current layer, unticked and without values, and opens at
    ''' the saved size, beside the anchor point when one was given.
    ''' </summary>
    Private Sub AttributeEditorForm2_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Size is set before placing because the width and height are passed to the placer to fit
        ' the window at the point.
        Me.Width = SettingsAccess.Settings.formSATTWidth
        Me.Height = SettingsAccess.Settings.formSATTHeight
        If pDefaultPoint IsNot Nothing Then
            Dim iLeft As Integer, iTop As Integer
            Dim pPlacer As New CytaRen.SelsaLioAtClick
            ' On False the form stays wherever the window system put it.
            If pPlacer.TryGetScreenPosition(pDefaultPoint, iLeft, iTop, Me.Width, Me.Height) Then
                Me.Left = iLeft
                Me.Top = iTop
            End If
        End If
        ' The grid is cleared before the early exit below, so with no editor or no current layer
        ' the form opens with an empty grid.
        AttributeGrid.Rows.Clear()
        Dim pEditLayers As ESRI.ArcGIS.Editor.IEditLayers = TryCast(EditorAccess.GetEditor(), ESRI.ArcGIS.Editor.IEditLayers)
        If pEditLayers Is Nothing OrElse pEditLayers.CurrentLayer Is Nothing Then Exit Sub
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields = pEditLayers.CurrentLayer.FeatureClass.Fields
        For i As Integer = 0 To pFields.FieldCount - 1
            Dim pField As ESRI.ArcGIS.Geodatabase.IField = pFields.Field(i)
            ' Geometry and object ID fields are dropped along with read-only ones, leaving only
            ' fields a user can set.
            If pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then Continue For
            If pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then Continue For
            If Not pField.Editable Then Continue For
            AttributeGrid.Rows.Add(pField.Name, False, Nothing)
        Next
    End Sub

    ''' <summary>Keeps the window's size for the next time it opens.</summary>
    Private Sub AttributeEditorForm2_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Minimized or maximized sizes are not recorded; maximizing and then closing keeps the
        ' last normal width and height.
        If Me.WindowState <> FormWindowState.Normal Then Exit Sub
        SettingsAccess.Settings.formSATTWidth = Me.Width
        SettingsAccess.Settings.formSATTHeight = Me.Height
    End Sub

    ''' <summary>
    ''' Saves the window's size. A window the user closes is no longer the shared one, so the tools
    ''' open a new one next time.
    ''' </summary>
    Private Sub AttributeEditorForm2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' Resize only changes the settings values; they are saved here, once per close.
        SettingsAccess.Settings.Save()
        If AppContext.ToolHost Is Me Then AppContext.ToolHost = Nothing
    End Sub
End Class
End Namespace
