Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PolygonOptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Public ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ConvertButton As System.Windows.Forms.Button
    Friend WithEvents LayerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OutSrefLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents MapSrefLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PolygonsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PgOption As System.Windows.Forms.RadioButton
    Friend WithEvents Pg1Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pg0Option As System.Windows.Forms.RadioButton
    Friend WithEvents PolygonActionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents AddPriorityCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PgSelLabel As System.Windows.Forms.Label
    Friend WithEvents PgAllLabel As System.Windows.Forms.Label
    Friend WithEvents PolylinesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Pl2PgActionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PolylineActionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PlSelLabel As System.Windows.Forms.Label
    Friend WithEvents PlAllLabel As System.Windows.Forms.Label
    Friend WithEvents Pl2Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pl1Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pl0Option As System.Windows.Forms.RadioButton
    Friend WithEvents BufferTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BufferLabel As System.Windows.Forms.Label
    Friend WithEvents PointsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PntSelLabel As System.Windows.Forms.Label
    Friend WithEvents PntAllLabel As System.Windows.Forms.Label
    Friend WithEvents Pnt2Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pnt1Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pnt0Option As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteCheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
