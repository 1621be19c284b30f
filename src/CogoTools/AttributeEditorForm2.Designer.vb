Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AttributeEditorForm2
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
    Friend WithEvents SecondButton As System.Windows.Forms.Button
    Friend WithEvents FirstButton As System.Windows.Forms.Button
    Friend WithEvents AttributeGrid As System.Windows.Forms.DataGridView
    Friend WithEvents DomainListBox As System.Windows.Forms.ListBox
    Friend WithEvents SubtypeListBox As System.Windows.Forms.ListBox
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents ThirdColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.AttributeGrid = New System.Windows.Forms.DataGridView
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.SecondColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.ThirdColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.FirstButton = New System.Windows.Forms.Button
        Me.SecondButton = New System.Windows.Forms.Button
        Me.DomainListBox = New System.Windows.Forms.ListBox
        Me.SubtypeListBox = New System.Windows.Forms.ListBox
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'AttributeGrid: field name, use tick, value (the columns are read by index)
        '
        Me.FirstColumn.HeaderText = "Field"
        Me.FirstColumn.Name = "FirstColumn"
        Me.FirstColumn.ReadOnly = True
        Me.SecondColumn.HeaderText = "Use"
        Me.SecondColumn.Name = "SecondColumn"
        Me.ThirdColumn.HeaderText = "Value"
        Me.ThirdColumn.Name = "ThirdColumn"
        Me.AttributeGrid.AllowUserToAddRows = False
        Me.AttributeGrid.AllowUserToDeleteRows = False
        Me.AttributeGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.AttributeGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FirstColumn, Me.SecondColumn, Me.ThirdColumn})
        Me.AttributeGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AttributeGrid.Name = "AttributeGrid"
        Me.AttributeGrid.RowHeadersVisible = False
        Me.AttributeGrid.TabIndex = 0
        '
        ' Nothing in the code handles these buttons or fills these lists, so they are not shown.
        '
        Me.FirstButton.Location = New System.Drawing.Point(4, 4)
        Me.FirstButton.Name = "FirstButton"
        Me.FirstButton.Size = New System.Drawing.Size(75, 23)
        Me.FirstButton.Visible = False
        Me.SecondButton.Location = New System.Drawing.Point(84, 4)
        Me.SecondButton.Name = "SecondButton"
        Me.SecondButton.Size = New System.Drawing.Size(75, 23)
        Me.SecondButton.Visible = False
        Me.DomainListBox.Location = New System.Drawing.Point(4, 30)
        Me.DomainListBox.Name = "DomainListBox"
        Me.DomainListBox.Size = New System.Drawing.Size(150, 95)
        Me.DomainListBox.Visible = False
        Me.SubtypeListBox.Location = New System.Drawing.Point(4, 30)
        Me.SubtypeListBox.Name = "SubtypeListBox"
        Me.SubtypeListBox.Size = New System.Drawing.Size(150, 95)
        Me.SubtypeListBox.Visible = False
        '
        'AttributeEditorForm2
        '
        Me.ClientSize = New System.Drawing.Size(222, 262)
        Me.Controls.Add(Me.DomainListBox)
        Me.Controls.Add(Me.SubtypeListBox)
        Me.Controls.Add(Me.FirstButton)
        Me.Controls.Add(Me.SecondButton)
        Me.Controls.Add(Me.AttributeGrid)
        Me.MinimizeBox = False
        Me.Name = "AttributeEditorForm2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Attributes"
        Me.TopMost = True
        CType(Me.AttributeGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
