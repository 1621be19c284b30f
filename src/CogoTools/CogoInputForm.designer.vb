Namespace CogoTools
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class CogoInputForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents Value1TextBox As System.Windows.Forms.TextBox
        Friend WithEvents OkButton As System.Windows.Forms.Button
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents Value2TextBox As System.Windows.Forms.TextBox
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents Value3TextBox As System.Windows.Forms.TextBox

        'NOTE: The following procedure is required by the Windows Form Designer
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Label1 = New System.Windows.Forms.Label
            Me.Value1TextBox = New System.Windows.Forms.TextBox
            Me.Label2 = New System.Windows.Forms.Label
            Me.Value2TextBox = New System.Windows.Forms.TextBox
            Me.Label3 = New System.Windows.Forms.Label
            Me.Value3TextBox = New System.Windows.Forms.TextBox
            Me.OkButton = New System.Windows.Forms.Button
            Me.SuspendLayout()
            '
            'Label1
            '
            Me.Label1.Location = New System.Drawing.Point(12, 15)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(120, 13)
            '
            'Value1TextBox
            '
            Me.Value1TextBox.Location = New System.Drawing.Point(138, 12)
            Me.Value1TextBox.Name = "Value1TextBox"
            Me.Value1TextBox.Size = New System.Drawing.Size(110, 20)
            Me.Value1TextBox.TabIndex = 0
            '
            'Label2
            '
            Me.Label2.Location = New System.Drawing.Point(12, 41)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(120, 13)
            '
            'Value2TextBox
            '
            Me.Value2TextBox.Location = New System.Drawing.Point(138, 38)
            Me.Value2TextBox.Name = "Value2TextBox"
            Me.Value2TextBox.Size = New System.Drawing.Size(110, 20)
            Me.Value2TextBox.TabIndex = 1
            '
            'Label3
            '
            Me.Label3.Location = New System.Drawing.Point(12, 67)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(120, 13)
            '
            'Value3TextBox
            '
            Me.Value3TextBox.Location = New System.Drawing.Point(138, 64)
            Me.Value3TextBox.Name = "Value3TextBox"
            Me.Value3TextBox.Size = New System.Drawing.Size(110, 20)
            Me.Value3TextBox.TabIndex = 2
            '
            'OkButton
            '
            Me.OkButton.Location = New System.Drawing.Point(173, 94)
            Me.OkButton.Name = "OkButton"
            Me.OkButton.Size = New System.Drawing.Size(75, 23)
            Me.OkButton.TabIndex = 3
            Me.OkButton.Text = "OK"
            '
            'CogoInputForm
            '
            Me.ClientSize = New System.Drawing.Size(260, 129)
            Me.Controls.Add(Me.Label1)
            Me.Controls.Add(Me.Value1TextBox)
            Me.Controls.Add(Me.Label2)
            Me.Controls.Add(Me.Value2TextBox)
            Me.Controls.Add(Me.Label3)
            Me.Controls.Add(Me.Value3TextBox)
            Me.Controls.Add(Me.OkButton)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "CogoInputForm"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

    End Class
End Namespace
