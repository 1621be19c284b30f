Imports CogoTools

Namespace CytaRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmETGTCommand
    Inherits System.Windows.Forms.Form

    'Form sovrascrive il metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RunButton = New System.Windows.Forms.Button
        Me.RunPanel = New System.Windows.Forms.Panel
        Me.ToolPanel = New System.Windows.Forms.Panel
        Me.ToolPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'RunButton
        '
        Me.RunButton.AutoSize = True
        Me.RunButton.BackgroundImage = ToolImageResources.etgt_cp1
        Me.RunButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RunButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RunButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.RunButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RunButton.Font = New System.Drawing.Font(StringTable.GetString(106712), 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RunButton.ForeColor = System.Drawing.SystemColors.Control
        Me.RunButton.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.RunButton.Location = New System.Drawing.Point(23, 25)
        Me.RunButton.Margin = New System.Windows.Forms.Padding(0)
        Me.RunButton.Name = StringTable.GetString(127219)
        Me.RunButton.Size = New System.Drawing.Size(43, 23)
        Me.RunButton.TabIndex = 0
        Me.RunButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RunButton.UseVisualStyleBackColor = True
        '
        'RunPanel
        '
        Me.RunPanel.BackgroundImage = ToolImageResources.etgt_cp1
        Me.RunPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.RunPanel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RunPanel.Location = New System.Drawing.Point(219, 21)
        Me.RunPanel.Name = StringTable.GetString(127240)
        Me.RunPanel.Size = New System.Drawing.Size(42, 21)
        Me.RunPanel.TabIndex = 3
        Me.RunPanel.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'ToolPanel: the panel ETOpenSettingsDialog hands to ArcMap for its toolbar; it holds RunPanel
        '
        Me.ToolPanel.Controls.Add(Me.RunPanel)
        Me.ToolPanel.Location = New System.Drawing.Point(219, 21)
        Me.ToolPanel.Name = "ToolPanel"
        Me.ToolPanel.Size = New System.Drawing.Size(42, 21)
        Me.ToolPanel.TabIndex = 4
        '
        'frmETGTCommand
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(320, 92)
        Me.Controls.Add(Me.ToolPanel)
        Me.Controls.Add(Me.RunButton)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font(StringTable.GetString(106712), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(3, 24)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.GetString(127253)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = StringTable.GetString(127282)
        Me.ToolTip1.SetToolTip(Me, StringTable.GetString(127299))
        Me.ToolPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents RunButton As System.Windows.Forms.Button
    Friend WithEvents RunPanel As System.Windows.Forms.Panel
    Friend WithEvents ToolPanel As System.Windows.Forms.Panel
End Class
End Namespace
