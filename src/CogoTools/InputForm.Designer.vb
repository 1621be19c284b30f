Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputForm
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

    Friend WithEvents FirstInput As System.Windows.Forms.TextBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents SecondInput As System.Windows.Forms.TextBox
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdInput As System.Windows.Forms.TextBox
    Friend WithEvents OptionGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Option3 As System.Windows.Forms.RadioButton
    Friend WithEvents Option5 As System.Windows.Forms.RadioButton
    Friend WithEvents Option4 As System.Windows.Forms.RadioButton
    Friend WithEvents Option2 As System.Windows.Forms.RadioButton
    Friend WithEvents Option1 As System.Windows.Forms.RadioButton

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.FirstInput = New System.Windows.Forms.TextBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.SecondInput = New System.Windows.Forms.TextBox
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.ThirdInput = New System.Windows.Forms.TextBox
        Me.OptionGroup = New System.Windows.Forms.GroupBox
        Me.Option1 = New System.Windows.Forms.RadioButton
        Me.Option2 = New System.Windows.Forms.RadioButton
        Me.Option3 = New System.Windows.Forms.RadioButton
        Me.Option4 = New System.Windows.Forms.RadioButton
        Me.Option5 = New System.Windows.Forms.RadioButton
        Me.OkButton = New System.Windows.Forms.Button
        Me.OptionGroup.SuspendLayout()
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
        'ThirdLabel
        '
        Me.ThirdLabel.Location = New System.Drawing.Point(12, 67)
        Me.ThirdLabel.Name = "ThirdLabel"
        Me.ThirdLabel.Size = New System.Drawing.Size(130, 20)
        Me.ThirdLabel.TabIndex = 4
        '
        'ThirdInput
        '
        Me.ThirdInput.Location = New System.Drawing.Point(148, 64)
        Me.ThirdInput.Name = "ThirdInput"
        Me.ThirdInput.Size = New System.Drawing.Size(120, 20)
        Me.ThirdInput.TabIndex = 5
        '
        'Option1
        '
        Me.Option1.Location = New System.Drawing.Point(10, 18)
        Me.Option1.Name = "Option1"
        Me.Option1.Size = New System.Drawing.Size(236, 20)
        Me.Option1.TabIndex = 0
        '
        'Option2
        '
        Me.Option2.Location = New System.Drawing.Point(10, 40)
        Me.Option2.Name = "Option2"
        Me.Option2.Size = New System.Drawing.Size(236, 20)
        Me.Option2.TabIndex = 1
        '
        'Option3
        '
        Me.Option3.Location = New System.Drawing.Point(10, 62)
        Me.Option3.Name = "Option3"
        Me.Option3.Size = New System.Drawing.Size(236, 20)
        Me.Option3.TabIndex = 2
        '
        'Option4
        '
        Me.Option4.Location = New System.Drawing.Point(10, 84)
        Me.Option4.Name = "Option4"
        Me.Option4.Size = New System.Drawing.Size(236, 20)
        Me.Option4.TabIndex = 3
        '
        'Option5
        '
        Me.Option5.Location = New System.Drawing.Point(10, 106)
        Me.Option5.Name = "Option5"
        Me.Option5.Size = New System.Drawing.Size(236, 20)
        Me.Option5.TabIndex = 4
        '
        'OptionGroup
        '
        Me.OptionGroup.Controls.Add(Me.Option1)
        Me.OptionGroup.Controls.Add(Me.Option2)
        Me.OptionGroup.Controls.Add(Me.Option3)
        Me.OptionGroup.Controls.Add(Me.Option4)
        Me.OptionGroup.Controls.Add(Me.Option5)
        Me.OptionGroup.Location = New System.Drawing.Point(12, 92)
        Me.OptionGroup.Name = "OptionGroup"
        Me.OptionGroup.Size = New System.Drawing.Size(256, 134)
        Me.OptionGroup.TabIndex = 6
        Me.OptionGroup.TabStop = False
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(193, 234)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 7
        Me.OkButton.Text = "OK"
        '
        'InputForm
        '
        Me.ClientSize = New System.Drawing.Size(280, 269)
        Me.Controls.Add(Me.FirstLabel)
        Me.Controls.Add(Me.FirstInput)
        Me.Controls.Add(Me.SecondLabel)
        Me.Controls.Add(Me.SecondInput)
        Me.Controls.Add(Me.ThirdLabel)
        Me.Controls.Add(Me.ThirdInput)
        Me.Controls.Add(Me.OptionGroup)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InputForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.OptionGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
