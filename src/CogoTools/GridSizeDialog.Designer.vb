Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridSizeDialog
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CmdClose As System.Windows.Forms.Button
    Friend WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtRows As System.Windows.Forms.TextBox
    Friend WithEvents TxtCols As System.Windows.Forms.TextBox
    Friend WithEvents TxtRowOffset As System.Windows.Forms.TextBox
    Friend WithEvents TxtColOffset As System.Windows.Forms.TextBox
    Friend WithEvents Picture1 As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.TxtRows = New System.Windows.Forms.TextBox
        Me.TxtCols = New System.Windows.Forms.TextBox
        Me.TxtRowOffset = New System.Windows.Forms.TextBox
        Me.TxtColOffset = New System.Windows.Forms.TextBox
        Me.CmdOK = New System.Windows.Forms.Button
        Me.CmdClose = New System.Windows.Forms.Button
        Me.Picture1 = New System.Windows.Forms.PictureBox
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Grid size"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Rows:"
        '
        'TxtRows
        '
        Me.TxtRows.Location = New System.Drawing.Point(110, 30)
        Me.TxtRows.Name = "TxtRows"
        Me.TxtRows.Size = New System.Drawing.Size(80, 20)
        Me.TxtRows.TabIndex = 0
        Me.TxtRows.Text = "2"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Columns:"
        '
        'TxtCols
        '
        Me.TxtCols.Location = New System.Drawing.Point(110, 56)
        Me.TxtCols.Name = "TxtCols"
        Me.TxtCols.Size = New System.Drawing.Size(80, 20)
        Me.TxtCols.TabIndex = 1
        Me.TxtCols.Text = "2"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Offsets"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Row offset:"
        '
        'TxtRowOffset
        '
        Me.TxtRowOffset.Location = New System.Drawing.Point(110, 109)
        Me.TxtRowOffset.Name = "TxtRowOffset"
        Me.TxtRowOffset.Size = New System.Drawing.Size(80, 20)
        Me.TxtRowOffset.TabIndex = 2
        Me.TxtRowOffset.Text = "0"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 138)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Column offset:"
        '
        'TxtColOffset
        '
        Me.TxtColOffset.Location = New System.Drawing.Point(110, 135)
        Me.TxtColOffset.Name = "TxtColOffset"
        Me.TxtColOffset.Size = New System.Drawing.Size(80, 20)
        Me.TxtColOffset.TabIndex = 3
        Me.TxtColOffset.Text = "0"
        '
        'Picture1
        '
        Me.Picture1.Image = CogoTools.ToolImageResources.array_big2
        Me.Picture1.Location = New System.Drawing.Point(206, 30)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.Size = New System.Drawing.Size(96, 96)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Picture1.TabStop = False
        '
        'CmdOK
        '
        Me.CmdOK.Location = New System.Drawing.Point(146, 172)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(75, 23)
        Me.CmdOK.TabIndex = 4
        Me.CmdOK.Text = "OK"
        '
        'CmdClose
        '
        Me.CmdClose.Location = New System.Drawing.Point(227, 172)
        Me.CmdClose.Name = "CmdClose"
        Me.CmdClose.Size = New System.Drawing.Size(75, 23)
        Me.CmdClose.TabIndex = 5
        Me.CmdClose.Text = "Close"
        '
        'GridSizeDialog
        '
        Me.AcceptButton = Me.CmdOK
        Me.CancelButton = Me.CmdClose
        Me.ClientSize = New System.Drawing.Size(314, 207)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtRows)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtCols)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtRowOffset)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtColOffset)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.CmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GridSizeDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
