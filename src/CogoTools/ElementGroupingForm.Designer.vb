Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ElementGroupingForm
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
    Public HelpToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents FourthLabel As System.Windows.Forms.Label
    Friend WithEvents SelectedLabel As System.Windows.Forms.Label
    Friend WithEvents NamesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents TypesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents HowComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents SelectButton As System.Windows.Forms.Button
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents GroupElementsButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.FirstLabel = New System.Windows.Forms.Label
        Me.NamesComboBox = New System.Windows.Forms.ComboBox
        Me.SecondLabel = New System.Windows.Forms.Label
        Me.TypesComboBox = New System.Windows.Forms.ComboBox
        Me.ThirdLabel = New System.Windows.Forms.Label
        Me.HowComboBox = New System.Windows.Forms.ComboBox
        Me.FourthLabel = New System.Windows.Forms.Label
        Me.SelectedLabel = New System.Windows.Forms.Label
        Me.SelectButton = New System.Windows.Forms.Button
        Me.GroupElementsButton = New System.Windows.Forms.Button
        Me.DeleteButton = New System.Windows.Forms.Button
        Me.CloseButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'element name, type and grouping, and the count selected
        '
        Me.FirstLabel.Location = New System.Drawing.Point(8, 12)
        Me.FirstLabel.Name = "FirstLabel"
        Me.FirstLabel.Size = New System.Drawing.Size(80, 16)
        Me.FirstLabel.Text = "Name"
        Me.NamesComboBox.Location = New System.Drawing.Point(92, 8)
        Me.NamesComboBox.Name = "NamesComboBox"
        Me.NamesComboBox.Size = New System.Drawing.Size(200, 21)
        Me.NamesComboBox.TabIndex = 0
        Me.SecondLabel.Location = New System.Drawing.Point(8, 40)
        Me.SecondLabel.Name = "SecondLabel"
        Me.SecondLabel.Size = New System.Drawing.Size(80, 16)
        Me.SecondLabel.Text = "Type"
        Me.TypesComboBox.Location = New System.Drawing.Point(92, 36)
        Me.TypesComboBox.Name = "TypesComboBox"
        Me.TypesComboBox.Size = New System.Drawing.Size(200, 21)
        Me.TypesComboBox.TabIndex = 1
        Me.ThirdLabel.Location = New System.Drawing.Point(8, 68)
        Me.ThirdLabel.Name = "ThirdLabel"
        Me.ThirdLabel.Size = New System.Drawing.Size(80, 16)
        Me.ThirdLabel.Text = "How"
        Me.HowComboBox.Location = New System.Drawing.Point(92, 64)
        Me.HowComboBox.Name = "HowComboBox"
        Me.HowComboBox.Size = New System.Drawing.Size(200, 21)
        Me.HowComboBox.TabIndex = 2
        Me.FourthLabel.Location = New System.Drawing.Point(8, 96)
        Me.FourthLabel.Name = "FourthLabel"
        Me.FourthLabel.Size = New System.Drawing.Size(80, 16)
        Me.FourthLabel.Text = "Selected"
        Me.SelectedLabel.Location = New System.Drawing.Point(92, 96)
        Me.SelectedLabel.Name = "SelectedLabel"
        Me.SelectedLabel.Size = New System.Drawing.Size(200, 16)
        '
        'buttons
        '
        Me.SelectButton.Location = New System.Drawing.Point(8, 124)
        Me.SelectButton.Name = "SelectButton"
        Me.SelectButton.Size = New System.Drawing.Size(68, 23)
        Me.SelectButton.TabIndex = 3
        Me.SelectButton.Text = "Select"
        Me.GroupElementsButton.Location = New System.Drawing.Point(80, 124)
        Me.GroupElementsButton.Name = "GroupElementsButton"
        Me.GroupElementsButton.Size = New System.Drawing.Size(68, 23)
        Me.GroupElementsButton.TabIndex = 4
        Me.GroupElementsButton.Text = "Group"
        Me.DeleteButton.Location = New System.Drawing.Point(152, 124)
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Size = New System.Drawing.Size(68, 23)
        Me.DeleteButton.TabIndex = 5
        Me.DeleteButton.Text = "Delete"
        Me.CloseButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseButton.Location = New System.Drawing.Point(224, 124)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(68, 23)
        Me.CloseButton.TabIndex = 6
        Me.CloseButton.Text = "Close"
        '
        'ElementGroupingForm
        '
        Me.CancelButton = Me.CloseButton
        Me.ClientSize = New System.Drawing.Size(300, 156)
        Me.Controls.Add(Me.FirstLabel)
        Me.Controls.Add(Me.NamesComboBox)
        Me.Controls.Add(Me.SecondLabel)
        Me.Controls.Add(Me.TypesComboBox)
        Me.Controls.Add(Me.ThirdLabel)
        Me.Controls.Add(Me.HowComboBox)
        Me.Controls.Add(Me.FourthLabel)
        Me.Controls.Add(Me.SelectedLabel)
        Me.Controls.Add(Me.SelectButton)
        Me.Controls.Add(Me.GroupElementsButton)
        Me.Controls.Add(Me.DeleteButton)
        Me.Controls.Add(Me.CloseButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ElementGroupingForm"
        Me.ShowInTaskbar = False
        Me.Text = "Graphic Elements"
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
