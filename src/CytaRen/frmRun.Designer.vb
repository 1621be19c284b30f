Imports CogoTools

Namespace CytaRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRun
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ProgressControl = New System.Windows.Forms.ProgressBar
        Me.ProgressLabel = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.CancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ProgressControl
        '
        Me.ProgressControl.Location = New System.Drawing.Point(12, 112)
        Me.ProgressControl.Name = StringTable.GetString(13469)
        Me.ProgressControl.Size = New System.Drawing.Size(272, 23)
        Me.ProgressControl.TabIndex = 2
        '
        'ProgressLabel
        '
        Me.ProgressLabel.Location = New System.Drawing.Point(12, 90)
        Me.ProgressLabel.Name = StringTable.GetString(13478)
        Me.ProgressLabel.Size = New System.Drawing.Size(272, 13)
        Me.ProgressLabel.TabIndex = 3
        Me.ProgressLabel.Text = StringTable.GetString(13501)
        Me.ProgressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Font = New System.Drawing.Font(StringTable.GetString(13518), 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 60)
        Me.DescriptionLabel.Name = StringTable.GetString(13559)
        Me.DescriptionLabel.Size = New System.Drawing.Size(272, 20)
        Me.DescriptionLabel.TabIndex = 4
        Me.DescriptionLabel.Text = StringTable.GetString(13588)
        Me.DescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(115, 150)
        Me.CancelButton.Name = StringTable.GetString(13611)
        Me.CancelButton.Size = New System.Drawing.Size(76, 23)
        Me.CancelButton.TabIndex = 5
        Me.CancelButton.Text = StringTable.GetString(13630)
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'frmRun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 186)
        Me.ControlBox = False
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.ProgressLabel)
        Me.Controls.Add(Me.ProgressControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(306, 222)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(306, 222)
        Me.Name = StringTable.GetString(13643)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = StringTable.GetString(13656)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressControl As System.Windows.Forms.ProgressBar
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CancelButton As System.Windows.Forms.Button
End Class
End Namespace
