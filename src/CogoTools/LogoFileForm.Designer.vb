Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogoFileForm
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Public WithEvents CommandButton As System.Windows.Forms.Button
    Public WithEvents FrameGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FileChooser As System.Windows.Forms.OpenFileDialog
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FileChooser = New System.Windows.Forms.OpenFileDialog
        Me.FrameGroup = New System.Windows.Forms.GroupBox
        Me.LogoPicture = New System.Windows.Forms.PictureBox
        Me.CommandButton = New System.Windows.Forms.Button
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FrameGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameGroup: the logo picture
        '
        Me.FrameGroup.Controls.Add(Me.LogoPicture)
        Me.FrameGroup.Location = New System.Drawing.Point(8, 8)
        Me.FrameGroup.Name = "FrameGroup"
        Me.FrameGroup.Size = New System.Drawing.Size(224, 136)
        Me.FrameGroup.Text = "Logo"
        Me.LogoPicture.Location = New System.Drawing.Point(8, 18)
        Me.LogoPicture.Name = "LogoPicture"
        Me.LogoPicture.Size = New System.Drawing.Size(208, 110)
        Me.LogoPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        '
        'CommandButton
        '
        Me.CommandButton.Location = New System.Drawing.Point(157, 152)
        Me.CommandButton.Name = "CommandButton"
        Me.CommandButton.Size = New System.Drawing.Size(75, 23)
        Me.CommandButton.TabIndex = 0
        Me.CommandButton.Text = "Browse..."
        '
        'LogoFileForm
        '
        Me.ClientSize = New System.Drawing.Size(240, 184)
        Me.Controls.Add(Me.FrameGroup)
        Me.Controls.Add(Me.CommandButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LogoFileForm"
        Me.ShowInTaskbar = False
        Me.Text = "Logo File"
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FrameGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
