Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AttributeEditorForm
    Inherits System.Windows.Forms.Form

    'Form overrides Dispose to clean up the component list.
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
    Friend WithEvents ListDomain As System.Windows.Forms.ListBox
    Friend WithEvents ListSubtype As System.Windows.Forms.ListBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents _pFlexGridAtt As System.Windows.Forms.DataGridView
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents _cmdPasteToSelected As System.Windows.Forms.Button
    Friend WithEvents _cmbSource As System.Windows.Forms.ComboBox
    Friend WithEvents _cmbVerTarget As System.Windows.Forms.ComboBox
    Friend WithEvents _cmbTarget As System.Windows.Forms.ComboBox
    Friend WithEvents _cmbVerSource As System.Windows.Forms.ComboBox
    Friend WithEvents _labVerTarget As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents _labVerSource As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _fraAdmin As System.Windows.Forms.GroupBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents _opWhat1 As System.Windows.Forms.RadioButton
    Friend WithEvents _opWhat0 As System.Windows.Forms.RadioButton
    Friend WithEvents _chkAllow As System.Windows.Forms.CheckBox
    Friend WithEvents _txtPass As System.Windows.Forms.TextBox
    Friend WithEvents _txtNewPass As System.Windows.Forms.TextBox
    Friend WithEvents _txtOldPass As System.Windows.Forms.TextBox
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me._pFlexGridAtt = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me._cmdPasteToSelected = New System.Windows.Forms.Button
        Me.ListDomain = New System.Windows.Forms.ListBox
        Me.ListSubtype = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._cmbSource = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me._cmbTarget = New System.Windows.Forms.ComboBox
        Me._labVerSource = New System.Windows.Forms.Label
        Me._cmbVerSource = New System.Windows.Forms.ComboBox
        Me._labVerTarget = New System.Windows.Forms.Label
        Me._cmbVerTarget = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me._fraAdmin = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me._txtOldPass = New System.Windows.Forms.TextBox
        Me._txtNewPass = New System.Windows.Forms.TextBox
        Me._txtPass = New System.Windows.Forms.TextBox
        Me._chkAllow = New System.Windows.Forms.CheckBox
        Me._opWhat0 = New System.Windows.Forms.RadioButton
        Me._opWhat1 = New System.Windows.Forms.RadioButton
        Me.Button5 = New System.Windows.Forms.Button
        Me.List1 = New System.Windows.Forms.ListBox
        CType(Me._pFlexGridAtt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1: page 1 the attribute grid, page 2 the source and target layers
        '
        Me.TabControl1.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(4, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(292, 292)
        Me.TabControl1.TabIndex = 0
        Me.TabPage1.Controls.Add(Me.ListDomain)
        Me.TabPage1.Controls.Add(Me.ListSubtype)
        Me.TabPage1.Controls.Add(Me._pFlexGridAtt)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Button2)
        Me.TabPage1.Controls.Add(Me._cmdPasteToSelected)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Attributes"
        Me.TabPage1.UseVisualStyleBackColor = True
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me._cmbSource)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me._cmbTarget)
        Me.TabPage2.Controls.Add(Me._labVerSource)
        Me.TabPage2.Controls.Add(Me._cmbVerSource)
        Me.TabPage2.Controls.Add(Me._labVerTarget)
        Me.TabPage2.Controls.Add(Me._cmbVerTarget)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.Button4)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Layers"
        Me.TabPage2.UseVisualStyleBackColor = True
        Me.TabPage3.Controls.Add(Me._fraAdmin)
        Me.TabPage3.Controls.Add(Me.List1)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Admin"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        '_pFlexGridAtt: source field, target field, copy tick, value (the columns are read by index)
        '
        Me.Column1.HeaderText = "Field"
        Me.Column1.Name = "Column1"
        Me.Column4.HeaderText = "Target field"
        Me.Column4.Name = "Column4"
        Me.Column2.HeaderText = "Copy"
        Me.Column2.Name = "Column2"
        Me.Column3.HeaderText = "Value"
        Me.Column3.Name = "Column3"
        Me._pFlexGridAtt.AllowUserToAddRows = False
        Me._pFlexGridAtt.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me._pFlexGridAtt.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me._pFlexGridAtt.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column4, Me.Column2, Me.Column3})
        Me._pFlexGridAtt.Location = New System.Drawing.Point(4, 4)
        Me._pFlexGridAtt.Name = "_pFlexGridAtt"
        Me._pFlexGridAtt.RowHeadersVisible = False
        Me._pFlexGridAtt.Size = New System.Drawing.Size(276, 254)
        Me._pFlexGridAtt.TabIndex = 0
        ' Nothing in the code handles these buttons or fills these lists, so they are not shown.
        Me.Button1.Location = New System.Drawing.Point(4, 236)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.Visible = False
        Me.Button2.Location = New System.Drawing.Point(84, 236)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.Visible = False
        Me._cmdPasteToSelected.Location = New System.Drawing.Point(164, 236)
        Me._cmdPasteToSelected.Name = "_cmdPasteToSelected"
        Me._cmdPasteToSelected.Size = New System.Drawing.Size(116, 23)
        Me._cmdPasteToSelected.Visible = False
        Me.ListDomain.Location = New System.Drawing.Point(4, 40)
        Me.ListDomain.Name = "ListDomain"
        Me.ListDomain.Size = New System.Drawing.Size(150, 95)
        Me.ListDomain.Visible = False
        Me.ListSubtype.Location = New System.Drawing.Point(4, 40)
        Me.ListSubtype.Name = "ListSubtype"
        Me.ListSubtype.Size = New System.Drawing.Size(150, 95)
        Me.ListSubtype.Visible = False
        '
        'TabPage2: the layer copied from and the layer pasted to
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(264, 16)
        Me.Label1.Text = "Source layer"
        Me._cmbSource.Location = New System.Drawing.Point(8, 30)
        Me._cmbSource.Name = "_cmbSource"
        Me._cmbSource.Size = New System.Drawing.Size(264, 21)
        Me._cmbSource.TabIndex = 0
        Me.Label2.Location = New System.Drawing.Point(8, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(264, 16)
        Me.Label2.Text = "Target layer"
        Me._cmbTarget.Location = New System.Drawing.Point(8, 78)
        Me._cmbTarget.Name = "_cmbTarget"
        Me._cmbTarget.Size = New System.Drawing.Size(264, 21)
        Me._cmbTarget.TabIndex = 1
        ' Nothing in the code reads the version lists or handles Button4, so they are not shown.
        Me._labVerSource.Location = New System.Drawing.Point(8, 110)
        Me._labVerSource.Name = "_labVerSource"
        Me._labVerSource.Size = New System.Drawing.Size(264, 16)
        Me._labVerSource.Visible = False
        Me._cmbVerSource.Location = New System.Drawing.Point(8, 128)
        Me._cmbVerSource.Name = "_cmbVerSource"
        Me._cmbVerSource.Size = New System.Drawing.Size(264, 21)
        Me._cmbVerSource.Visible = False
        Me._labVerTarget.Location = New System.Drawing.Point(8, 158)
        Me._labVerTarget.Name = "_labVerTarget"
        Me._labVerTarget.Size = New System.Drawing.Size(264, 16)
        Me._labVerTarget.Visible = False
        Me._cmbVerTarget.Location = New System.Drawing.Point(8, 176)
        Me._cmbVerTarget.Name = "_cmbVerTarget"
        Me._cmbVerTarget.Size = New System.Drawing.Size(264, 21)
        Me._cmbVerTarget.Visible = False
        Me.Label4.Location = New System.Drawing.Point(8, 206)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(264, 16)
        Me.Label4.Visible = False
        Me.Button4.Location = New System.Drawing.Point(197, 226)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.Visible = False
        '
        'TabPage3: nothing in the code handles the administration controls, so they are not shown
        '
        Me._fraAdmin.Controls.Add(Me.Label3)
        Me._fraAdmin.Controls.Add(Me._txtOldPass)
        Me._fraAdmin.Controls.Add(Me.Label5)
        Me._fraAdmin.Controls.Add(Me._txtNewPass)
        Me._fraAdmin.Controls.Add(Me.Label6)
        Me._fraAdmin.Controls.Add(Me._txtPass)
        Me._fraAdmin.Controls.Add(Me._chkAllow)
        Me._fraAdmin.Controls.Add(Me._opWhat0)
        Me._fraAdmin.Controls.Add(Me._opWhat1)
        Me._fraAdmin.Controls.Add(Me.Button5)
        Me._fraAdmin.Location = New System.Drawing.Point(4, 4)
        Me._fraAdmin.Name = "_fraAdmin"
        Me._fraAdmin.Size = New System.Drawing.Size(276, 200)
        Me._fraAdmin.Visible = False
        Me.Label3.Location = New System.Drawing.Point(8, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me._txtOldPass.Location = New System.Drawing.Point(112, 18)
        Me._txtOldPass.Name = "_txtOldPass"
        Me._txtOldPass.PasswordChar = "*"c
        Me._txtOldPass.Size = New System.Drawing.Size(156, 20)
        Me.Label5.Location = New System.Drawing.Point(8, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 16)
        Me._txtNewPass.Location = New System.Drawing.Point(112, 44)
        Me._txtNewPass.Name = "_txtNewPass"
        Me._txtNewPass.PasswordChar = "*"c
        Me._txtNewPass.Size = New System.Drawing.Size(156, 20)
        Me.Label6.Location = New System.Drawing.Point(8, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 16)
        Me._txtPass.Location = New System.Drawing.Point(112, 70)
        Me._txtPass.Name = "_txtPass"
        Me._txtPass.PasswordChar = "*"c
        Me._txtPass.Size = New System.Drawing.Size(156, 20)
        Me._chkAllow.Location = New System.Drawing.Point(8, 98)
        Me._chkAllow.Name = "_chkAllow"
        Me._chkAllow.Size = New System.Drawing.Size(260, 20)
        Me._opWhat0.Location = New System.Drawing.Point(8, 122)
        Me._opWhat0.Name = "_opWhat0"
        Me._opWhat0.Size = New System.Drawing.Size(260, 20)
        Me._opWhat1.Location = New System.Drawing.Point(8, 146)
        Me._opWhat1.Name = "_opWhat1"
        Me._opWhat1.Size = New System.Drawing.Size(260, 20)
        Me.Button5.Location = New System.Drawing.Point(193, 170)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.List1.Location = New System.Drawing.Point(4, 210)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(276, 43)
        Me.List1.Visible = False
        '
        'AttributeEditorForm
        '
        Me.ClientSize = New System.Drawing.Size(300, 300)
        Me.Controls.Add(Me.TabControl1)
        Me.MinimizeBox = False
        Me.Name = "AttributeEditorForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Copy Attributes"
        Me.TopMost = True
        CType(Me._pFlexGridAtt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
