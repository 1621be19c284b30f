Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServerSettingsForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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
    Public WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Public WithEvents TestButton As System.Windows.Forms.Button
    Public WithEvents SettingsGroupBox As System.Windows.Forms.GroupBox
    Public WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents TcpPortTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ServerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MainPanel As System.Windows.Forms.Panel
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents ResultLabel As System.Windows.Forms.Label
    Public WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainPanel = New System.Windows.Forms.Panel
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox
        Me.SettingsGroupBox = New System.Windows.Forms.GroupBox
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.ServerTextBox = New System.Windows.Forms.TextBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.TcpPortTextBox = New System.Windows.Forms.TextBox
        Me.TestButton = New System.Windows.Forms.Button
        Me.ResetButton = New System.Windows.Forms.Button
        Me.ResultLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainPanel.SuspendLayout()
        Me.SettingsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainPanel: the title band
        '
        Me.MainPanel.BackColor = System.Drawing.Color.White
        Me.MainPanel.Controls.Add(Me.TitleLabel)
        Me.MainPanel.Controls.Add(Me.DescriptionLabel)
        Me.MainPanel.Controls.Add(Me.LogoPictureBox)
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.Size = New System.Drawing.Size(340, 48)
        Me.TitleLabel.Font = New System.Drawing.Font(Me.TitleLabel.Font, System.Drawing.FontStyle.Bold)
        Me.TitleLabel.Location = New System.Drawing.Point(8, 6)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(280, 18)
        Me.TitleLabel.Text = "Server"
        Me.DescriptionLabel.Location = New System.Drawing.Point(8, 26)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(280, 16)
        Me.LogoPictureBox.Location = New System.Drawing.Point(296, 8)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(32, 32)
        '
        'SettingsGroupBox: the server's name and TCP port
        '
        Me.SettingsGroupBox.Controls.Add(Me.FirstLabel)
        Me.SettingsGroupBox.Controls.Add(Me.ServerTextBox)
        Me.SettingsGroupBox.Controls.Add(Me.SecondLabel)
        Me.SettingsGroupBox.Controls.Add(Me.TcpPortTextBox)
        Me.SettingsGroupBox.Controls.Add(Me.TestButton)
        Me.SettingsGroupBox.Controls.Add(Me.ResetButton)
        Me.SettingsGroupBox.Controls.Add(Me.ResultLabel)
        Me.SettingsGroupBox.Location = New System.Drawing.Point(8, 56)
        Me.SettingsGroupBox.Name = "SettingsGroupBox"
        Me.SettingsGroupBox.Size = New System.Drawing.Size(324, 128)
        Me.SettingsGroupBox.Text = "Settings"
        Me.FirstLabel.Location = New System.Drawing.Point(8, 22)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Size = New System.Drawing.Size(80, 16)
        Me.FirstLabel.Text = "Server"
        Me.ServerTextBox.Location = New System.Drawing.Point(92, 18)
        Me.ServerTextBox.Name = "ServerTextBox"
        Me.ServerTextBox.Size = New System.Drawing.Size(224, 20)
        Me.ServerTextBox.TabIndex = 0
        Me.SecondLabel.Location = New System.Drawing.Point(8, 48)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Size = New System.Drawing.Size(80, 16)
        Me.SecondLabel.Text = "TCP port"
        Me.TcpPortTextBox.Location = New System.Drawing.Point(92, 44)
        Me.TcpPortTextBox.Name = "TcpPortTextBox"
        Me.TcpPortTextBox.Size = New System.Drawing.Size(80, 20)
        Me.TcpPortTextBox.TabIndex = 1
        Me.TestButton.Location = New System.Drawing.Point(8, 72)
        Me.TestButton.Name = "TestButton"
        Me.TestButton.Size = New System.Drawing.Size(75, 23)
        Me.TestButton.TabIndex = 2
        Me.TestButton.Text = "Test"
        Me.ResetButton.Location = New System.Drawing.Point(88, 72)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(75, 23)
        Me.ResetButton.TabIndex = 3
        Me.ResetButton.Text = "Reset"
        Me.ResultLabel.Location = New System.Drawing.Point(8, 102)
        Me.ResultLabel.Name = "ResultLabel"
        Me.ResultLabel.Size = New System.Drawing.Size(308, 16)
        '
        'OkButton, CancelButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(176, 192)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 4
        Me.OkButton.Text = "OK"
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(257, 192)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 5
        Me.CancelButton.Text = "Cancel"
        '
        'ServerSettingsForm
        '
        Me.AcceptButton = Me.OkButton
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(340, 224)
        Me.Controls.Add(Me.MainPanel)
        Me.Controls.Add(Me.SettingsGroupBox)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ServerSettingsForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Server Settings"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainPanel.ResumeLayout(False)
        Me.SettingsGroupBox.ResumeLayout(False)
        Me.SettingsGroupBox.PerformLayout()
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
