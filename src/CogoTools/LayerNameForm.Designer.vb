Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LayerNameForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public WithEvents NameCombo As System.Windows.Forms.ComboBox
    Public WithEvents LayerCombo As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.LayerCombo = New System.Windows.Forms.ComboBox
        Me.NameCombo = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'LayerCombo
        '
        Me.LayerCombo.Location = New System.Drawing.Point(8, 8)
        Me.LayerCombo.Name = "LayerCombo"
        Me.LayerCombo.Size = New System.Drawing.Size(240, 21)
        Me.LayerCombo.TabIndex = 0
        '
        'NameCombo
        '
        Me.NameCombo.Location = New System.Drawing.Point(8, 36)
        Me.NameCombo.Name = "NameCombo"
        Me.NameCombo.Size = New System.Drawing.Size(240, 21)
        Me.NameCombo.TabIndex = 1
        '
        'LayerNameForm
        '
        Me.ClientSize = New System.Drawing.Size(256, 66)
        Me.Controls.Add(Me.LayerCombo)
        Me.Controls.Add(Me.NameCombo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "LayerNameForm"
        Me.ShowInTaskbar = False
        Me.Text = "Layer"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
