Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class RangePromptForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents PromptLabel1 As System.Windows.Forms.Label
    Friend WithEvents PromptLabel2 As System.Windows.Forms.Label
    Friend WithEvents FirstCombo As System.Windows.Forms.ComboBox
    Friend WithEvents SecondCombo As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PromptLabel1 = New System.Windows.Forms.Label
        Me.FirstCombo = New System.Windows.Forms.ComboBox
        Me.PromptLabel2 = New System.Windows.Forms.Label
        Me.SecondCombo = New System.Windows.Forms.ComboBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'PromptLabel1
        '
        Me.PromptLabel1.Location = New System.Drawing.Point(12, 9)
        Me.PromptLabel1.Name = "PromptLabel1"
        Me.PromptLabel1.Size = New System.Drawing.Size(256, 30)
        Me.PromptLabel1.TabIndex = 0
        '
        'FirstCombo
        '
        Me.FirstCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.FirstCombo.Location = New System.Drawing.Point(12, 42)
        Me.FirstCombo.Name = "FirstCombo"
        Me.FirstCombo.Size = New System.Drawing.Size(256, 21)
        Me.FirstCombo.TabIndex = 1
        '
        'PromptLabel2
        '
        Me.PromptLabel2.Location = New System.Drawing.Point(12, 72)
        Me.PromptLabel2.Name = "PromptLabel2"
        Me.PromptLabel2.Size = New System.Drawing.Size(256, 30)
        Me.PromptLabel2.TabIndex = 2
        '
        'SecondCombo
        '
        Me.SecondCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
        Me.SecondCombo.Location = New System.Drawing.Point(12, 105)
        Me.SecondCombo.Name = "SecondCombo"
        Me.SecondCombo.Size = New System.Drawing.Size(256, 21)
        Me.SecondCombo.TabIndex = 3
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(193, 135)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "OK"
        '
        'RangePromptForm
        '
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(280, 170)
        Me.Controls.Add(Me.PromptLabel1)
        Me.Controls.Add(Me.FirstCombo)
        Me.Controls.Add(Me.PromptLabel2)
        Me.Controls.Add(Me.SecondCombo)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RangePromptForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
