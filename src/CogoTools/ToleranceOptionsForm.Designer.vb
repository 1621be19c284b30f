Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToleranceOptionsForm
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

    Private components As System.ComponentModel.IContainer

    Friend WithEvents FirstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents LeftOption As System.Windows.Forms.RadioButton
    Friend WithEvents SecondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PercentOption As System.Windows.Forms.RadioButton
    Friend WithEvents AreaOption As System.Windows.Forms.RadioButton
    Friend WithEvents BottomOption As System.Windows.Forms.RadioButton
    Friend WithEvents RightOption As System.Windows.Forms.RadioButton
    Friend WithEvents TopOption As System.Windows.Forms.RadioButton
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents TolLabel As System.Windows.Forms.Label
    Friend WithEvents FifthLabel As System.Windows.Forms.Label
    Friend WithEvents UnitsInCombo As System.Windows.Forms.ComboBox
    Friend WithEvents TotAreaLabel As System.Windows.Forms.Label
    Friend WithEvents UnitsLabel As System.Windows.Forms.Label
    Friend WithEvents RequiredTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PrecisionTextBox As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.FirstGroup = New System.Windows.Forms.GroupBox
        Me.LeftOption = New System.Windows.Forms.RadioButton
        Me.RightOption = New System.Windows.Forms.RadioButton
        Me.BottomOption = New System.Windows.Forms.RadioButton
        Me.TopOption = New System.Windows.Forms.RadioButton
        Me.SecondGroup = New System.Windows.Forms.GroupBox
        Me.AreaOption = New System.Windows.Forms.RadioButton
        Me.PercentOption = New System.Windows.Forms.RadioButton
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.TotAreaLabel = New System.Windows.Forms.Label
        Me.UnitsLabel = New System.Windows.Forms.Label
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.RequiredTextBox = New System.Windows.Forms.TextBox
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.UnitsInCombo = New System.Windows.Forms.ComboBox
        Me.TolLabel = New System.Windows.Forms.Label
        Me.PrecisionTextBox = New System.Windows.Forms.TextBox
        Me.FifthLabel = New System.Windows.Forms.Label
        Me.FirstGroup.SuspendLayout()
        Me.SecondGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'FirstGroup: the side the split line starts from
        '
        Me.FirstGroup.Controls.Add(Me.LeftOption)
        Me.FirstGroup.Controls.Add(Me.RightOption)
        Me.FirstGroup.Controls.Add(Me.BottomOption)
        Me.FirstGroup.Controls.Add(Me.TopOption)
        Me.FirstGroup.Location = New System.Drawing.Point(8, 8)
        Me.FirstGroup.Name = "FirstGroup"
        Me.FirstGroup.Size = New System.Drawing.Size(136, 116)
        Me.FirstGroup.Text = "Start from"
        Me.LeftOption.Checked = True
        Me.LeftOption.Location = New System.Drawing.Point(8, 18)
        Me.LeftOption.Name = "LeftOption"
        Me.LeftOption.Size = New System.Drawing.Size(120, 20)
        Me.LeftOption.TabStop = True
        Me.LeftOption.Text = "Left"
        Me.RightOption.Location = New System.Drawing.Point(8, 42)
        Me.RightOption.Name = "RightOption"
        Me.RightOption.Size = New System.Drawing.Size(120, 20)
        Me.RightOption.Text = "Right"
        Me.BottomOption.Location = New System.Drawing.Point(8, 66)
        Me.BottomOption.Name = "BottomOption"
        Me.BottomOption.Size = New System.Drawing.Size(120, 20)
        Me.BottomOption.Text = "Bottom"
        Me.TopOption.Location = New System.Drawing.Point(8, 90)
        Me.TopOption.Name = "TopOption"
        Me.TopOption.Size = New System.Drawing.Size(120, 20)
        Me.TopOption.Text = "Top"
        '
        'SecondGroup: the required value is an area or a percentage of the polygon
        '
        Me.SecondGroup.Controls.Add(Me.AreaOption)
        Me.SecondGroup.Controls.Add(Me.PercentOption)
        Me.SecondGroup.Location = New System.Drawing.Point(152, 8)
        Me.SecondGroup.Name = "SecondGroup"
        Me.SecondGroup.Size = New System.Drawing.Size(136, 68)
        Me.SecondGroup.Text = "Split by"
        Me.AreaOption.Checked = True
        Me.AreaOption.Location = New System.Drawing.Point(8, 18)
        Me.AreaOption.Name = "AreaOption"
        Me.AreaOption.Size = New System.Drawing.Size(120, 20)
        Me.AreaOption.TabStop = True
        Me.AreaOption.Text = "Area"
        Me.PercentOption.Location = New System.Drawing.Point(8, 42)
        Me.PercentOption.Name = "PercentOption"
        Me.PercentOption.Size = New System.Drawing.Size(120, 20)
        Me.PercentOption.Text = "Percent"
        '
        'the polygon's area, the required value, its units and the tolerance
        '
        Me.FirstLabel.Location = New System.Drawing.Point(8, 134)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Size = New System.Drawing.Size(90, 16)
        Me.FirstLabel.Text = "Total area"
        Me.TotAreaLabel.Location = New System.Drawing.Point(102, 134)
        Me.TotAreaLabel.Name = "TotAreaLabel"
        Me.TotAreaLabel.Size = New System.Drawing.Size(110, 16)
        Me.UnitsLabel.Location = New System.Drawing.Point(216, 134)
        Me.UnitsLabel.Name = "UnitsLabel"
        Me.UnitsLabel.Size = New System.Drawing.Size(72, 16)
        Me.SecondLabel.Location = New System.Drawing.Point(8, 160)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Size = New System.Drawing.Size(90, 16)
        Me.SecondLabel.Text = "Required"
        Me.RequiredTextBox.Location = New System.Drawing.Point(102, 156)
        Me.RequiredTextBox.Name = "RequiredTextBox"
        Me.RequiredTextBox.Size = New System.Drawing.Size(110, 20)
        Me.RequiredTextBox.TabIndex = 0
        Me.ThirdLabel.Location = New System.Drawing.Point(8, 186)
        Me.ThirdLabel.Name = "ThirdLabel"
        Me.ThirdLabel.Size = New System.Drawing.Size(90, 16)
        Me.ThirdLabel.Text = "Units"
        Me.UnitsInCombo.Location = New System.Drawing.Point(102, 182)
        Me.UnitsInCombo.Name = "UnitsInCombo"
        Me.UnitsInCombo.Size = New System.Drawing.Size(110, 21)
        Me.UnitsInCombo.TabIndex = 1
        Me.TolLabel.Location = New System.Drawing.Point(8, 212)
        Me.TolLabel.Name = "TolLabel"
        Me.TolLabel.Size = New System.Drawing.Size(90, 16)
        Me.TolLabel.Text = "Tolerance"
        Me.PrecisionTextBox.Location = New System.Drawing.Point(102, 208)
        Me.PrecisionTextBox.Name = "PrecisionTextBox"
        Me.PrecisionTextBox.Size = New System.Drawing.Size(110, 20)
        Me.PrecisionTextBox.TabIndex = 2
        Me.FifthLabel.Location = New System.Drawing.Point(8, 236)
        Me.FifthLabel.Name = "FifthLabel"
        Me.FifthLabel.Size = New System.Drawing.Size(280, 16)
        '
        'ToleranceOptionsForm
        '
        Me.ClientSize = New System.Drawing.Size(296, 260)
        Me.Controls.Add(Me.FirstGroup)
        Me.Controls.Add(Me.SecondGroup)
        Me.Controls.Add(Me.FirstLabel)
        Me.Controls.Add(Me.TotAreaLabel)
        Me.Controls.Add(Me.UnitsLabel)
        Me.Controls.Add(Me.SecondLabel)
        Me.Controls.Add(Me.RequiredTextBox)
        Me.Controls.Add(Me.ThirdLabel)
        Me.Controls.Add(Me.UnitsInCombo)
        Me.Controls.Add(Me.TolLabel)
        Me.Controls.Add(Me.PrecisionTextBox)
        Me.Controls.Add(Me.FifthLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "ToleranceOptionsForm"
        Me.ShowInTaskbar = False
        Me.Text = "Split Polygon by Area"
        Me.TopMost = True
        Me.FirstGroup.ResumeLayout(False)
        Me.SecondGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
