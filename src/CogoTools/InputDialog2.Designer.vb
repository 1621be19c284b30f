Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputDialog2
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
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

    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents FirstInput As System.Windows.Forms.TextBox
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents SecondInput As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelInputButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.FirstInput = New System.Windows.Forms.TextBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.SecondInput = New System.Windows.Forms.TextBox
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelInputButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'FirstLabel
        '
        Me.FirstLabel.Location = New System.Drawing.Point(12, 15)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Size = New System.Drawing.Size(130, 20)
        Me.FirstLabel.TabIndex = 0
        '
        'FirstInput
        '
        Me.FirstInput.Location = New System.Drawing.Point(148, 12)
        Me.FirstInput.Name = "FirstInput"
        Me.FirstInput.Size = New System.Drawing.Size(120, 20)
        Me.FirstInput.TabIndex = 1
        '
        'SecondLabel
        '
        Me.SecondLabel.Location = New System.Drawing.Point(12, 41)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Size = New System.Drawing.Size(130, 20)
        Me.SecondLabel.TabIndex = 2
        '
        'SecondInput
        '
        Me.SecondInput.Location = New System.Drawing.Point(148, 38)
        Me.SecondInput.Name = "SecondInput"
        Me.SecondInput.Size = New System.Drawing.Size(120, 20)
        Me.SecondInput.TabIndex = 3
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(112, 70)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "OK"
        '
        'CancelInputButton
        '
        Me.CancelInputButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelInputButton.Location = New System.Drawing.Point(193, 70)
        Me.CancelInputButton.Name = "CancelInputButton"
        Me.CancelInputButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelInputButton.TabIndex = 5
        Me.CancelInputButton.Text = "Cancel"
        '
        'InputDialog2
        '
        Me.AcceptButton = Me.OkButton
        Me.CancelButton = Me.CancelInputButton
        Me.ClientSize = New System.Drawing.Size(280, 105)
        Me.Controls.Add(Me.FirstLabel)
        Me.Controls.Add(Me.FirstInput)
        Me.Controls.Add(Me.SecondLabel)
        Me.Controls.Add(Me.SecondInput)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelInputButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InputDialog2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
