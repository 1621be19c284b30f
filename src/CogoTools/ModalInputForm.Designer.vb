Namespace CogoTools
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class ModalInputForm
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

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.InputTextBox = New System.Windows.Forms.TextBox
            Me.OkButton = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'InputTextBox
            '
            Me.InputTextBox.Location = New System.Drawing.Point(12, 12)
            Me.InputTextBox.Name = "InputTextBox"
            Me.InputTextBox.Size = New System.Drawing.Size(236, 20)
            Me.InputTextBox.TabIndex = 0
            '
            'OkButton
            '
            Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.OkButton.Location = New System.Drawing.Point(173, 42)
            Me.OkButton.Name = "OkButton"
            Me.OkButton.Size = New System.Drawing.Size(75, 23)
            Me.OkButton.TabIndex = 1
            Me.OkButton.Text = "OK"
            '
            'ModalInputForm
            '
            Me.AcceptButton = Me.OkButton
            Me.ClientSize = New System.Drawing.Size(260, 77)
            Me.Controls.Add(Me.InputTextBox)
            Me.Controls.Add(Me.OkButton)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ModalInputForm"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

        Friend WithEvents InputTextBox As System.Windows.Forms.TextBox
        Friend WithEvents OkButton As System.Windows.Forms.Button
    End Class
End Namespace
