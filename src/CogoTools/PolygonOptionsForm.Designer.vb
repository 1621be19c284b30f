Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PolygonOptionsForm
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

    Private components As System.ComponentModel.IContainer

    Public ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents ConvertButton As System.Windows.Forms.Button
    Friend WithEvents LayerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OutSrefLabel As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents LayerLabel As System.Windows.Forms.Label
    Friend WithEvents MapSrefLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PolygonsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PgOption As System.Windows.Forms.RadioButton
    Friend WithEvents Pg1Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pg0Option As System.Windows.Forms.RadioButton
    Friend WithEvents PolygonActionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents AddPriorityCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PgSelLabel As System.Windows.Forms.Label
    Friend WithEvents PgAllLabel As System.Windows.Forms.Label
    Friend WithEvents PolylinesGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Pl2PgActionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents PolylineActionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PlSelLabel As System.Windows.Forms.Label
    Friend WithEvents PlAllLabel As System.Windows.Forms.Label
    Friend WithEvents Pl2Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pl1Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pl0Option As System.Windows.Forms.RadioButton
    Friend WithEvents BufferTextBox As System.Windows.Forms.TextBox
    Friend WithEvents BufferLabel As System.Windows.Forms.Label
    Friend WithEvents PointsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PntSelLabel As System.Windows.Forms.Label
    Friend WithEvents PntAllLabel As System.Windows.Forms.Label
    Friend WithEvents Pnt2Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pnt1Option As System.Windows.Forms.RadioButton
    Friend WithEvents Pnt0Option As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteCheckBox As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.FileDialog = New System.Windows.Forms.OpenFileDialog
        Me.LayerGroupBox = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.LayerLabel = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.TypeLabel = New System.Windows.Forms.Label
        Me.MapSrefLabel = New System.Windows.Forms.Label
        Me.OutSrefLabel = New System.Windows.Forms.Label
        Me.PolygonsGroup = New System.Windows.Forms.GroupBox
        Me.Pg0Option = New System.Windows.Forms.RadioButton
        Me.PgAllLabel = New System.Windows.Forms.Label
        Me.Pg1Option = New System.Windows.Forms.RadioButton
        Me.PgSelLabel = New System.Windows.Forms.Label
        Me.PgOption = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.PolygonActionCombo = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.AddPriorityCombo = New System.Windows.Forms.ComboBox
        Me.PolylinesGroup = New System.Windows.Forms.GroupBox
        Me.Pl0Option = New System.Windows.Forms.RadioButton
        Me.PlAllLabel = New System.Windows.Forms.Label
        Me.Pl1Option = New System.Windows.Forms.RadioButton
        Me.PlSelLabel = New System.Windows.Forms.Label
        Me.Pl2Option = New System.Windows.Forms.RadioButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.PolylineActionCombo = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Pl2PgActionCombo = New System.Windows.Forms.ComboBox
        Me.BufferLabel = New System.Windows.Forms.Label
        Me.BufferTextBox = New System.Windows.Forms.TextBox
        Me.PointsGroup = New System.Windows.Forms.GroupBox
        Me.Pnt0Option = New System.Windows.Forms.RadioButton
        Me.PntAllLabel = New System.Windows.Forms.Label
        Me.Pnt1Option = New System.Windows.Forms.RadioButton
        Me.PntSelLabel = New System.Windows.Forms.Label
        Me.Pnt2Option = New System.Windows.Forms.RadioButton
        Me.DeleteCheckBox = New System.Windows.Forms.CheckBox
        Me.ConvertButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.LayerGroupBox.SuspendLayout()
        Me.PolygonsGroup.SuspendLayout()
        Me.PolylinesGroup.SuspendLayout()
        Me.PointsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayerGroupBox: the target layer, its type and the spatial references
        '
        Me.LayerGroupBox.Controls.Add(Me.Label2)
        Me.LayerGroupBox.Controls.Add(Me.LayerLabel)
        Me.LayerGroupBox.Controls.Add(Me.Label3)
        Me.LayerGroupBox.Controls.Add(Me.TypeLabel)
        Me.LayerGroupBox.Controls.Add(Me.MapSrefLabel)
        Me.LayerGroupBox.Controls.Add(Me.OutSrefLabel)
        Me.LayerGroupBox.Location = New System.Drawing.Point(8, 8)
        Me.LayerGroupBox.Name = "LayerGroupBox"
        Me.LayerGroupBox.Size = New System.Drawing.Size(384, 92)
        Me.LayerGroupBox.Text = "Target layer"
        Me.Label2.Location = New System.Drawing.Point(8, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 16)
        Me.Label2.Text = "Layer"
        Me.LayerLabel.Location = New System.Drawing.Point(72, 20)
        Me.LayerLabel.Name = "LayerLabel"
        Me.LayerLabel.Size = New System.Drawing.Size(200, 16)
        Me.Label3.Location = New System.Drawing.Point(280, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 16)
        Me.Label3.Text = "Type"
        Me.TypeLabel.Location = New System.Drawing.Point(316, 20)
        Me.TypeLabel.Name = "TypeLabel"
        Me.TypeLabel.Size = New System.Drawing.Size(60, 16)
        Me.MapSrefLabel.Location = New System.Drawing.Point(8, 44)
        Me.MapSrefLabel.Name = "MapSrefLabel"
        Me.MapSrefLabel.Size = New System.Drawing.Size(368, 16)
        Me.OutSrefLabel.Location = New System.Drawing.Point(8, 66)
        Me.OutSrefLabel.Name = "OutSrefLabel"
        Me.OutSrefLabel.Size = New System.Drawing.Size(368, 16)
        '
        'PolygonsGroup: all, selected or no polygon graphics, with their counts
        '
        Me.PolygonsGroup.Controls.Add(Me.Pg0Option)
        Me.PolygonsGroup.Controls.Add(Me.PgAllLabel)
        Me.PolygonsGroup.Controls.Add(Me.Pg1Option)
        Me.PolygonsGroup.Controls.Add(Me.PgSelLabel)
        Me.PolygonsGroup.Controls.Add(Me.PgOption)
        Me.PolygonsGroup.Controls.Add(Me.Label4)
        Me.PolygonsGroup.Controls.Add(Me.PolygonActionCombo)
        Me.PolygonsGroup.Controls.Add(Me.Label5)
        Me.PolygonsGroup.Controls.Add(Me.AddPriorityCombo)
        Me.PolygonsGroup.Location = New System.Drawing.Point(8, 104)
        Me.PolygonsGroup.Name = "PolygonsGroup"
        Me.PolygonsGroup.Size = New System.Drawing.Size(384, 100)
        Me.PolygonsGroup.Text = "Polygon graphics"
        Me.Pg0Option.Checked = True
        Me.Pg0Option.Location = New System.Drawing.Point(8, 18)
        Me.Pg0Option.Name = "Pg0Option"
        Me.Pg0Option.Size = New System.Drawing.Size(70, 20)
        Me.Pg0Option.TabStop = True
        Me.Pg0Option.Text = "All"
        Me.PgAllLabel.Location = New System.Drawing.Point(80, 20)
        Me.PgAllLabel.Name = "PgAllLabel"
        Me.PgAllLabel.Size = New System.Drawing.Size(50, 16)
        Me.Pg1Option.Location = New System.Drawing.Point(8, 42)
        Me.Pg1Option.Name = "Pg1Option"
        Me.Pg1Option.Size = New System.Drawing.Size(70, 20)
        Me.Pg1Option.Text = "Selected"
        Me.PgSelLabel.Location = New System.Drawing.Point(80, 44)
        Me.PgSelLabel.Name = "PgSelLabel"
        Me.PgSelLabel.Size = New System.Drawing.Size(50, 16)
        Me.PgOption.Location = New System.Drawing.Point(8, 66)
        Me.PgOption.Name = "PgOption"
        Me.PgOption.Size = New System.Drawing.Size(70, 20)
        Me.PgOption.Text = "None"
        Me.Label4.Location = New System.Drawing.Point(136, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 16)
        Me.Label4.Text = "Action"
        Me.PolygonActionCombo.Location = New System.Drawing.Point(200, 16)
        Me.PolygonActionCombo.Name = "PolygonActionCombo"
        Me.PolygonActionCombo.Size = New System.Drawing.Size(176, 21)
        Me.Label5.Location = New System.Drawing.Point(136, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 16)
        Me.Label5.Text = "Priority"
        Me.AddPriorityCombo.Location = New System.Drawing.Point(200, 42)
        Me.AddPriorityCombo.Name = "AddPriorityCombo"
        Me.AddPriorityCombo.Size = New System.Drawing.Size(176, 21)
        '
        'PolylinesGroup: all, selected or no line graphics, with their counts
        '
        Me.PolylinesGroup.Controls.Add(Me.Pl0Option)
        Me.PolylinesGroup.Controls.Add(Me.PlAllLabel)
        Me.PolylinesGroup.Controls.Add(Me.Pl1Option)
        Me.PolylinesGroup.Controls.Add(Me.PlSelLabel)
        Me.PolylinesGroup.Controls.Add(Me.Pl2Option)
        Me.PolylinesGroup.Controls.Add(Me.Label6)
        Me.PolylinesGroup.Controls.Add(Me.PolylineActionCombo)
        Me.PolylinesGroup.Controls.Add(Me.Label7)
        Me.PolylinesGroup.Controls.Add(Me.Pl2PgActionCombo)
        Me.PolylinesGroup.Controls.Add(Me.BufferLabel)
        Me.PolylinesGroup.Controls.Add(Me.BufferTextBox)
        Me.PolylinesGroup.Location = New System.Drawing.Point(8, 208)
        Me.PolylinesGroup.Name = "PolylinesGroup"
        Me.PolylinesGroup.Size = New System.Drawing.Size(384, 100)
        Me.PolylinesGroup.Text = "Line graphics"
        Me.Pl0Option.Checked = True
        Me.Pl0Option.Location = New System.Drawing.Point(8, 18)
        Me.Pl0Option.Name = "Pl0Option"
        Me.Pl0Option.Size = New System.Drawing.Size(70, 20)
        Me.Pl0Option.TabStop = True
        Me.Pl0Option.Text = "All"
        Me.PlAllLabel.Location = New System.Drawing.Point(80, 20)
        Me.PlAllLabel.Name = "PlAllLabel"
        Me.PlAllLabel.Size = New System.Drawing.Size(50, 16)
        Me.Pl1Option.Location = New System.Drawing.Point(8, 42)
        Me.Pl1Option.Name = "Pl1Option"
        Me.Pl1Option.Size = New System.Drawing.Size(70, 20)
        Me.Pl1Option.Text = "Selected"
        Me.PlSelLabel.Location = New System.Drawing.Point(80, 44)
        Me.PlSelLabel.Name = "PlSelLabel"
        Me.PlSelLabel.Size = New System.Drawing.Size(50, 16)
        Me.Pl2Option.Location = New System.Drawing.Point(8, 66)
        Me.Pl2Option.Name = "Pl2Option"
        Me.Pl2Option.Size = New System.Drawing.Size(70, 20)
        Me.Pl2Option.Text = "None"
        Me.Label6.Location = New System.Drawing.Point(136, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 16)
        Me.Label6.Text = "Action"
        Me.PolylineActionCombo.Location = New System.Drawing.Point(200, 16)
        Me.PolylineActionCombo.Name = "PolylineActionCombo"
        Me.PolylineActionCombo.Size = New System.Drawing.Size(176, 21)
        Me.Label7.Location = New System.Drawing.Point(136, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 16)
        Me.Label7.Text = "To polygon"
        Me.Pl2PgActionCombo.Location = New System.Drawing.Point(200, 42)
        Me.Pl2PgActionCombo.Name = "Pl2PgActionCombo"
        Me.Pl2PgActionCombo.Size = New System.Drawing.Size(176, 21)
        Me.BufferLabel.Location = New System.Drawing.Point(136, 72)
        Me.BufferLabel.Name = "BufferLabel"
        Me.BufferLabel.Size = New System.Drawing.Size(60, 16)
        Me.BufferLabel.Text = "Buffer"
        Me.BufferTextBox.Location = New System.Drawing.Point(200, 68)
        Me.BufferTextBox.Name = "BufferTextBox"
        Me.BufferTextBox.Size = New System.Drawing.Size(80, 20)
        '
        'PointsGroup: all, selected or no point graphics, with their counts
        '
        Me.PointsGroup.Controls.Add(Me.Pnt0Option)
        Me.PointsGroup.Controls.Add(Me.PntAllLabel)
        Me.PointsGroup.Controls.Add(Me.Pnt1Option)
        Me.PointsGroup.Controls.Add(Me.PntSelLabel)
        Me.PointsGroup.Controls.Add(Me.Pnt2Option)
        Me.PointsGroup.Location = New System.Drawing.Point(8, 312)
        Me.PointsGroup.Name = "PointsGroup"
        Me.PointsGroup.Size = New System.Drawing.Size(384, 92)
        Me.PointsGroup.Text = "Point graphics"
        Me.Pnt0Option.Checked = True
        Me.Pnt0Option.Location = New System.Drawing.Point(8, 18)
        Me.Pnt0Option.Name = "Pnt0Option"
        Me.Pnt0Option.Size = New System.Drawing.Size(70, 20)
        Me.Pnt0Option.TabStop = True
        Me.Pnt0Option.Text = "All"
        Me.PntAllLabel.Location = New System.Drawing.Point(80, 20)
        Me.PntAllLabel.Name = "PntAllLabel"
        Me.PntAllLabel.Size = New System.Drawing.Size(50, 16)
        Me.Pnt1Option.Location = New System.Drawing.Point(8, 42)
        Me.Pnt1Option.Name = "Pnt1Option"
        Me.Pnt1Option.Size = New System.Drawing.Size(70, 20)
        Me.Pnt1Option.Text = "Selected"
        Me.PntSelLabel.Location = New System.Drawing.Point(80, 44)
        Me.PntSelLabel.Name = "PntSelLabel"
        Me.PntSelLabel.Size = New System.Drawing.Size(50, 16)
        Me.Pnt2Option.Location = New System.Drawing.Point(8, 66)
        Me.Pnt2Option.Name = "Pnt2Option"
        Me.Pnt2Option.Size = New System.Drawing.Size(70, 20)
        Me.Pnt2Option.Text = "None"
        '
        'DeleteCheckBox, ConvertButton, CloseButton
        '
        Me.DeleteCheckBox.Location = New System.Drawing.Point(8, 412)
        Me.DeleteCheckBox.Name = "DeleteCheckBox"
        Me.DeleteCheckBox.Size = New System.Drawing.Size(220, 20)
        Me.DeleteCheckBox.Text = "Delete converted graphics"
        Me.ConvertButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ConvertButton.Location = New System.Drawing.Point(236, 410)
        Me.ConvertButton.Name = "ConvertButton"
        Me.ConvertButton.Size = New System.Drawing.Size(75, 23)
        Me.ConvertButton.TabIndex = 0
        Me.ConvertButton.Text = "Convert"
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(317, 410)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "Close"
        '
        'PolygonOptionsForm
        '
        Me.AcceptButton = Me.ConvertButton
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(400, 442)
        Me.Controls.Add(Me.LayerGroupBox)
        Me.Controls.Add(Me.PolygonsGroup)
        Me.Controls.Add(Me.PolylinesGroup)
        Me.Controls.Add(Me.PointsGroup)
        Me.Controls.Add(Me.DeleteCheckBox)
        Me.Controls.Add(Me.ConvertButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PolygonOptionsForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Graphics to Shapes"
        Me.LayerGroupBox.ResumeLayout(False)
        Me.PolygonsGroup.ResumeLayout(False)
        Me.PolylinesGroup.ResumeLayout(False)
        Me.PolylinesGroup.PerformLayout()
        Me.PointsGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
