Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class InputBoxForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Public _toolTip As System.Windows.Forms.ToolTip

    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MethodCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FirstInputBox As System.Windows.Forms.TextBox
    Friend WithEvents SecondInputBox As System.Windows.Forms.TextBox
    Friend WithEvents ThirdInputBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents SubStatusLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents RightOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents LeftOptionButton As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me._toolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.FileDialog = New System.Windows.Forms.OpenFileDialog
        Me.CaptionLabel = New System.Windows.Forms.Label
        Me.MethodCombo = New System.Windows.Forms.ComboBox
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.FirstInputBox = New System.Windows.Forms.TextBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.SecondInputBox = New System.Windows.Forms.TextBox
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.ThirdInputBox = New System.Windows.Forms.TextBox
        Me.SubStatusLabel = New System.Windows.Forms.Label
        Me.LeftOptionButton = New System.Windows.Forms.RadioButton
        Me.RightOptionButton = New System.Windows.Forms.RadioButton
        Me.OkButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'CaptionLabel
        '
        Me.CaptionLabel.Location = New System.Drawing.Point(12, 9)
        Me.CaptionLabel.Name = "CaptionLabel"
        Me.CaptionLabel.Size = New System.Drawing.Size(300, 13)
        '
        'MethodCombo
        '
        Me.MethodCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.MethodCombo.Location = New System.Drawing.Point(12, 28)
        Me.MethodCombo.Name = "MethodCombo"
        Me.MethodCombo.Size = New System.Drawing.Size(300, 21)
        Me.MethodCombo.TabIndex = 0
        '
        'FirstLabel
        '
        Me.FirstLabel.Location = New System.Drawing.Point(12, 61)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Size = New System.Drawing.Size(122, 13)
        '
        'FirstInputBox
        '
        Me.FirstInputBox.Location = New System.Drawing.Point(140, 58)
        Me.FirstInputBox.Name = "FirstInputBox"
        Me.FirstInputBox.Size = New System.Drawing.Size(172, 20)
        Me.FirstInputBox.TabIndex = 1
        '
        'SecondLabel
        '
        Me.SecondLabel.Location = New System.Drawing.Point(12, 87)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Size = New System.Drawing.Size(122, 13)
        '
        'SecondInputBox
        '
        Me.SecondInputBox.Location = New System.Drawing.Point(140, 84)
        Me.SecondInputBox.Name = "SecondInputBox"
        Me.SecondInputBox.Size = New System.Drawing.Size(172, 20)
        Me.SecondInputBox.TabIndex = 2
        '
        'ThirdLabel
        '
        Me.ThirdLabel.Location = New System.Drawing.Point(12, 113)
        Me.ThirdLabel.Name = "ThirdLabel"
        Me.ThirdLabel.Size = New System.Drawing.Size(122, 13)
        '
        'ThirdInputBox
        '
        Me.ThirdInputBox.Location = New System.Drawing.Point(140, 110)
        Me.ThirdInputBox.Name = "ThirdInputBox"
        Me.ThirdInputBox.Size = New System.Drawing.Size(172, 20)
        Me.ThirdInputBox.TabIndex = 3
        '
        'SubStatusLabel
        '
        Me.SubStatusLabel.Location = New System.Drawing.Point(12, 136)
        Me.SubStatusLabel.Name = "SubStatusLabel"
        Me.SubStatusLabel.Size = New System.Drawing.Size(300, 13)
        '
        'LeftOptionButton
        '
        Me.LeftOptionButton.AutoSize = True
        Me.LeftOptionButton.Location = New System.Drawing.Point(12, 156)
        Me.LeftOptionButton.Name = "LeftOptionButton"
        Me.LeftOptionButton.TabIndex = 4
        Me.LeftOptionButton.Text = "Left"
        '
        'RightOptionButton
        '
        Me.RightOptionButton.AutoSize = True
        Me.RightOptionButton.Location = New System.Drawing.Point(90, 156)
        Me.RightOptionButton.Name = "RightOptionButton"
        Me.RightOptionButton.TabIndex = 5
        Me.RightOptionButton.Text = "Right"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(237, 182)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 6
        Me.OkButton.Text = "OK"
        '
        'InputBoxForm
        '
        Me.AcceptButton = Me.OkButton
        Me.ClientSize = New System.Drawing.Size(324, 217)
        Me.Controls.Add(Me.CaptionLabel)
        Me.Controls.Add(Me.MethodCombo)
        Me.Controls.Add(Me.FirstLabel)
        Me.Controls.Add(Me.FirstInputBox)
        Me.Controls.Add(Me.SecondLabel)
        Me.Controls.Add(Me.SecondInputBox)
        Me.Controls.Add(Me.ThirdLabel)
        Me.Controls.Add(Me.ThirdInputBox)
        Me.Controls.Add(Me.SubStatusLabel)
        Me.Controls.Add(Me.LeftOptionButton)
        Me.Controls.Add(Me.RightOptionButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "InputBoxForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
