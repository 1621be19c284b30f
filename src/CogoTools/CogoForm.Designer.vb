Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CogoForm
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

    Friend WithEvents TabCogo As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabXStart As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdDrawStart As System.Windows.Forms.Button
    Friend WithEvents LabYStart As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LabYCur As System.Windows.Forms.Label
    Friend WithEvents LabXCur As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LabFid As System.Windows.Forms.Label
    Friend WithEvents LabSta As System.Windows.Forms.Label
    Friend WithEvents CmdEditStart As System.Windows.Forms.Button
    Friend WithEvents FrStraight As System.Windows.Forms.GroupBox
    Friend WithEvents CmbMethod As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents FrCurve As System.Windows.Forms.GroupBox
    Friend WithEvents TxtC2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtC1 As System.Windows.Forms.TextBox
    Friend WithEvents LabC2 As System.Windows.Forms.Label
    Friend WithEvents LabC1 As System.Windows.Forms.Label
    Friend WithEvents CmbCMethod As System.Windows.Forms.ComboBox
    Friend WithEvents CmdGetXY As System.Windows.Forms.Button
    Friend WithEvents TxtS2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtS1 As System.Windows.Forms.TextBox
    Friend WithEvents LabS2 As System.Windows.Forms.Label
    Friend WithEvents LabS1 As System.Windows.Forms.Label
    Friend WithEvents CmbSMethod As System.Windows.Forms.ComboBox
    Friend WithEvents TxtC3 As System.Windows.Forms.TextBox
    Friend WithEvents LabC3 As System.Windows.Forms.Label
    Friend WithEvents OpCRight As System.Windows.Forms.RadioButton
    Friend WithEvents OpCLeft As System.Windows.Forms.RadioButton
    Friend WithEvents FrTanCurve As System.Windows.Forms.GroupBox
    Friend WithEvents OpTRight As System.Windows.Forms.RadioButton
    Friend WithEvents OpTLeft As System.Windows.Forms.RadioButton
    Friend WithEvents TxtT2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtT1 As System.Windows.Forms.TextBox
    Friend WithEvents LabT2 As System.Windows.Forms.Label
    Friend WithEvents LabT1 As System.Windows.Forms.Label
    Friend WithEvents CmbTMethod As System.Windows.Forms.ComboBox
    Friend WithEvents FrmDir As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CmbAngType As System.Windows.Forms.ComboBox
    Friend WithEvents CmbDirType As System.Windows.Forms.ComboBox
    Friend WithEvents PicDir As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GrLinUnits As System.Windows.Forms.GroupBox
    Friend WithEvents LabOutLinUnits As System.Windows.Forms.Label
    Friend WithEvents CmbInputLinUnits As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtAPrec As System.Windows.Forms.TextBox
    Friend WithEvents TxtLPrec As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents FrQuickDir As System.Windows.Forms.GroupBox
    Friend WithEvents Cmd90Minus As System.Windows.Forms.Button
    Friend WithEvents CmdGetDir As System.Windows.Forms.Button
    Friend WithEvents Cmd90Plus As System.Windows.Forms.Button
    Friend WithEvents CmdAdd As System.Windows.Forms.Button
    Friend WithEvents CmdFinish As System.Windows.Forms.Button
    Friend WithEvents PFlexGrid As System.Windows.Forms.DataGridView
    Friend WithEvents CmdCogoReset As System.Windows.Forms.Button
    Friend WithEvents CmdZoomToTraverse As System.Windows.Forms.Button
    Friend WithEvents CmdCopyTraverse As System.Windows.Forms.Button
    Friend WithEvents CmdExport As System.Windows.Forms.Button
    Friend WithEvents CmdImport As System.Windows.Forms.Button
    Friend WithEvents CmdSelectInverse As System.Windows.Forms.Button
    Friend WithEvents CmdEditCourse As System.Windows.Forms.Button
    Friend WithEvents CmdDeleteCourse As System.Windows.Forms.Button
    Friend WithEvents PFlexGridAtt As System.Windows.Forms.DataGridView
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtDy As System.Windows.Forms.TextBox
    Friend WithEvents TxtDx As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents OpOpen As System.Windows.Forms.RadioButton
    Friend WithEvents OpClosed As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents LabAcc As System.Windows.Forms.Label
    Friend WithEvents LabDelta As System.Windows.Forms.Label
    Friend WithEvents LabDeltaY As System.Windows.Forms.Label
    Friend WithEvents LabDeltaX As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CmdCalcMis As System.Windows.Forms.Button
    Friend WithEvents CmdReject As System.Windows.Forms.Button
    Friend WithEvents CmdAccept As System.Windows.Forms.Button
    Friend WithEvents CmdAdjust As System.Windows.Forms.Button
    Friend WithEvents LabSS1 As System.Windows.Forms.Label
    Friend WithEvents LabCC1 As System.Windows.Forms.Label
    Friend WithEvents NoColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescriptionColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DirectionTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FraStart As System.Windows.Forms.GroupBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents ListSubtype As System.Windows.Forms.ListBox
    Friend WithEvents ListDomain As System.Windows.Forms.ListBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gridvertices As System.Windows.Forms.DataGridView
    Friend WithEvents VertexNoColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexXColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexYColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexZColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexMColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents comboboxZ As System.Windows.Forms.ComboBox
    Friend WithEvents comboboxM As System.Windows.Forms.ComboBox
    Friend WithEvents comboconfig As System.Windows.Forms.ComboBox
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents tolbl As System.Windows.Forms.Label
    Friend WithEvents fieldupdate As System.Windows.Forms.TextBox
    Friend WithEvents textboxModify As System.Windows.Forms.TextBox
    Friend WithEvents gridcodeconfig As System.Windows.Forms.DataGridView
    Friend WithEvents CodeFieldColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CodeUseColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents CodeValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabCogo = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.FraStart = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.LabXStart = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LabYStart = New System.Windows.Forms.Label
        Me.CmdDrawStart = New System.Windows.Forms.Button
        Me.CmdEditStart = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.LabXCur = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.LabYCur = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.LabFid = New System.Windows.Forms.Label
        Me.LabSta = New System.Windows.Forms.Label
        Me.CmbMethod = New System.Windows.Forms.ComboBox
        Me.FrStraight = New System.Windows.Forms.GroupBox
        Me.CmbSMethod = New System.Windows.Forms.ComboBox
        Me.LabS1 = New System.Windows.Forms.Label
        Me.TxtS1 = New System.Windows.Forms.TextBox
        Me.CmdGetXY = New System.Windows.Forms.Button
        Me.LabS2 = New System.Windows.Forms.Label
        Me.TxtS2 = New System.Windows.Forms.TextBox
        Me.LabSS1 = New System.Windows.Forms.Label
        Me.FrCurve = New System.Windows.Forms.GroupBox
        Me.CmbCMethod = New System.Windows.Forms.ComboBox
        Me.LabC1 = New System.Windows.Forms.Label
        Me.TxtC1 = New System.Windows.Forms.TextBox
        Me.LabC2 = New System.Windows.Forms.Label
        Me.TxtC2 = New System.Windows.Forms.TextBox
        Me.LabC3 = New System.Windows.Forms.Label
        Me.TxtC3 = New System.Windows.Forms.TextBox
        Me.OpCLeft = New System.Windows.Forms.RadioButton
        Me.OpCRight = New System.Windows.Forms.RadioButton
        Me.LabCC1 = New System.Windows.Forms.Label
        Me.FrTanCurve = New System.Windows.Forms.GroupBox
        Me.CmbTMethod = New System.Windows.Forms.ComboBox
        Me.LabT1 = New System.Windows.Forms.Label
        Me.TxtT1 = New System.Windows.Forms.TextBox
        Me.LabT2 = New System.Windows.Forms.Label
        Me.TxtT2 = New System.Windows.Forms.TextBox
        Me.OpTLeft = New System.Windows.Forms.RadioButton
        Me.OpTRight = New System.Windows.Forms.RadioButton
        Me.FrQuickDir = New System.Windows.Forms.GroupBox
        Me.Cmd90Minus = New System.Windows.Forms.Button
        Me.CmdGetDir = New System.Windows.Forms.Button
        Me.Cmd90Plus = New System.Windows.Forms.Button
        Me.CmdAdd = New System.Windows.Forms.Button
        Me.CmdFinish = New System.Windows.Forms.Button
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.TxtDx = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TxtDy = New System.Windows.Forms.TextBox
        Me.PFlexGrid = New System.Windows.Forms.DataGridView
        Me.NoColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DescriptionColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DirectionTypeColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.CmdCogoReset = New System.Windows.Forms.Button
        Me.CmdZoomToTraverse = New System.Windows.Forms.Button
        Me.CmdCopyTraverse = New System.Windows.Forms.Button
        Me.CmdExport = New System.Windows.Forms.Button
        Me.CmdImport = New System.Windows.Forms.Button
        Me.CmdSelectInverse = New System.Windows.Forms.Button
        Me.CmdEditCourse = New System.Windows.Forms.Button
        Me.CmdDeleteCourse = New System.Windows.Forms.Button
        Me.FrmDir = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.CmbDirType = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CmbAngType = New System.Windows.Forms.ComboBox
        Me.PicDir = New System.Windows.Forms.PictureBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TxtLPrec = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TxtAPrec = New System.Windows.Forms.TextBox
        Me.GrLinUnits = New System.Windows.Forms.GroupBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.CmbInputLinUnits = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.LabOutLinUnits = New System.Windows.Forms.Label
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.OpOpen = New System.Windows.Forms.RadioButton
        Me.OpClosed = New System.Windows.Forms.RadioButton
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.LabDeltaX = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.LabDeltaY = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.LabDelta = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.LabAcc = New System.Windows.Forms.Label
        Me.CmdCalcMis = New System.Windows.Forms.Button
        Me.CmdAdjust = New System.Windows.Forms.Button
        Me.CmdAccept = New System.Windows.Forms.Button
        Me.CmdReject = New System.Windows.Forms.Button
        Me.PFlexGridAtt = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ListSubtype = New System.Windows.Forms.ListBox
        Me.ListDomain = New System.Windows.Forms.ListBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.gridvertices = New System.Windows.Forms.DataGridView
        Me.VertexNoColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VertexXColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VertexYColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VertexZColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VertexMColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.comboboxZ = New System.Windows.Forms.ComboBox
        Me.comboboxM = New System.Windows.Forms.ComboBox
        Me.comboconfig = New System.Windows.Forms.ComboBox
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.tolbl = New System.Windows.Forms.Label
        Me.fieldupdate = New System.Windows.Forms.TextBox
        Me.textboxModify = New System.Windows.Forms.TextBox
        Me.gridcodeconfig = New System.Windows.Forms.DataGridView
        Me.CodeFieldColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.CodeUseColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.CodeValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        CType(Me.PFlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicDir, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PFlexGridAtt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridvertices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridcodeconfig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabCogo.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.FraStart.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.FrStraight.SuspendLayout()
        Me.FrCurve.SuspendLayout()
        Me.FrTanCurve.SuspendLayout()
        Me.FrQuickDir.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.FrmDir.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GrLinUnits.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabCogo
        '
        Me.TabCogo.Controls.Add(Me.TabPage1)
        Me.TabCogo.Controls.Add(Me.TabPage2)
        Me.TabCogo.Controls.Add(Me.TabPage3)
        Me.TabCogo.Controls.Add(Me.TabPage4)
        Me.TabCogo.Name = "TabCogo"
        Me.TabCogo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabCogo.SelectedIndex = 0
        Me.TabCogo.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.FraStart)
        Me.TabPage1.Controls.Add(Me.CmbMethod)
        Me.TabPage1.Controls.Add(Me.FrStraight)
        Me.TabPage1.Controls.Add(Me.FrCurve)
        Me.TabPage1.Controls.Add(Me.FrTanCurve)
        Me.TabPage1.Controls.Add(Me.FrQuickDir)
        Me.TabPage1.Controls.Add(Me.CmdAdd)
        Me.TabPage1.Controls.Add(Me.CmdFinish)
        Me.TabPage1.Controls.Add(Me.GroupBox8)
        Me.TabPage1.Controls.Add(Me.PFlexGrid)
        Me.TabPage1.Controls.Add(Me.CmdCogoReset)
        Me.TabPage1.Controls.Add(Me.CmdZoomToTraverse)
        Me.TabPage1.Controls.Add(Me.CmdCopyTraverse)
        Me.TabPage1.Controls.Add(Me.CmdExport)
        Me.TabPage1.Controls.Add(Me.CmdImport)
        Me.TabPage1.Controls.Add(Me.CmdSelectInverse)
        Me.TabPage1.Controls.Add(Me.CmdEditCourse)
        Me.TabPage1.Controls.Add(Me.CmdDeleteCourse)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Traverse"
        Me.TabPage1.UseVisualStyleBackColor = True
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.FrmDir)
        Me.TabPage2.Controls.Add(Me.GroupBox5)
        Me.TabPage2.Controls.Add(Me.GrLinUnits)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Settings"
        Me.TabPage2.UseVisualStyleBackColor = True
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox9)
        Me.TabPage3.Controls.Add(Me.GroupBox10)
        Me.TabPage3.Controls.Add(Me.CmdCalcMis)
        Me.TabPage3.Controls.Add(Me.CmdAdjust)
        Me.TabPage3.Controls.Add(Me.CmdAccept)
        Me.TabPage3.Controls.Add(Me.CmdReject)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Text = "Closure"
        Me.TabPage3.UseVisualStyleBackColor = True
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.PFlexGridAtt)
        Me.TabPage4.Controls.Add(Me.ListSubtype)
        Me.TabPage4.Controls.Add(Me.ListDomain)
        Me.TabPage4.Controls.Add(Me.Button1)
        Me.TabPage4.Controls.Add(Me.Button2)
        Me.TabPage4.Controls.Add(Me.gridvertices)
        Me.TabPage4.Controls.Add(Me.comboboxZ)
        Me.TabPage4.Controls.Add(Me.comboboxM)
        Me.TabPage4.Controls.Add(Me.comboconfig)
        Me.TabPage4.Controls.Add(Me.txtSearch)
        Me.TabPage4.Controls.Add(Me.btnSearch)
        Me.TabPage4.Controls.Add(Me.tolbl)
        Me.TabPage4.Controls.Add(Me.fieldupdate)
        Me.TabPage4.Controls.Add(Me.textboxModify)
        Me.TabPage4.Controls.Add(Me.gridcodeconfig)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Text = "Attributes"
        Me.TabPage4.UseVisualStyleBackColor = True
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.AutoScroll = True
        '
        'FraStart
        '
        Me.FraStart.Controls.Add(Me.GroupBox1)
        Me.FraStart.Controls.Add(Me.GroupBox2)
        Me.FraStart.Controls.Add(Me.GroupBox3)
        Me.FraStart.Location = New System.Drawing.Point(6, 6)
        Me.FraStart.Size = New System.Drawing.Size(548, 92)
        Me.FraStart.Name = "FraStart"
        Me.FraStart.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.LabXStart)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.LabYStart)
        Me.GroupBox1.Controls.Add(Me.CmdDrawStart)
        Me.GroupBox1.Controls.Add(Me.CmdEditStart)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 14)
        Me.GroupBox1.Size = New System.Drawing.Size(200, 70)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Text = "Start"
        Me.GroupBox1.TabStop = False
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 20)
        Me.Label1.Size = New System.Drawing.Size(14, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "X"
        '
        'LabXStart
        '
        Me.LabXStart.Location = New System.Drawing.Point(24, 20)
        Me.LabXStart.Size = New System.Drawing.Size(100, 13)
        Me.LabXStart.Name = "LabXStart"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 44)
        Me.Label2.Size = New System.Drawing.Size(14, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Y"
        '
        'LabYStart
        '
        Me.LabYStart.Location = New System.Drawing.Point(24, 44)
        Me.LabYStart.Size = New System.Drawing.Size(100, 13)
        Me.LabYStart.Name = "LabYStart"
        '
        'CmdDrawStart
        '
        Me.CmdDrawStart.Location = New System.Drawing.Point(130, 14)
        Me.CmdDrawStart.Size = New System.Drawing.Size(30, 26)
        Me.CmdDrawStart.Name = "CmdDrawStart"
        Me.CmdDrawStart.Image = CogoTools.ToolImageResources.cogoSetStartPoint_1
        Me.CmdDrawStart.TabIndex = 0
        '
        'CmdEditStart
        '
        Me.CmdEditStart.Location = New System.Drawing.Point(164, 14)
        Me.CmdEditStart.Size = New System.Drawing.Size(30, 26)
        Me.CmdEditStart.Name = "CmdEditStart"
        Me.CmdEditStart.Image = CogoTools.ToolImageResources.edit1
        Me.CmdEditStart.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.LabXCur)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.LabYCur)
        Me.GroupBox2.Location = New System.Drawing.Point(212, 14)
        Me.GroupBox2.Size = New System.Drawing.Size(180, 70)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Text = "Current"
        Me.GroupBox2.TabStop = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 20)
        Me.Label5.Size = New System.Drawing.Size(14, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "X"
        '
        'LabXCur
        '
        Me.LabXCur.Location = New System.Drawing.Point(24, 20)
        Me.LabXCur.Size = New System.Drawing.Size(150, 13)
        Me.LabXCur.Name = "LabXCur"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 44)
        Me.Label6.Size = New System.Drawing.Size(14, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Y"
        '
        'LabYCur
        '
        Me.LabYCur.Location = New System.Drawing.Point(24, 44)
        Me.LabYCur.Size = New System.Drawing.Size(150, 13)
        Me.LabYCur.Name = "LabYCur"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.LabFid)
        Me.GroupBox3.Controls.Add(Me.LabSta)
        Me.GroupBox3.Location = New System.Drawing.Point(398, 14)
        Me.GroupBox3.Size = New System.Drawing.Size(144, 70)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Text = "Feature"
        Me.GroupBox3.TabStop = False
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(8, 20)
        Me.Label17.Size = New System.Drawing.Size(30, 13)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "FID"
        '
        'LabFid
        '
        Me.LabFid.Location = New System.Drawing.Point(40, 20)
        Me.LabFid.Size = New System.Drawing.Size(96, 13)
        Me.LabFid.Name = "LabFid"
        '
        'LabSta
        '
        Me.LabSta.Location = New System.Drawing.Point(8, 44)
        Me.LabSta.Size = New System.Drawing.Size(128, 13)
        Me.LabSta.Name = "LabSta"
        '
        'CmbMethod
        '
        Me.CmbMethod.Location = New System.Drawing.Point(6, 106)
        Me.CmbMethod.Size = New System.Drawing.Size(200, 21)
        Me.CmbMethod.Name = "CmbMethod"
        Me.CmbMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMethod.Enabled = False
        Me.CmbMethod.TabIndex = 1
        Me.CmbMethod.Items.AddRange(New Object() {StringTable.GetString(5623), StringTable.GetString(15439), StringTable.GetString(112185)})
        Me.CmbMethod.SelectedIndex = 0
        '
        'FrStraight
        '
        Me.FrStraight.Controls.Add(Me.CmbSMethod)
        Me.FrStraight.Controls.Add(Me.LabS1)
        Me.FrStraight.Controls.Add(Me.TxtS1)
        Me.FrStraight.Controls.Add(Me.CmdGetXY)
        Me.FrStraight.Controls.Add(Me.LabS2)
        Me.FrStraight.Controls.Add(Me.TxtS2)
        Me.FrStraight.Controls.Add(Me.LabSS1)
        Me.FrStraight.Location = New System.Drawing.Point(6, 132)
        Me.FrStraight.Size = New System.Drawing.Size(360, 150)
        Me.FrStraight.Name = "FrStraight"
        Me.FrStraight.TabIndex = 2
        Me.FrStraight.TabStop = False
        '
        'CmbSMethod
        '
        Me.CmbSMethod.Location = New System.Drawing.Point(8, 18)
        Me.CmbSMethod.Size = New System.Drawing.Size(340, 21)
        Me.CmbSMethod.Name = "CmbSMethod"
        Me.CmbSMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbSMethod.TabIndex = 0
        Me.CmbSMethod.Items.AddRange(New Object() {StringTable.GetString(111748), StringTable.GetString(113115), StringTable.GetString(113144), StringTable.GetString(113155)})
        Me.CmbSMethod.SelectedIndex = 0
        '
        'LabS1
        '
        Me.LabS1.Location = New System.Drawing.Point(8, 52)
        Me.LabS1.Size = New System.Drawing.Size(130, 13)
        Me.LabS1.Name = "LabS1"
        Me.LabS1.Text = StringTable.GetString(15508)
        '
        'TxtS1
        '
        Me.TxtS1.Location = New System.Drawing.Point(140, 49)
        Me.TxtS1.Size = New System.Drawing.Size(160, 20)
        Me.TxtS1.Name = "TxtS1"
        Me.TxtS1.TabIndex = 1
        '
        'CmdGetXY
        '
        Me.CmdGetXY.Location = New System.Drawing.Point(308, 45)
        Me.CmdGetXY.Size = New System.Drawing.Size(30, 26)
        Me.CmdGetXY.Name = "CmdGetXY"
        Me.CmdGetXY.Image = CogoTools.ToolImageResources.cogoSetStartPoint_1
        Me.CmdGetXY.TabIndex = 3
        '
        'LabS2
        '
        Me.LabS2.Location = New System.Drawing.Point(8, 80)
        Me.LabS2.Size = New System.Drawing.Size(130, 13)
        Me.LabS2.Name = "LabS2"
        Me.LabS2.Text = StringTable.GetString(15527)
        '
        'TxtS2
        '
        Me.TxtS2.Location = New System.Drawing.Point(140, 77)
        Me.TxtS2.Size = New System.Drawing.Size(160, 20)
        Me.TxtS2.Name = "TxtS2"
        Me.TxtS2.TabIndex = 2
        '
        'LabSS1
        '
        Me.LabSS1.Location = New System.Drawing.Point(8, 110)
        Me.LabSS1.Size = New System.Drawing.Size(340, 13)
        Me.LabSS1.Name = "LabSS1"
        '
        'FrCurve
        '
        Me.FrCurve.Controls.Add(Me.CmbCMethod)
        Me.FrCurve.Controls.Add(Me.LabC1)
        Me.FrCurve.Controls.Add(Me.TxtC1)
        Me.FrCurve.Controls.Add(Me.LabC2)
        Me.FrCurve.Controls.Add(Me.TxtC2)
        Me.FrCurve.Controls.Add(Me.LabC3)
        Me.FrCurve.Controls.Add(Me.TxtC3)
        Me.FrCurve.Controls.Add(Me.OpCLeft)
        Me.FrCurve.Controls.Add(Me.OpCRight)
        Me.FrCurve.Controls.Add(Me.LabCC1)
        Me.FrCurve.Location = New System.Drawing.Point(6, 132)
        Me.FrCurve.Size = New System.Drawing.Size(360, 150)
        Me.FrCurve.Name = "FrCurve"
        Me.FrCurve.TabIndex = 3
        Me.FrCurve.TabStop = False
        Me.FrCurve.Visible = False
        '
        'CmbCMethod
        '
        Me.CmbCMethod.Location = New System.Drawing.Point(8, 18)
        Me.CmbCMethod.Size = New System.Drawing.Size(340, 21)
        Me.CmbCMethod.Name = "CmbCMethod"
        Me.CmbCMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbCMethod.TabIndex = 0
        Me.CmbCMethod.Items.AddRange(New Object() {StringTable.GetString(113162), StringTable.GetString(113185), StringTable.GetString(113204), StringTable.GetString(113229), StringTable.GetString(113248), StringTable.GetString(113269)})
        Me.CmbCMethod.SelectedIndex = 0
        '
        'LabC1
        '
        Me.LabC1.Location = New System.Drawing.Point(8, 50)
        Me.LabC1.Size = New System.Drawing.Size(130, 13)
        Me.LabC1.Name = "LabC1"
        Me.LabC1.Text = StringTable.GetString(70169)
        '
        'TxtC1
        '
        Me.TxtC1.Location = New System.Drawing.Point(140, 47)
        Me.TxtC1.Size = New System.Drawing.Size(160, 20)
        Me.TxtC1.Name = "TxtC1"
        Me.TxtC1.TabIndex = 1
        '
        'LabC2
        '
        Me.LabC2.Location = New System.Drawing.Point(8, 74)
        Me.LabC2.Size = New System.Drawing.Size(130, 13)
        Me.LabC2.Name = "LabC2"
        Me.LabC2.Text = StringTable.GetString(112128)
        '
        'TxtC2
        '
        Me.TxtC2.Location = New System.Drawing.Point(140, 71)
        Me.TxtC2.Size = New System.Drawing.Size(160, 20)
        Me.TxtC2.Name = "TxtC2"
        Me.TxtC2.TabIndex = 2
        '
        'LabC3
        '
        Me.LabC3.Location = New System.Drawing.Point(8, 98)
        Me.LabC3.Size = New System.Drawing.Size(130, 13)
        Me.LabC3.Name = "LabC3"
        Me.LabC3.Text = StringTable.GetString(70169)
        '
        'TxtC3
        '
        Me.TxtC3.Location = New System.Drawing.Point(140, 95)
        Me.TxtC3.Size = New System.Drawing.Size(160, 20)
        Me.TxtC3.Name = "TxtC3"
        Me.TxtC3.TabIndex = 3
        '
        'OpCLeft
        '
        Me.OpCLeft.Location = New System.Drawing.Point(8, 122)
        Me.OpCLeft.Size = New System.Drawing.Size(66, 17)
        Me.OpCLeft.Name = "OpCLeft"
        Me.OpCLeft.Text = "Left"
        Me.OpCLeft.TabIndex = 4
        '
        'OpCRight
        '
        Me.OpCRight.Location = New System.Drawing.Point(80, 122)
        Me.OpCRight.Size = New System.Drawing.Size(66, 17)
        Me.OpCRight.Name = "OpCRight"
        Me.OpCRight.Text = "Right"
        Me.OpCRight.Checked = True
        Me.OpCRight.TabIndex = 5
        Me.OpCRight.TabStop = True
        '
        'LabCC1
        '
        Me.LabCC1.Location = New System.Drawing.Point(152, 124)
        Me.LabCC1.Size = New System.Drawing.Size(196, 13)
        Me.LabCC1.Name = "LabCC1"
        '
        'FrTanCurve
        '
        Me.FrTanCurve.Controls.Add(Me.CmbTMethod)
        Me.FrTanCurve.Controls.Add(Me.LabT1)
        Me.FrTanCurve.Controls.Add(Me.TxtT1)
        Me.FrTanCurve.Controls.Add(Me.LabT2)
        Me.FrTanCurve.Controls.Add(Me.TxtT2)
        Me.FrTanCurve.Controls.Add(Me.OpTLeft)
        Me.FrTanCurve.Controls.Add(Me.OpTRight)
        Me.FrTanCurve.Location = New System.Drawing.Point(6, 132)
        Me.FrTanCurve.Size = New System.Drawing.Size(360, 150)
        Me.FrTanCurve.Name = "FrTanCurve"
        Me.FrTanCurve.TabIndex = 4
        Me.FrTanCurve.TabStop = False
        Me.FrTanCurve.Visible = False
        '
        'CmbTMethod
        '
        Me.CmbTMethod.Location = New System.Drawing.Point(8, 18)
        Me.CmbTMethod.Size = New System.Drawing.Size(340, 21)
        Me.CmbTMethod.Name = "CmbTMethod"
        Me.CmbTMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTMethod.TabIndex = 0
        Me.CmbTMethod.Items.AddRange(New Object() {StringTable.GetString(113162), StringTable.GetString(113185), StringTable.GetString(113204), StringTable.GetString(113229), StringTable.GetString(113248), StringTable.GetString(113269)})
        Me.CmbTMethod.SelectedIndex = 0
        '
        'LabT1
        '
        Me.LabT1.Location = New System.Drawing.Point(8, 50)
        Me.LabT1.Size = New System.Drawing.Size(130, 13)
        Me.LabT1.Name = "LabT1"
        Me.LabT1.Text = StringTable.GetString(70169)
        '
        'TxtT1
        '
        Me.TxtT1.Location = New System.Drawing.Point(140, 47)
        Me.TxtT1.Size = New System.Drawing.Size(160, 20)
        Me.TxtT1.Name = "TxtT1"
        Me.TxtT1.TabIndex = 1
        '
        'LabT2
        '
        Me.LabT2.Location = New System.Drawing.Point(8, 74)
        Me.LabT2.Size = New System.Drawing.Size(130, 13)
        Me.LabT2.Name = "LabT2"
        Me.LabT2.Text = StringTable.GetString(112128)
        '
        'TxtT2
        '
        Me.TxtT2.Location = New System.Drawing.Point(140, 71)
        Me.TxtT2.Size = New System.Drawing.Size(160, 20)
        Me.TxtT2.Name = "TxtT2"
        Me.TxtT2.TabIndex = 2
        '
        'OpTLeft
        '
        Me.OpTLeft.Location = New System.Drawing.Point(8, 100)
        Me.OpTLeft.Size = New System.Drawing.Size(66, 17)
        Me.OpTLeft.Name = "OpTLeft"
        Me.OpTLeft.Text = "Left"
        Me.OpTLeft.TabIndex = 3
        '
        'OpTRight
        '
        Me.OpTRight.Location = New System.Drawing.Point(80, 100)
        Me.OpTRight.Size = New System.Drawing.Size(66, 17)
        Me.OpTRight.Name = "OpTRight"
        Me.OpTRight.Text = "Right"
        Me.OpTRight.Checked = True
        Me.OpTRight.TabIndex = 4
        Me.OpTRight.TabStop = True
        '
        'FrQuickDir
        '
        Me.FrQuickDir.Controls.Add(Me.Cmd90Minus)
        Me.FrQuickDir.Controls.Add(Me.CmdGetDir)
        Me.FrQuickDir.Controls.Add(Me.Cmd90Plus)
        Me.FrQuickDir.Location = New System.Drawing.Point(372, 132)
        Me.FrQuickDir.Size = New System.Drawing.Size(182, 60)
        Me.FrQuickDir.Name = "FrQuickDir"
        Me.FrQuickDir.Text = "Direction"
        Me.FrQuickDir.TabIndex = 5
        Me.FrQuickDir.TabStop = False
        '
        'Cmd90Minus
        '
        Me.Cmd90Minus.Location = New System.Drawing.Point(10, 20)
        Me.Cmd90Minus.Size = New System.Drawing.Size(40, 30)
        Me.Cmd90Minus.Name = "Cmd90Minus"
        Me.Cmd90Minus.Image = CogoTools.ToolImageResources.RotateMinus90Icon
        Me.Cmd90Minus.TabIndex = 0
        '
        'CmdGetDir
        '
        Me.CmdGetDir.Location = New System.Drawing.Point(70, 20)
        Me.CmdGetDir.Size = New System.Drawing.Size(40, 30)
        Me.CmdGetDir.Name = "CmdGetDir"
        Me.CmdGetDir.Image = CogoTools.ToolImageResources.select_inverse
        Me.CmdGetDir.TabIndex = 1
        '
        'Cmd90Plus
        '
        Me.Cmd90Plus.Location = New System.Drawing.Point(130, 20)
        Me.Cmd90Plus.Size = New System.Drawing.Size(40, 30)
        Me.Cmd90Plus.Name = "Cmd90Plus"
        Me.Cmd90Plus.Image = CogoTools.ToolImageResources.RotatePlus90Icon
        Me.Cmd90Plus.TabIndex = 2
        '
        'CmdAdd
        '
        Me.CmdAdd.Location = New System.Drawing.Point(372, 200)
        Me.CmdAdd.Size = New System.Drawing.Size(88, 28)
        Me.CmdAdd.Name = "CmdAdd"
        Me.CmdAdd.Text = "Add"
        Me.CmdAdd.Enabled = False
        Me.CmdAdd.TabIndex = 6
        '
        'CmdFinish
        '
        Me.CmdFinish.Location = New System.Drawing.Point(466, 200)
        Me.CmdFinish.Size = New System.Drawing.Size(88, 28)
        Me.CmdFinish.Name = "CmdFinish"
        Me.CmdFinish.Text = "Finish"
        Me.CmdFinish.TabIndex = 7
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.Label11)
        Me.GroupBox8.Controls.Add(Me.TxtDx)
        Me.GroupBox8.Controls.Add(Me.Label12)
        Me.GroupBox8.Controls.Add(Me.TxtDy)
        Me.GroupBox8.Location = New System.Drawing.Point(372, 236)
        Me.GroupBox8.Size = New System.Drawing.Size(182, 46)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Text = "Copy offset"
        Me.GroupBox8.TabIndex = 8
        Me.GroupBox8.TabStop = False
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(6, 20)
        Me.Label11.Size = New System.Drawing.Size(20, 13)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "dX"
        '
        'TxtDx
        '
        Me.TxtDx.Location = New System.Drawing.Point(26, 17)
        Me.TxtDx.Size = New System.Drawing.Size(60, 20)
        Me.TxtDx.Name = "TxtDx"
        Me.TxtDx.Text = "0"
        Me.TxtDx.TabIndex = 0
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(92, 20)
        Me.Label12.Size = New System.Drawing.Size(20, 13)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "dY"
        '
        'TxtDy
        '
        Me.TxtDy.Location = New System.Drawing.Point(112, 17)
        Me.TxtDy.Size = New System.Drawing.Size(60, 20)
        Me.TxtDy.Name = "TxtDy"
        Me.TxtDy.Text = "0"
        Me.TxtDy.TabIndex = 1
        '
        'PFlexGrid
        '
        Me.PFlexGrid.Location = New System.Drawing.Point(6, 290)
        Me.PFlexGrid.Size = New System.Drawing.Size(548, 270)
        Me.PFlexGrid.Name = "PFlexGrid"
        Me.PFlexGrid.AllowUserToAddRows = False
        Me.PFlexGrid.AllowUserToDeleteRows = False
        Me.PFlexGrid.AllowUserToResizeRows = False
        Me.PFlexGrid.ReadOnly = True
        Me.PFlexGrid.MultiSelect = False
        Me.PFlexGrid.RowHeadersVisible = False
        Me.PFlexGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.PFlexGrid.TabIndex = 9
        Me.PFlexGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.NoColumn, Me.DescriptionColumn, Me.DirectionTypeColumn})
        '
        'NoColumn
        '
        Me.NoColumn.Name = "NoColumn"
        Me.NoColumn.HeaderText = "No"
        Me.NoColumn.Width = 40
        '
        'DescriptionColumn
        '
        Me.DescriptionColumn.Name = "DescriptionColumn"
        Me.DescriptionColumn.HeaderText = "Course"
        Me.DescriptionColumn.Width = 340
        '
        'DirectionTypeColumn
        '
        Me.DirectionTypeColumn.Name = "DirectionTypeColumn"
        Me.DirectionTypeColumn.HeaderText = "Direction"
        Me.DirectionTypeColumn.Width = 140
        '
        'CmdCogoReset
        '
        Me.CmdCogoReset.Location = New System.Drawing.Point(6, 566)
        Me.CmdCogoReset.Size = New System.Drawing.Size(32, 32)
        Me.CmdCogoReset.Name = "CmdCogoReset"
        Me.CmdCogoReset.Image = CogoTools.ToolImageResources.reset1
        Me.CmdCogoReset.TabIndex = 10
        '
        'CmdZoomToTraverse
        '
        Me.CmdZoomToTraverse.Location = New System.Drawing.Point(42, 566)
        Me.CmdZoomToTraverse.Size = New System.Drawing.Size(32, 32)
        Me.CmdZoomToTraverse.Name = "CmdZoomToTraverse"
        Me.CmdZoomToTraverse.Image = CogoTools.ToolImageResources.zoom_to_traverse
        Me.CmdZoomToTraverse.TabIndex = 11
        '
        'CmdCopyTraverse
        '
        Me.CmdCopyTraverse.Location = New System.Drawing.Point(78, 566)
        Me.CmdCopyTraverse.Size = New System.Drawing.Size(32, 32)
        Me.CmdCopyTraverse.Name = "CmdCopyTraverse"
        Me.CmdCopyTraverse.Image = CogoTools.ToolImageResources.copy_traverse
        Me.CmdCopyTraverse.TabIndex = 12
        '
        'CmdExport
        '
        Me.CmdExport.Location = New System.Drawing.Point(114, 566)
        Me.CmdExport.Size = New System.Drawing.Size(32, 32)
        Me.CmdExport.Name = "CmdExport"
        Me.CmdExport.Image = CogoTools.ToolImageResources.export3
        Me.CmdExport.TabIndex = 13
        '
        'CmdImport
        '
        Me.CmdImport.Location = New System.Drawing.Point(150, 566)
        Me.CmdImport.Size = New System.Drawing.Size(32, 32)
        Me.CmdImport.Name = "CmdImport"
        Me.CmdImport.Image = CogoTools.ToolImageResources.import3
        Me.CmdImport.TabIndex = 14
        '
        'CmdSelectInverse
        '
        Me.CmdSelectInverse.Location = New System.Drawing.Point(186, 566)
        Me.CmdSelectInverse.Size = New System.Drawing.Size(32, 32)
        Me.CmdSelectInverse.Name = "CmdSelectInverse"
        Me.CmdSelectInverse.Image = CogoTools.ToolImageResources.select_inverse
        Me.CmdSelectInverse.TabIndex = 15
        '
        'CmdEditCourse
        '
        Me.CmdEditCourse.Location = New System.Drawing.Point(222, 566)
        Me.CmdEditCourse.Size = New System.Drawing.Size(32, 32)
        Me.CmdEditCourse.Name = "CmdEditCourse"
        Me.CmdEditCourse.Image = CogoTools.ToolImageResources.edit1
        Me.CmdEditCourse.TabIndex = 16
        Me.CmdEditCourse.Enabled = False
        '
        'CmdDeleteCourse
        '
        Me.CmdDeleteCourse.Location = New System.Drawing.Point(258, 566)
        Me.CmdDeleteCourse.Size = New System.Drawing.Size(32, 32)
        Me.CmdDeleteCourse.Name = "CmdDeleteCourse"
        Me.CmdDeleteCourse.Image = CogoTools.ToolImageResources.delete1
        Me.CmdDeleteCourse.TabIndex = 17
        Me.CmdDeleteCourse.Enabled = False
        '
        'FrmDir
        '
        Me.FrmDir.Controls.Add(Me.Label3)
        Me.FrmDir.Controls.Add(Me.CmbDirType)
        Me.FrmDir.Controls.Add(Me.Label4)
        Me.FrmDir.Controls.Add(Me.CmbAngType)
        Me.FrmDir.Controls.Add(Me.PicDir)
        Me.FrmDir.Location = New System.Drawing.Point(6, 6)
        Me.FrmDir.Size = New System.Drawing.Size(360, 110)
        Me.FrmDir.Name = "FrmDir"
        Me.FrmDir.Text = "Direction"
        Me.FrmDir.TabIndex = 0
        Me.FrmDir.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 24)
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Type"
        '
        'CmbDirType
        '
        Me.CmbDirType.Location = New System.Drawing.Point(80, 20)
        Me.CmbDirType.Size = New System.Drawing.Size(180, 21)
        Me.CmbDirType.Name = "CmbDirType"
        Me.CmbDirType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbDirType.TabIndex = 0
        Me.CmbDirType.Items.AddRange(New Object() {StringTable.GetString(15553), StringTable.GetString(15580), StringTable.GetString(15607), StringTable.GetString(15618)})
        Me.CmbDirType.SelectedIndex = Math.Max(0, Me.CmbDirType.FindStringExact(SettingsAccess.Settings.cogoDirType))
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 54)
        Me.Label4.Size = New System.Drawing.Size(70, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Units"
        '
        'CmbAngType
        '
        Me.CmbAngType.Location = New System.Drawing.Point(80, 50)
        Me.CmbAngType.Size = New System.Drawing.Size(180, 21)
        Me.CmbAngType.Name = "CmbAngType"
        Me.CmbAngType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbAngType.TabIndex = 1
        Me.CmbAngType.Items.AddRange(New Object() {StringTable.GetString(15651), StringTable.GetString(15666), StringTable.GetString(15697), StringTable.GetString(15744), StringTable.GetString(15761)})
        Me.CmbAngType.SelectedIndex = Math.Max(0, Me.CmbAngType.FindStringExact(SettingsAccess.Settings.cogoDirUnits))
        '
        'PicDir
        '
        Me.PicDir.Location = New System.Drawing.Point(276, 16)
        Me.PicDir.Size = New System.Drawing.Size(72, 72)
        Me.PicDir.Name = "PicDir"
        Me.PicDir.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PicDir.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.TxtLPrec)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.TxtAPrec)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 122)
        Me.GroupBox5.Size = New System.Drawing.Size(360, 80)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Text = "Precision"
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 24)
        Me.Label7.Size = New System.Drawing.Size(70, 13)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Linear"
        '
        'TxtLPrec
        '
        Me.TxtLPrec.Location = New System.Drawing.Point(80, 20)
        Me.TxtLPrec.Size = New System.Drawing.Size(60, 20)
        Me.TxtLPrec.Name = "TxtLPrec"
        Me.TxtLPrec.Text = CStr(SettingsAccess.Settings.cogoLinPrec)
        Me.TxtLPrec.TabIndex = 0
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 52)
        Me.Label8.Size = New System.Drawing.Size(70, 13)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Angular"
        '
        'TxtAPrec
        '
        Me.TxtAPrec.Location = New System.Drawing.Point(80, 48)
        Me.TxtAPrec.Size = New System.Drawing.Size(60, 20)
        Me.TxtAPrec.Name = "TxtAPrec"
        Me.TxtAPrec.Text = CStr(SettingsAccess.Settings.cogoAngPrec)
        Me.TxtAPrec.TabIndex = 1
        '
        'GrLinUnits
        '
        Me.GrLinUnits.Controls.Add(Me.Label9)
        Me.GrLinUnits.Controls.Add(Me.CmbInputLinUnits)
        Me.GrLinUnits.Controls.Add(Me.Label10)
        Me.GrLinUnits.Controls.Add(Me.LabOutLinUnits)
        Me.GrLinUnits.Location = New System.Drawing.Point(6, 208)
        Me.GrLinUnits.Size = New System.Drawing.Size(360, 80)
        Me.GrLinUnits.Name = "GrLinUnits"
        Me.GrLinUnits.Text = "Linear units"
        Me.GrLinUnits.TabIndex = 2
        Me.GrLinUnits.TabStop = False
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 24)
        Me.Label9.Size = New System.Drawing.Size(70, 13)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Input"
        '
        'CmbInputLinUnits
        '
        Me.CmbInputLinUnits.Location = New System.Drawing.Point(80, 20)
        Me.CmbInputLinUnits.Size = New System.Drawing.Size(180, 21)
        Me.CmbInputLinUnits.Name = "CmbInputLinUnits"
        Me.CmbInputLinUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbInputLinUnits.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(8, 52)
        Me.Label10.Size = New System.Drawing.Size(70, 13)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Output"
        '
        'LabOutLinUnits
        '
        Me.LabOutLinUnits.Location = New System.Drawing.Point(80, 52)
        Me.LabOutLinUnits.Size = New System.Drawing.Size(180, 13)
        Me.LabOutLinUnits.Name = "LabOutLinUnits"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.OpOpen)
        Me.GroupBox9.Controls.Add(Me.OpClosed)
        Me.GroupBox9.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox9.Size = New System.Drawing.Size(360, 50)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Text = "Traverse"
        Me.GroupBox9.TabIndex = 0
        Me.GroupBox9.TabStop = False
        '
        'OpOpen
        '
        Me.OpOpen.Location = New System.Drawing.Point(8, 20)
        Me.OpOpen.Size = New System.Drawing.Size(80, 17)
        Me.OpOpen.Name = "OpOpen"
        Me.OpOpen.Text = "Open"
        Me.OpOpen.Checked = True
        Me.OpOpen.TabIndex = 0
        Me.OpOpen.TabStop = True
        '
        'OpClosed
        '
        Me.OpClosed.Location = New System.Drawing.Point(100, 20)
        Me.OpClosed.Size = New System.Drawing.Size(80, 17)
        Me.OpClosed.Name = "OpClosed"
        Me.OpClosed.Text = "Closed"
        Me.OpClosed.TabIndex = 1
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Label13)
        Me.GroupBox10.Controls.Add(Me.LabDeltaX)
        Me.GroupBox10.Controls.Add(Me.Label14)
        Me.GroupBox10.Controls.Add(Me.LabDeltaY)
        Me.GroupBox10.Controls.Add(Me.Label15)
        Me.GroupBox10.Controls.Add(Me.LabDelta)
        Me.GroupBox10.Controls.Add(Me.Label16)
        Me.GroupBox10.Controls.Add(Me.LabAcc)
        Me.GroupBox10.Location = New System.Drawing.Point(6, 62)
        Me.GroupBox10.Size = New System.Drawing.Size(360, 120)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Text = "Misclosure"
        Me.GroupBox10.TabIndex = 1
        Me.GroupBox10.TabStop = False
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(8, 22)
        Me.Label13.Size = New System.Drawing.Size(86, 13)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "dX"
        '
        'LabDeltaX
        '
        Me.LabDeltaX.Location = New System.Drawing.Point(100, 22)
        Me.LabDeltaX.Size = New System.Drawing.Size(240, 13)
        Me.LabDeltaX.Name = "LabDeltaX"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(8, 46)
        Me.Label14.Size = New System.Drawing.Size(86, 13)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "dY"
        '
        'LabDeltaY
        '
        Me.LabDeltaY.Location = New System.Drawing.Point(100, 46)
        Me.LabDeltaY.Size = New System.Drawing.Size(240, 13)
        Me.LabDeltaY.Name = "LabDeltaY"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(8, 70)
        Me.Label15.Size = New System.Drawing.Size(86, 13)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "Distance"
        '
        'LabDelta
        '
        Me.LabDelta.Location = New System.Drawing.Point(100, 70)
        Me.LabDelta.Size = New System.Drawing.Size(240, 13)
        Me.LabDelta.Name = "LabDelta"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(8, 94)
        Me.Label16.Size = New System.Drawing.Size(86, 13)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Accuracy 1:"
        '
        'LabAcc
        '
        Me.LabAcc.Location = New System.Drawing.Point(100, 94)
        Me.LabAcc.Size = New System.Drawing.Size(240, 13)
        Me.LabAcc.Name = "LabAcc"
        '
        'CmdCalcMis
        '
        Me.CmdCalcMis.Location = New System.Drawing.Point(6, 190)
        Me.CmdCalcMis.Size = New System.Drawing.Size(86, 28)
        Me.CmdCalcMis.Name = "CmdCalcMis"
        Me.CmdCalcMis.Text = "Calculate"
        Me.CmdCalcMis.Enabled = False
        Me.CmdCalcMis.TabIndex = 2
        '
        'CmdAdjust
        '
        Me.CmdAdjust.Location = New System.Drawing.Point(98, 190)
        Me.CmdAdjust.Size = New System.Drawing.Size(86, 28)
        Me.CmdAdjust.Name = "CmdAdjust"
        Me.CmdAdjust.Text = "Adjust"
        Me.CmdAdjust.Enabled = False
        Me.CmdAdjust.TabIndex = 3
        '
        'CmdAccept
        '
        Me.CmdAccept.Location = New System.Drawing.Point(190, 190)
        Me.CmdAccept.Size = New System.Drawing.Size(86, 28)
        Me.CmdAccept.Name = "CmdAccept"
        Me.CmdAccept.Text = "Accept"
        Me.CmdAccept.Enabled = False
        Me.CmdAccept.TabIndex = 4
        '
        'CmdReject
        '
        Me.CmdReject.Location = New System.Drawing.Point(282, 190)
        Me.CmdReject.Size = New System.Drawing.Size(86, 28)
        Me.CmdReject.Name = "CmdReject"
        Me.CmdReject.Text = "Reject"
        Me.CmdReject.Enabled = False
        Me.CmdReject.TabIndex = 5
        '
        'PFlexGridAtt
        '
        Me.PFlexGridAtt.Location = New System.Drawing.Point(6, 6)
        Me.PFlexGridAtt.Size = New System.Drawing.Size(380, 250)
        Me.PFlexGridAtt.Name = "PFlexGridAtt"
        Me.PFlexGridAtt.TabIndex = 0
        Me.PFlexGridAtt.AllowUserToAddRows = False
        Me.PFlexGridAtt.AllowUserToDeleteRows = False
        Me.PFlexGridAtt.AllowUserToResizeRows = False
        Me.PFlexGridAtt.RowHeadersVisible = False
        Me.PFlexGridAtt.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3})
        '
        'Column1
        '
        Me.Column1.Name = "Column1"
        Me.Column1.HeaderText = "Field"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 140
        '
        'Column2
        '
        Me.Column2.Name = "Column2"
        Me.Column2.HeaderText = "Use"
        Me.Column2.Width = 40
        '
        'Column3
        '
        Me.Column3.Name = "Column3"
        Me.Column3.HeaderText = "Value"
        Me.Column3.Width = 180
        '
        'ListSubtype
        '
        Me.ListSubtype.Location = New System.Drawing.Point(392, 6)
        Me.ListSubtype.Size = New System.Drawing.Size(162, 121)
        Me.ListSubtype.Name = "ListSubtype"
        Me.ListSubtype.TabIndex = 1
        '
        'ListDomain
        '
        Me.ListDomain.Location = New System.Drawing.Point(392, 134)
        Me.ListDomain.Size = New System.Drawing.Size(162, 121)
        Me.ListDomain.Name = "ListDomain"
        Me.ListDomain.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(6, 262)
        Me.Button1.Size = New System.Drawing.Size(80, 24)
        Me.Button1.Name = "Button1"
        Me.Button1.Text = "All"
        Me.Button1.TabIndex = 3
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(92, 262)
        Me.Button2.Size = New System.Drawing.Size(80, 24)
        Me.Button2.Name = "Button2"
        Me.Button2.Text = "None"
        Me.Button2.TabIndex = 4
        '
        'gridvertices
        '
        Me.gridvertices.Location = New System.Drawing.Point(6, 294)
        Me.gridvertices.Size = New System.Drawing.Size(380, 140)
        Me.gridvertices.Name = "gridvertices"
        Me.gridvertices.TabIndex = 5
        Me.gridvertices.AllowUserToAddRows = False
        Me.gridvertices.AllowUserToDeleteRows = False
        Me.gridvertices.AllowUserToResizeRows = False
        Me.gridvertices.RowHeadersVisible = False
        Me.gridvertices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VertexNoColumn, Me.VertexXColumn, Me.VertexYColumn, Me.VertexZColumn, Me.VertexMColumn})
        '
        'VertexNoColumn
        '
        Me.VertexNoColumn.Name = "VertexNoColumn"
        Me.VertexNoColumn.HeaderText = "No"
        Me.VertexNoColumn.Width = 40
        '
        'VertexXColumn
        '
        Me.VertexXColumn.Name = "VertexXColumn"
        Me.VertexXColumn.HeaderText = "X"
        Me.VertexXColumn.Width = 90
        '
        'VertexYColumn
        '
        Me.VertexYColumn.Name = "VertexYColumn"
        Me.VertexYColumn.HeaderText = "Y"
        Me.VertexYColumn.Width = 90
        '
        'VertexZColumn
        '
        Me.VertexZColumn.Name = "VertexZColumn"
        Me.VertexZColumn.HeaderText = "Z"
        Me.VertexZColumn.Width = 70
        '
        'VertexMColumn
        '
        Me.VertexMColumn.Name = "VertexMColumn"
        Me.VertexMColumn.HeaderText = "M"
        Me.VertexMColumn.Width = 70
        '
        'comboboxZ
        '
        Me.comboboxZ.Location = New System.Drawing.Point(392, 294)
        Me.comboboxZ.Size = New System.Drawing.Size(76, 21)
        Me.comboboxZ.Name = "comboboxZ"
        Me.comboboxZ.TabIndex = 6
        Me.comboboxZ.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
        '
        'comboboxM
        '
        Me.comboboxM.Location = New System.Drawing.Point(476, 294)
        Me.comboboxM.Size = New System.Drawing.Size(78, 21)
        Me.comboboxM.Name = "comboboxM"
        Me.comboboxM.TabIndex = 7
        Me.comboboxM.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
        '
        'comboconfig
        '
        Me.comboconfig.Location = New System.Drawing.Point(392, 324)
        Me.comboconfig.Size = New System.Drawing.Size(162, 21)
        Me.comboconfig.Name = "comboconfig"
        Me.comboconfig.TabIndex = 8
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(392, 352)
        Me.txtSearch.Size = New System.Drawing.Size(162, 20)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.TabIndex = 9
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(392, 378)
        Me.btnSearch.Size = New System.Drawing.Size(162, 40)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Enabled = False
        Me.btnSearch.TabIndex = 10
        '
        'tolbl
        '
        Me.tolbl.Location = New System.Drawing.Point(392, 424)
        Me.tolbl.Size = New System.Drawing.Size(162, 13)
        Me.tolbl.Name = "tolbl"
        Me.tolbl.Visible = False
        '
        'fieldupdate
        '
        Me.fieldupdate.Location = New System.Drawing.Point(392, 444)
        Me.fieldupdate.Size = New System.Drawing.Size(162, 20)
        Me.fieldupdate.Name = "fieldupdate"
        Me.fieldupdate.Enabled = False
        Me.fieldupdate.TabIndex = 11
        '
        'textboxModify
        '
        Me.textboxModify.Location = New System.Drawing.Point(392, 470)
        Me.textboxModify.Size = New System.Drawing.Size(162, 20)
        Me.textboxModify.Name = "textboxModify"
        Me.textboxModify.TabIndex = 12
        '
        'gridcodeconfig
        '
        Me.gridcodeconfig.Location = New System.Drawing.Point(6, 440)
        Me.gridcodeconfig.Size = New System.Drawing.Size(380, 160)
        Me.gridcodeconfig.Name = "gridcodeconfig"
        Me.gridcodeconfig.TabIndex = 13
        Me.gridcodeconfig.AllowUserToAddRows = False
        Me.gridcodeconfig.AllowUserToDeleteRows = False
        Me.gridcodeconfig.AllowUserToResizeRows = False
        Me.gridcodeconfig.RowHeadersVisible = False
        Me.gridcodeconfig.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CodeFieldColumn, Me.CodeUseColumn, Me.CodeValueColumn})
        '
        'CodeFieldColumn
        '
        Me.CodeFieldColumn.Name = "CodeFieldColumn"
        Me.CodeFieldColumn.HeaderText = "Field"
        Me.CodeFieldColumn.ReadOnly = True
        Me.CodeFieldColumn.Width = 140
        '
        'CodeUseColumn
        '
        Me.CodeUseColumn.Name = "CodeUseColumn"
        Me.CodeUseColumn.HeaderText = "Use"
        Me.CodeUseColumn.Width = 40
        '
        'CodeValueColumn
        '
        Me.CodeValueColumn.Name = "CodeValueColumn"
        Me.CodeValueColumn.HeaderText = "Value"
        Me.CodeValueColumn.Width = 180
        '
        'CogoForm
        '
        Me.ClientSize = New System.Drawing.Size(568, 640)
        Me.Controls.Add(Me.TabCogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CogoForm"
        Me.ShowInTaskbar = False
        Me.Text = "COGO"
        CType(Me.PFlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicDir, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PFlexGridAtt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridvertices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridcodeconfig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.GrLinUnits.ResumeLayout(False)
        Me.GrLinUnits.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.FrmDir.ResumeLayout(False)
        Me.FrmDir.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.FrQuickDir.ResumeLayout(False)
        Me.FrQuickDir.PerformLayout()
        Me.FrTanCurve.ResumeLayout(False)
        Me.FrTanCurve.PerformLayout()
        Me.FrCurve.ResumeLayout(False)
        Me.FrCurve.PerformLayout()
        Me.FrStraight.ResumeLayout(False)
        Me.FrStraight.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.FraStart.ResumeLayout(False)
        Me.FraStart.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabCogo.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
End Namespace
