Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveExportForm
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
    Public WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Public WithEvents SaveButton As System.Windows.Forms.Button
    Public WithEvents FrameGroup As System.Windows.Forms.GroupBox
    Public WithEvents MailButton As System.Windows.Forms.Button
    Friend WithEvents CaptionLabel3 As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel2 As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel1 As System.Windows.Forms.Label
    Friend WithEvents ParamBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ParamBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ParamBox0 As System.Windows.Forms.TextBox
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
        Me.LogoPicture = New System.Windows.Forms.PictureBox
        Me.FrameGroup = New System.Windows.Forms.GroupBox
        Me.CaptionLabel1 = New System.Windows.Forms.Label
        Me.ParamBox0 = New System.Windows.Forms.TextBox
        Me.CaptionLabel2 = New System.Windows.Forms.Label
        Me.ParamBox1 = New System.Windows.Forms.TextBox
        Me.CaptionLabel3 = New System.Windows.Forms.Label
        Me.ParamBox2 = New System.Windows.Forms.TextBox
        Me.SaveButton = New System.Windows.Forms.Button
        Me.MailButton = New System.Windows.Forms.Button
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrameGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'LogoPicture
        '
        Me.LogoPicture.Location = New System.Drawing.Point(8, 8)
        Me.LogoPicture.Name = "LogoPicture"
        Me.LogoPicture.Size = New System.Drawing.Size(48, 48)
        '
        'FrameGroup: three captioned values
        '
        Me.FrameGroup.Controls.Add(Me.CaptionLabel1)
        Me.FrameGroup.Controls.Add(Me.ParamBox0)
        Me.FrameGroup.Controls.Add(Me.CaptionLabel2)
        Me.FrameGroup.Controls.Add(Me.ParamBox1)
        Me.FrameGroup.Controls.Add(Me.CaptionLabel3)
        Me.FrameGroup.Controls.Add(Me.ParamBox2)
        Me.FrameGroup.Location = New System.Drawing.Point(64, 8)
        Me.FrameGroup.Name = "FrameGroup"
        Me.FrameGroup.Size = New System.Drawing.Size(280, 100)
        Me.CaptionLabel1.Location = New System.Drawing.Point(8, 20)
        Me.CaptionLabel1.Name = "CaptionLabel1"
        Me.CaptionLabel1.Size = New System.Drawing.Size(90, 16)
        Me.ParamBox0.Location = New System.Drawing.Point(102, 18)
        Me.ParamBox0.Name = "ParamBox0"
        Me.ParamBox0.Size = New System.Drawing.Size(170, 20)
        Me.ParamBox0.TabIndex = 0
        Me.CaptionLabel2.Location = New System.Drawing.Point(8, 46)
        Me.CaptionLabel2.Name = "CaptionLabel2"
        Me.CaptionLabel2.Size = New System.Drawing.Size(90, 16)
        Me.ParamBox1.Location = New System.Drawing.Point(102, 44)
        Me.ParamBox1.Name = "ParamBox1"
        Me.ParamBox1.Size = New System.Drawing.Size(170, 20)
        Me.ParamBox1.TabIndex = 1
        Me.CaptionLabel3.Location = New System.Drawing.Point(8, 72)
        Me.CaptionLabel3.Name = "CaptionLabel3"
        Me.CaptionLabel3.Size = New System.Drawing.Size(90, 16)
        Me.ParamBox2.Location = New System.Drawing.Point(102, 70)
        Me.ParamBox2.Name = "ParamBox2"
        Me.ParamBox2.Size = New System.Drawing.Size(170, 20)
        Me.ParamBox2.TabIndex = 2
        '
        'SaveButton, MailButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(188, 116)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 3
        Me.SaveButton.Text = "Save..."
        Me.MailButton.Location = New System.Drawing.Point(269, 116)
        Me.MailButton.Name = "MailButton"
        Me.MailButton.Size = New System.Drawing.Size(75, 23)
        Me.MailButton.TabIndex = 4
        Me.MailButton.Text = "Mail..."
        '
        'SaveExportForm
        '
        Me.ClientSize = New System.Drawing.Size(352, 148)
        Me.Controls.Add(Me.LogoPicture)
        Me.Controls.Add(Me.FrameGroup)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.MailButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SaveExportForm"
        Me.ShowInTaskbar = False
        Me.Text = "Save"
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrameGroup.ResumeLayout(False)
        Me.FrameGroup.PerformLayout()
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
