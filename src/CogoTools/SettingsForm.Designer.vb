Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsForm
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        AddHandler CmdCancel.Click, AddressOf CmdCancel_Click
        AddHandler CmdOK.Click, AddressOf CmdOK_Click
        AddHandler TabSettings.SelectedIndexChanged, AddressOf TabSettings_SelectedIndexChanged
        AddHandler CmdRegular.Click, AddressOf CmdRegular_Click
        AddHandler CmdPseudo.Click, AddressOf CmdPseudo_Click
        AddHandler CmdDangle.Click, AddressOf CmdDangle_Click
        AddHandler TxtMaxNodes.LostFocus, AddressOf TxtMax_LostFocus
        AddHandler TxtMaxNodes.KeyPress, AddressOf TxtMax_KeyPress
        AddHandler TxtMaxArrows.LostFocus, AddressOf TxtMax_LostFocus
        AddHandler TxtMaxArrows.KeyPress, AddressOf TxtMax_KeyPress
        AddHandler CmdArrows.Click, AddressOf CmdArrows_Click
        AddHandler TxtMaxDups.LostFocus, AddressOf TxtMax_LostFocus
        AddHandler TxtMaxDups.KeyPress, AddressOf TxtMax_KeyPress
        AddHandler CmdDups.Click, AddressOf CmdDups_Click
        AddHandler CmdOutColor.Click, AddressOf CmdOutColor_Click
        AddHandler CmdFillOverlaps.Click, AddressOf CmdFillOverlaps_Click
        AddHandler CmdOutColorGaps.Click, AddressOf CmdOutColorGaps_Click
        AddHandler CmdFillGaps.Click, AddressOf CmdFillGaps_Click
        AddHandler TxtMaxVertices.LostFocus, AddressOf TxtMax_LostFocus
        AddHandler TxtMaxVertices.KeyPress, AddressOf TxtMax_KeyPress
        AddHandler CmdVertexColor.Click, AddressOf CmdVertexColor_Click
        AddHandler CmbLay.SelectedIndexChanged, AddressOf CmbLay_SelectedIndexChanged
        AddHandler PFlexGrid.CellClick, AddressOf PFlexGrid_CellClick
        AddHandler CmdSaveAtt.Click, AddressOf CmdSaveAtt_Click
        AddHandler CmdHelp.Click, AddressOf CmdHelp_Click
        AddHandler CmdApply.Click, AddressOf CmdApply_Click
        AddHandler CmdDefaults.Click, AddressOf CmdDefaults_Click
        AddHandler TxtGD4.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtGD4.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler TxtGD3.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtGD3.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler TxtOffset.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtOffset.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler CmbLayTolPl0.SelectedIndexChanged, AddressOf CmbLayTolPl0_SelectedIndexChanged
        AddHandler TxtFuzzy0.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtFuzzy0.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler TxtGD2.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtGD2.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler TxtGD1.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtGD1.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler TxtGD0.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtGD0.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler CmbLayTolPl1.SelectedIndexChanged, AddressOf CmbLayTolPl1_SelectedIndexChanged
        AddHandler TxtFuzzy1.LostFocus, AddressOf TxtTolerance_LostFocus
        AddHandler TxtFuzzy1.KeyPress, AddressOf TxtTolerance_KeyPress
        AddHandler LabWeb.Click, AddressOf LabWeb_Click
        AddHandler LabSupport.Click, AddressOf LabSupport_Click
        AddHandler LabRegister.Click, AddressOf LabRegister_Click
        AddHandler LabPurchase.Click, AddressOf LabPurchase_Click
        AddHandler LabETS.Click, AddressOf LabETS_Click
        AddHandler LabETGT.Click, AddressOf LabETGT_Click
        AddHandler LstOptions.Click, AddressOf LstOptions_Click
        AddHandler LstFields.Click, AddressOf LstFields_Click
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTips As System.Windows.Forms.ToolTip
    Public WithEvents CmdCancel As System.Windows.Forms.Button
    Public WithEvents CmdOK As System.Windows.Forms.Button
    Friend WithEvents TabSettings As System.Windows.Forms.TabControl
    Friend WithEvents PgAttributes As System.Windows.Forms.TabPage
    Friend WithEvents PgDraw As System.Windows.Forms.TabPage
    Friend WithEvents PgPolyline As System.Windows.Forms.TabPage
    Friend WithEvents PgPolygon As System.Windows.Forms.TabPage
    Friend WithEvents PgAbout As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkRegular As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPseudo As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDangles As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdRegular As System.Windows.Forms.Button
    Friend WithEvents CmdPseudo As System.Windows.Forms.Button
    Friend WithEvents CmdDangle As System.Windows.Forms.Button
    Friend WithEvents ChkTrueCoords As System.Windows.Forms.CheckBox
    Friend WithEvents TxtMaxNodes As System.Windows.Forms.TextBox
    Friend WithEvents CmbNodeSize As System.Windows.Forms.ComboBox
    Friend WithEvents CmbStyle As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtMaxArrows As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CmdArrows As System.Windows.Forms.Button
    Friend WithEvents CmbArrowLoc As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmbArrowSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtMaxDups As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CmbLineWidth As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents CmdDups As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdOutColor As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents CmbOutWidth As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents CmdFillOverlaps As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CmdOutColorGaps As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents CmbOutWidthGaps As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents CmdFillGaps As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtMaxVertices As System.Windows.Forms.TextBox
    Friend WithEvents CmbVertexSize As System.Windows.Forms.ComboBox
    Friend WithEvents CmbVertexStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents CmdVertexColor As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents CmbVertexLayer As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents CmbLay As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents OpSplitRangeCont As System.Windows.Forms.RadioButton
    Friend WithEvents OpSplitRangeOver As System.Windows.Forms.RadioButton
    Friend WithEvents PFlexGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents CmdSaveAtt As System.Windows.Forms.Button
    Public WithEvents CmdHelp As System.Windows.Forms.Button
    Public WithEvents CmdApply As System.Windows.Forms.Button
    Public WithEvents CmdDefaults As System.Windows.Forms.Button
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkUseSettings5 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseSettings6 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseSettings4 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseSettings3 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseSettings2 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseSettings1 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseSettings0 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents CmbSmooth4 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSmooth3 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSmooth2 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSmooth1 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbSmooth0 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtGD4 As System.Windows.Forms.TextBox
    Friend WithEvents TxtGD3 As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents OpType2 As System.Windows.Forms.RadioButton
    Friend WithEvents OpType1 As System.Windows.Forms.RadioButton
    Friend WithEvents OpType0 As System.Windows.Forms.RadioButton
    Friend WithEvents TxtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbPolygonAction As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbPolylineAction As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents CmbLayTolPl0 As System.Windows.Forms.ComboBox
    Friend WithEvents TxtFuzzy0 As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtGD2 As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents TxtGD1 As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtGD0 As System.Windows.Forms.TextBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents GroupBox20 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbGaps As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox19 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbReshapePriority As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox18 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbPl2PgAction As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents CmbAddPriority As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox21 As System.Windows.Forms.GroupBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents CmbLayTolPl1 As System.Windows.Forms.ComboBox
    Friend WithEvents TxtFuzzy1 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox22 As System.Windows.Forms.GroupBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents GroupBox23 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkMapTopology As System.Windows.Forms.CheckBox
    Friend WithEvents ChkTrueArcs As System.Windows.Forms.CheckBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents GroupBox24 As System.Windows.Forms.GroupBox
    Friend WithEvents LabWeb As System.Windows.Forms.Label
    Friend WithEvents LabSupport As System.Windows.Forms.Label
    Friend WithEvents LabRegister As System.Windows.Forms.Label
    Friend WithEvents LabPurchase As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents LabLicensed As System.Windows.Forms.Label
    Friend WithEvents LabRegister0 As System.Windows.Forms.Label
    Friend WithEvents LabLic0 As System.Windows.Forms.Label
    Friend WithEvents LabCompany As System.Windows.Forms.Label
    Friend WithEvents LabBuilt As System.Windows.Forms.Label
    Friend WithEvents LabVersion As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents GroupBox26 As System.Windows.Forms.GroupBox
    Friend WithEvents LabETS As System.Windows.Forms.Label
    Friend WithEvents LabETGT As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabTitle As System.Windows.Forms.Label
    Friend WithEvents LabDescription As System.Windows.Forms.Label
    Friend WithEvents DlgColor As System.Windows.Forms.ColorDialog
    Friend WithEvents LstOptions As System.Windows.Forms.ListBox
    Friend WithEvents LstFields As System.Windows.Forms.ListBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PairedField As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.DlgColor = New System.Windows.Forms.ColorDialog
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LabTitle = New System.Windows.Forms.Label
        Me.LabDescription = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.TabSettings = New System.Windows.Forms.TabControl
        Me.PgAttributes = New System.Windows.Forms.TabPage
        Me.PgDraw = New System.Windows.Forms.TabPage
        Me.PgPolyline = New System.Windows.Forms.TabPage
        Me.PgPolygon = New System.Windows.Forms.TabPage
        Me.PgAbout = New System.Windows.Forms.TabPage
        Me.CmdHelp = New System.Windows.Forms.Button
        Me.CmdDefaults = New System.Windows.Forms.Button
        Me.CmdApply = New System.Windows.Forms.Button
        Me.CmdOK = New System.Windows.Forms.Button
        Me.CmdCancel = New System.Windows.Forms.Button
        ' attributes page
        Me.Label22 = New System.Windows.Forms.Label
        Me.CmbLay = New System.Windows.Forms.ComboBox
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.OpSplitRangeOver = New System.Windows.Forms.RadioButton
        Me.OpSplitRangeCont = New System.Windows.Forms.RadioButton
        Me.PFlexGrid = New System.Windows.Forms.DataGridView
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.PairedField = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.LstOptions = New System.Windows.Forms.ListBox
        Me.LstFields = New System.Windows.Forms.ListBox
        Me.CmdSaveAtt = New System.Windows.Forms.Button
        ' draw page
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ChkDangles = New System.Windows.Forms.CheckBox
        Me.ChkPseudo = New System.Windows.Forms.CheckBox
        Me.ChkRegular = New System.Windows.Forms.CheckBox
        Me.CmdDangle = New System.Windows.Forms.Button
        Me.CmdPseudo = New System.Windows.Forms.Button
        Me.CmdRegular = New System.Windows.Forms.Button
        Me.ChkTrueCoords = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.CmbStyle = New System.Windows.Forms.ComboBox
        Me.CmbNodeSize = New System.Windows.Forms.ComboBox
        Me.TxtMaxNodes = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.CmdArrows = New System.Windows.Forms.Button
        Me.CmbArrowSize = New System.Windows.Forms.ComboBox
        Me.CmbArrowLoc = New System.Windows.Forms.ComboBox
        Me.TxtMaxArrows = New System.Windows.Forms.TextBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.CmdDups = New System.Windows.Forms.Button
        Me.CmbLineWidth = New System.Windows.Forms.ComboBox
        Me.TxtMaxDups = New System.Windows.Forms.TextBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.CmdOutColor = New System.Windows.Forms.Button
        Me.CmbOutWidth = New System.Windows.Forms.ComboBox
        Me.CmdFillOverlaps = New System.Windows.Forms.Button
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.CmdOutColorGaps = New System.Windows.Forms.Button
        Me.CmbOutWidthGaps = New System.Windows.Forms.ComboBox
        Me.CmdFillGaps = New System.Windows.Forms.Button
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.TxtMaxVertices = New System.Windows.Forms.TextBox
        Me.CmbVertexSize = New System.Windows.Forms.ComboBox
        Me.CmbVertexStyle = New System.Windows.Forms.ComboBox
        Me.CmdVertexColor = New System.Windows.Forms.Button
        Me.CmbVertexLayer = New System.Windows.Forms.ComboBox
        ' polyline page
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.ChkUseSettings0 = New System.Windows.Forms.CheckBox
        Me.ChkUseSettings1 = New System.Windows.Forms.CheckBox
        Me.ChkUseSettings2 = New System.Windows.Forms.CheckBox
        Me.ChkUseSettings3 = New System.Windows.Forms.CheckBox
        Me.ChkUseSettings4 = New System.Windows.Forms.CheckBox
        Me.ChkUseSettings5 = New System.Windows.Forms.CheckBox
        Me.ChkUseSettings6 = New System.Windows.Forms.CheckBox
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.CmbSmooth0 = New System.Windows.Forms.ComboBox
        Me.CmbSmooth1 = New System.Windows.Forms.ComboBox
        Me.CmbSmooth2 = New System.Windows.Forms.ComboBox
        Me.CmbSmooth3 = New System.Windows.Forms.ComboBox
        Me.CmbSmooth4 = New System.Windows.Forms.ComboBox
        Me.GroupBox15 = New System.Windows.Forms.GroupBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.TxtGD0 = New System.Windows.Forms.TextBox
        Me.GroupBox16 = New System.Windows.Forms.GroupBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.Label39 = New System.Windows.Forms.Label
        Me.TxtGD1 = New System.Windows.Forms.TextBox
        Me.TxtGD2 = New System.Windows.Forms.TextBox
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.TxtGD3 = New System.Windows.Forms.TextBox
        Me.TxtGD4 = New System.Windows.Forms.TextBox
        Me.GroupBox11 = New System.Windows.Forms.GroupBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.OpType0 = New System.Windows.Forms.RadioButton
        Me.OpType1 = New System.Windows.Forms.RadioButton
        Me.OpType2 = New System.Windows.Forms.RadioButton
        Me.Label32 = New System.Windows.Forms.Label
        Me.TxtOffset = New System.Windows.Forms.TextBox
        Me.GroupBox12 = New System.Windows.Forms.GroupBox
        Me.CmbPolylineAction = New System.Windows.Forms.ComboBox
        Me.GroupBox14 = New System.Windows.Forms.GroupBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.CmbLayTolPl0 = New System.Windows.Forms.ComboBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.TxtFuzzy0 = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        ' polygon page
        Me.GroupBox13 = New System.Windows.Forms.GroupBox
        Me.CmbPolygonAction = New System.Windows.Forms.ComboBox
        Me.GroupBox17 = New System.Windows.Forms.GroupBox
        Me.CmbAddPriority = New System.Windows.Forms.ComboBox
        Me.GroupBox18 = New System.Windows.Forms.GroupBox
        Me.CmbPl2PgAction = New System.Windows.Forms.ComboBox
        Me.GroupBox19 = New System.Windows.Forms.GroupBox
        Me.CmbReshapePriority = New System.Windows.Forms.ComboBox
        Me.GroupBox20 = New System.Windows.Forms.GroupBox
        Me.CmbGaps = New System.Windows.Forms.ComboBox
        Me.GroupBox21 = New System.Windows.Forms.GroupBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.CmbLayTolPl1 = New System.Windows.Forms.ComboBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.TxtFuzzy1 = New System.Windows.Forms.TextBox
        Me.GroupBox23 = New System.Windows.Forms.GroupBox
        Me.ChkMapTopology = New System.Windows.Forms.CheckBox
        Me.ChkTrueArcs = New System.Windows.Forms.CheckBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.GroupBox22 = New System.Windows.Forms.GroupBox
        Me.Label31 = New System.Windows.Forms.Label
        ' about page
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Label49 = New System.Windows.Forms.Label
        Me.LabVersion = New System.Windows.Forms.Label
        Me.LabBuilt = New System.Windows.Forms.Label
        Me.LabCompany = New System.Windows.Forms.Label
        Me.LabLicensed = New System.Windows.Forms.Label
        Me.LabLic0 = New System.Windows.Forms.Label
        Me.LabRegister0 = New System.Windows.Forms.Label
        Me.GroupBox24 = New System.Windows.Forms.GroupBox
        Me.Label44 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.LabWeb = New System.Windows.Forms.Label
        Me.LabSupport = New System.Windows.Forms.Label
        Me.LabRegister = New System.Windows.Forms.Label
        Me.LabPurchase = New System.Windows.Forms.Label
        Me.GroupBox26 = New System.Windows.Forms.GroupBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.LabETS = New System.Windows.Forms.Label
        Me.LabETGT = New System.Windows.Forms.Label
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PFlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1: the title band
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.LabTitle)
        Me.Panel1.Controls.Add(Me.LabDescription)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(600, 48)
        Me.LabTitle.Font = New System.Drawing.Font(Me.LabTitle.Font, System.Drawing.FontStyle.Bold)
        Me.LabTitle.Location = New System.Drawing.Point(8, 6)
        Me.LabTitle.Name = "LabTitle"
        Me.LabTitle.Size = New System.Drawing.Size(480, 18)
        Me.LabTitle.Text = "Settings"
        Me.LabDescription.Location = New System.Drawing.Point(8, 26)
        Me.LabDescription.Name = "LabDescription"
        Me.LabDescription.Size = New System.Drawing.Size(480, 16)
        Me.PictureBox1.Image = ToolImageResources.etgt_settings
        Me.PictureBox1.Location = New System.Drawing.Point(556, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'TabSettings: the page order is the index kept in Settings.CurTab
        '
        Me.TabSettings.Controls.Add(Me.PgAttributes)
        Me.TabSettings.Controls.Add(Me.PgDraw)
        Me.TabSettings.Controls.Add(Me.PgPolyline)
        Me.TabSettings.Controls.Add(Me.PgPolygon)
        Me.TabSettings.Controls.Add(Me.PgAbout)
        Me.TabSettings.Location = New System.Drawing.Point(8, 56)
        Me.TabSettings.Name = "TabSettings"
        Me.TabSettings.SelectedIndex = 0
        Me.TabSettings.Size = New System.Drawing.Size(584, 430)
        Me.TabSettings.TabIndex = 0
        Me.PgAttributes.Name = "PgAttributes"
        Me.PgAttributes.Text = "Attributes"
        Me.PgAttributes.UseVisualStyleBackColor = True
        Me.PgDraw.Name = "PgDraw"
        Me.PgDraw.Text = "Draw"
        Me.PgDraw.UseVisualStyleBackColor = True
        Me.PgPolyline.Name = "PgPolyline"
        Me.PgPolyline.Text = "Polyline"
        Me.PgPolyline.UseVisualStyleBackColor = True
        Me.PgPolygon.Name = "PgPolygon"
        Me.PgPolygon.Text = "Polygon"
        Me.PgPolygon.UseVisualStyleBackColor = True
        Me.PgAbout.Name = "PgAbout"
        Me.PgAbout.Text = "About"
        Me.PgAbout.UseVisualStyleBackColor = True
        '
        'PgAttributes: the rules that split, pair and merge carry each field's value by
        '
        Me.Label22.Location = New System.Drawing.Point(8, 12)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(60, 16)
        Me.Label22.Text = "Layer"
        Me.CmbLay.Location = New System.Drawing.Point(72, 8)
        Me.CmbLay.Name = "CmbLay"
        Me.CmbLay.Size = New System.Drawing.Size(250, 21)
        Me.CmbLay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GroupBox7.Controls.Add(Me.OpSplitRangeOver)
        Me.GroupBox7.Controls.Add(Me.OpSplitRangeCont)
        Me.GroupBox7.Location = New System.Drawing.Point(336, 2)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(232, 44)
        Me.GroupBox7.Text = "Split ranges"
        Me.OpSplitRangeOver.Location = New System.Drawing.Point(8, 18)
        Me.OpSplitRangeOver.Name = "OpSplitRangeOver"
        Me.OpSplitRangeOver.Size = New System.Drawing.Size(100, 20)
        Me.OpSplitRangeOver.Text = "Overlapping"
        Me.OpSplitRangeCont.Location = New System.Drawing.Point(118, 18)
        Me.OpSplitRangeCont.Name = "OpSplitRangeCont"
        Me.OpSplitRangeCont.Size = New System.Drawing.Size(100, 20)
        Me.OpSplitRangeCont.Text = "Continuous"
        Me.Column1.HeaderText = "Field"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column2.HeaderText = "Split"
        Me.Column2.Name = "Column2"
        Me.PairedField.HeaderText = "Pair"
        Me.PairedField.Name = "PairedField"
        Me.Column3.HeaderText = "Union"
        Me.Column3.Name = "Column3"
        Me.PFlexGrid.AllowUserToAddRows = False
        Me.PFlexGrid.AllowUserToDeleteRows = False
        Me.PFlexGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PFlexGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.PairedField, Me.Column3})
        Me.PFlexGrid.Location = New System.Drawing.Point(8, 52)
        Me.PFlexGrid.Name = "PFlexGrid"
        Me.PFlexGrid.RowHeadersVisible = False
        Me.PFlexGrid.Size = New System.Drawing.Size(560, 310)
        Me.LstOptions.Location = New System.Drawing.Point(8, 52)
        Me.LstOptions.Name = "LstOptions"
        Me.LstOptions.Size = New System.Drawing.Size(150, 95)
        Me.LstOptions.Visible = False
        Me.LstFields.Location = New System.Drawing.Point(8, 52)
        Me.LstFields.Name = "LstFields"
        Me.LstFields.Size = New System.Drawing.Size(150, 95)
        Me.LstFields.Visible = False
        Me.CmdSaveAtt.Location = New System.Drawing.Point(493, 370)
        Me.CmdSaveAtt.Name = "CmdSaveAtt"
        Me.CmdSaveAtt.Size = New System.Drawing.Size(75, 25)
        Me.CmdSaveAtt.Text = "Save"
        Me.CmdSaveAtt.UseVisualStyleBackColor = True
        ' the two pick lists lie over the grid, so they come first in the page's z-order
        Me.PgAttributes.Controls.Add(Me.LstOptions)
        Me.PgAttributes.Controls.Add(Me.LstFields)
        Me.PgAttributes.Controls.Add(Me.Label22)
        Me.PgAttributes.Controls.Add(Me.CmbLay)
        Me.PgAttributes.Controls.Add(Me.GroupBox7)
        Me.PgAttributes.Controls.Add(Me.PFlexGrid)
        Me.PgAttributes.Controls.Add(Me.CmdSaveAtt)
        '
        'PgDraw: node, arrow, duplicate, overlap, gap and vertex marks
        '
        Me.GroupBox1.Controls.Add(Me.ChkDangles)
        Me.GroupBox1.Controls.Add(Me.CmdDangle)
        Me.GroupBox1.Controls.Add(Me.ChkPseudo)
        Me.GroupBox1.Controls.Add(Me.CmdPseudo)
        Me.GroupBox1.Controls.Add(Me.ChkRegular)
        Me.GroupBox1.Controls.Add(Me.CmdRegular)
        Me.GroupBox1.Controls.Add(Me.ChkTrueCoords)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.CmbStyle)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.CmbNodeSize)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.TxtMaxNodes)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(276, 124)
        Me.GroupBox1.Text = "Nodes"
        Me.ChkDangles.Location = New System.Drawing.Point(8, 18)
        Me.ChkDangles.Name = "ChkDangles"
        Me.ChkDangles.Size = New System.Drawing.Size(88, 20)
        Me.ChkDangles.Text = "Dangles"
        Me.CmdDangle.Location = New System.Drawing.Point(98, 16)
        Me.CmdDangle.Name = "CmdDangle"
        Me.CmdDangle.Size = New System.Drawing.Size(36, 22)
        Me.ChkPseudo.Location = New System.Drawing.Point(8, 42)
        Me.ChkPseudo.Name = "ChkPseudo"
        Me.ChkPseudo.Size = New System.Drawing.Size(88, 20)
        Me.ChkPseudo.Text = "Pseudo"
        Me.CmdPseudo.Location = New System.Drawing.Point(98, 40)
        Me.CmdPseudo.Name = "CmdPseudo"
        Me.CmdPseudo.Size = New System.Drawing.Size(36, 22)
        Me.ChkRegular.Location = New System.Drawing.Point(8, 66)
        Me.ChkRegular.Name = "ChkRegular"
        Me.ChkRegular.Size = New System.Drawing.Size(88, 20)
        Me.ChkRegular.Text = "Regular"
        Me.CmdRegular.Location = New System.Drawing.Point(98, 64)
        Me.CmdRegular.Name = "CmdRegular"
        Me.CmdRegular.Size = New System.Drawing.Size(36, 22)
        Me.ChkTrueCoords.Location = New System.Drawing.Point(8, 94)
        Me.ChkTrueCoords.Name = "ChkTrueCoords"
        Me.ChkTrueCoords.Size = New System.Drawing.Size(130, 20)
        Me.ChkTrueCoords.Text = "True coordinates"
        Me.Label1.Location = New System.Drawing.Point(146, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 16)
        Me.Label1.Text = "Style"
        Me.CmbStyle.Items.AddRange(New Object() {"Square", "Circle", "Diamond", "Cross", "X"})
        Me.CmbStyle.Location = New System.Drawing.Point(192, 16)
        Me.CmbStyle.Name = "CmbStyle"
        Me.CmbStyle.Size = New System.Drawing.Size(76, 21)
        Me.Label2.Location = New System.Drawing.Point(146, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 16)
        Me.Label2.Text = "Size"
        Me.CmbNodeSize.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbNodeSize.Location = New System.Drawing.Point(192, 42)
        Me.CmbNodeSize.Name = "CmbNodeSize"
        Me.CmbNodeSize.Size = New System.Drawing.Size(76, 21)
        Me.Label3.Location = New System.Drawing.Point(146, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 16)
        Me.Label3.Text = "Max"
        Me.TxtMaxNodes.Location = New System.Drawing.Point(192, 68)
        Me.TxtMaxNodes.Name = "TxtMaxNodes"
        Me.TxtMaxNodes.Size = New System.Drawing.Size(76, 20)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.CmdArrows)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.CmbArrowSize)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.CmbArrowLoc)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.TxtMaxArrows)
        Me.GroupBox2.Location = New System.Drawing.Point(292, 4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(276, 124)
        Me.GroupBox2.Text = "Arrows"
        Me.Label4.Location = New System.Drawing.Point(8, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 16)
        Me.Label4.Text = "Colour"
        Me.CmdArrows.Location = New System.Drawing.Point(78, 16)
        Me.CmdArrows.Name = "CmdArrows"
        Me.CmdArrows.Size = New System.Drawing.Size(36, 22)
        Me.Label5.Location = New System.Drawing.Point(8, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 16)
        Me.Label5.Text = "Size"
        Me.CmbArrowSize.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbArrowSize.Location = New System.Drawing.Point(78, 42)
        Me.CmbArrowSize.Name = "CmbArrowSize"
        Me.CmbArrowSize.Size = New System.Drawing.Size(60, 21)
        Me.Label6.Location = New System.Drawing.Point(8, 72)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 16)
        Me.Label6.Text = "Location"
        Me.CmbArrowLoc.Items.AddRange(New Object() {"Middle of last segment"})
        Me.CmbArrowLoc.Location = New System.Drawing.Point(78, 68)
        Me.CmbArrowLoc.Name = "CmbArrowLoc"
        Me.CmbArrowLoc.Size = New System.Drawing.Size(190, 21)
        Me.Label7.Location = New System.Drawing.Point(8, 98)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(66, 16)
        Me.Label7.Text = "Max"
        Me.TxtMaxArrows.Location = New System.Drawing.Point(78, 94)
        Me.TxtMaxArrows.Name = "TxtMaxArrows"
        Me.TxtMaxArrows.Size = New System.Drawing.Size(60, 20)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.CmdDups)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.CmbLineWidth)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.TxtMaxDups)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 132)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(276, 100)
        Me.GroupBox3.Text = "Duplicates"
        Me.Label8.Location = New System.Drawing.Point(8, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(66, 16)
        Me.Label8.Text = "Colour"
        Me.CmdDups.Location = New System.Drawing.Point(78, 16)
        Me.CmdDups.Name = "CmdDups"
        Me.CmdDups.Size = New System.Drawing.Size(36, 22)
        Me.Label9.Location = New System.Drawing.Point(8, 46)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(66, 16)
        Me.Label9.Text = "Width"
        Me.CmbLineWidth.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbLineWidth.Location = New System.Drawing.Point(78, 42)
        Me.CmbLineWidth.Name = "CmbLineWidth"
        Me.CmbLineWidth.Size = New System.Drawing.Size(60, 21)
        Me.Label10.Location = New System.Drawing.Point(8, 72)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(66, 16)
        Me.Label10.Text = "Max"
        Me.TxtMaxDups.Location = New System.Drawing.Point(78, 68)
        Me.TxtMaxDups.Name = "TxtMaxDups"
        Me.TxtMaxDups.Size = New System.Drawing.Size(60, 20)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.CmdFillOverlaps)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.CmdOutColor)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.CmbOutWidth)
        Me.GroupBox4.Location = New System.Drawing.Point(292, 132)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(276, 100)
        Me.GroupBox4.Text = "Overlaps"
        Me.Label13.Location = New System.Drawing.Point(8, 20)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(66, 16)
        Me.Label13.Text = "Fill"
        Me.CmdFillOverlaps.Location = New System.Drawing.Point(78, 16)
        Me.CmdFillOverlaps.Name = "CmdFillOverlaps"
        Me.CmdFillOverlaps.Size = New System.Drawing.Size(36, 22)
        Me.Label11.Location = New System.Drawing.Point(8, 46)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(66, 16)
        Me.Label11.Text = "Outline"
        Me.CmdOutColor.Location = New System.Drawing.Point(78, 42)
        Me.CmdOutColor.Name = "CmdOutColor"
        Me.CmdOutColor.Size = New System.Drawing.Size(36, 22)
        Me.Label12.Location = New System.Drawing.Point(8, 72)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(66, 16)
        Me.Label12.Text = "Width"
        Me.CmbOutWidth.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbOutWidth.Location = New System.Drawing.Point(78, 68)
        Me.CmbOutWidth.Name = "CmbOutWidth"
        Me.CmbOutWidth.Size = New System.Drawing.Size(60, 21)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.CmdFillGaps)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Controls.Add(Me.CmdOutColorGaps)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.CmbOutWidthGaps)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 236)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(276, 100)
        Me.GroupBox5.Text = "Gaps"
        Me.Label16.Location = New System.Drawing.Point(8, 20)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(66, 16)
        Me.Label16.Text = "Fill"
        Me.CmdFillGaps.Location = New System.Drawing.Point(78, 16)
        Me.CmdFillGaps.Name = "CmdFillGaps"
        Me.CmdFillGaps.Size = New System.Drawing.Size(36, 22)
        Me.Label14.Location = New System.Drawing.Point(8, 46)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(66, 16)
        Me.Label14.Text = "Outline"
        Me.CmdOutColorGaps.Location = New System.Drawing.Point(78, 42)
        Me.CmdOutColorGaps.Name = "CmdOutColorGaps"
        Me.CmdOutColorGaps.Size = New System.Drawing.Size(36, 22)
        Me.Label15.Location = New System.Drawing.Point(8, 72)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(66, 16)
        Me.Label15.Text = "Width"
        Me.CmbOutWidthGaps.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbOutWidthGaps.Location = New System.Drawing.Point(78, 68)
        Me.CmbOutWidthGaps.Name = "CmbOutWidthGaps"
        Me.CmbOutWidthGaps.Size = New System.Drawing.Size(60, 21)
        Me.GroupBox6.Controls.Add(Me.Label21)
        Me.GroupBox6.Controls.Add(Me.CmdVertexColor)
        Me.GroupBox6.Controls.Add(Me.Label19)
        Me.GroupBox6.Controls.Add(Me.CmbVertexStyle)
        Me.GroupBox6.Controls.Add(Me.Label18)
        Me.GroupBox6.Controls.Add(Me.CmbVertexSize)
        Me.GroupBox6.Controls.Add(Me.Label17)
        Me.GroupBox6.Controls.Add(Me.TxtMaxVertices)
        Me.GroupBox6.Controls.Add(Me.Label20)
        Me.GroupBox6.Controls.Add(Me.CmbVertexLayer)
        Me.GroupBox6.Location = New System.Drawing.Point(292, 236)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(276, 148)
        Me.GroupBox6.Text = "Vertices"
        Me.Label21.Location = New System.Drawing.Point(8, 20)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(66, 16)
        Me.Label21.Text = "Colour"
        Me.CmdVertexColor.Location = New System.Drawing.Point(78, 16)
        Me.CmdVertexColor.Name = "CmdVertexColor"
        Me.CmdVertexColor.Size = New System.Drawing.Size(36, 22)
        Me.Label19.Location = New System.Drawing.Point(8, 46)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(66, 16)
        Me.Label19.Text = "Style"
        Me.CmbVertexStyle.Items.AddRange(New Object() {"Square", "Circle", "Diamond", "Cross", "X"})
        Me.CmbVertexStyle.Location = New System.Drawing.Point(78, 42)
        Me.CmbVertexStyle.Name = "CmbVertexStyle"
        Me.CmbVertexStyle.Size = New System.Drawing.Size(100, 21)
        Me.Label18.Location = New System.Drawing.Point(8, 72)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(66, 16)
        Me.Label18.Text = "Size"
        Me.CmbVertexSize.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.CmbVertexSize.Location = New System.Drawing.Point(78, 68)
        Me.CmbVertexSize.Name = "CmbVertexSize"
        Me.CmbVertexSize.Size = New System.Drawing.Size(60, 21)
        Me.Label17.Location = New System.Drawing.Point(8, 98)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(66, 16)
        Me.Label17.Text = "Max"
        Me.TxtMaxVertices.Location = New System.Drawing.Point(78, 94)
        Me.TxtMaxVertices.Name = "TxtMaxVertices"
        Me.TxtMaxVertices.Size = New System.Drawing.Size(60, 20)
        Me.Label20.Location = New System.Drawing.Point(8, 124)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(66, 16)
        Me.Label20.Text = "Layer"
        Me.CmbVertexLayer.Location = New System.Drawing.Point(78, 120)
        Me.CmbVertexLayer.Name = "CmbVertexLayer"
        Me.CmbVertexLayer.Size = New System.Drawing.Size(190, 21)
        Me.PgDraw.Controls.Add(Me.GroupBox1)
        Me.PgDraw.Controls.Add(Me.GroupBox2)
        Me.PgDraw.Controls.Add(Me.GroupBox3)
        Me.PgDraw.Controls.Add(Me.GroupBox4)
        Me.PgDraw.Controls.Add(Me.GroupBox5)
        Me.PgDraw.Controls.Add(Me.GroupBox6)
        '
        'PgPolyline: per-use prompts, smoothing, generalize, densify, offset and tolerance
        '
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings0)
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings1)
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings2)
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings3)
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings4)
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings5)
        Me.GroupBox8.Controls.Add(Me.ChkUseSettings6)
        Me.GroupBox8.Location = New System.Drawing.Point(8, 4)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(180, 192)
        Me.GroupBox8.Text = "Ask each time"
        Me.ChkUseSettings0.Location = New System.Drawing.Point(8, 18)
        Me.ChkUseSettings0.Name = "ChkUseSettings0"
        Me.ChkUseSettings0.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings0.Text = "Bezier"
        Me.ChkUseSettings1.Location = New System.Drawing.Point(8, 42)
        Me.ChkUseSettings1.Name = "ChkUseSettings1"
        Me.ChkUseSettings1.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings1.Text = "B-spline"
        Me.ChkUseSettings2.Location = New System.Drawing.Point(8, 66)
        Me.ChkUseSettings2.Name = "ChkUseSettings2"
        Me.ChkUseSettings2.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings2.Text = "T-spline"
        Me.ChkUseSettings3.Location = New System.Drawing.Point(8, 90)
        Me.ChkUseSettings3.Name = "ChkUseSettings3"
        Me.ChkUseSettings3.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings3.Text = "Generalize"
        Me.ChkUseSettings4.Location = New System.Drawing.Point(8, 114)
        Me.ChkUseSettings4.Name = "ChkUseSettings4"
        Me.ChkUseSettings4.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings4.Text = "Densify"
        Me.ChkUseSettings5.Location = New System.Drawing.Point(8, 138)
        Me.ChkUseSettings5.Name = "ChkUseSettings5"
        Me.ChkUseSettings5.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings5.Text = "Densify by angle"
        Me.ChkUseSettings6.Location = New System.Drawing.Point(8, 162)
        Me.ChkUseSettings6.Name = "ChkUseSettings6"
        Me.ChkUseSettings6.Size = New System.Drawing.Size(164, 20)
        Me.ChkUseSettings6.Text = "Offset"
        Me.GroupBox9.Controls.Add(Me.Label23)
        Me.GroupBox9.Controls.Add(Me.CmbSmooth0)
        Me.GroupBox9.Controls.Add(Me.Label24)
        Me.GroupBox9.Controls.Add(Me.CmbSmooth1)
        Me.GroupBox9.Controls.Add(Me.Label25)
        Me.GroupBox9.Controls.Add(Me.CmbSmooth2)
        Me.GroupBox9.Controls.Add(Me.Label29)
        Me.GroupBox9.Controls.Add(Me.CmbSmooth3)
        Me.GroupBox9.Controls.Add(Me.Label30)
        Me.GroupBox9.Controls.Add(Me.CmbSmooth4)
        Me.GroupBox9.Location = New System.Drawing.Point(196, 4)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(180, 144)
        Me.GroupBox9.Text = "Smoothing"
        Me.Label23.Location = New System.Drawing.Point(8, 20)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(110, 16)
        Me.Label23.Text = "Bezier smoothness"
        Me.CmbSmooth0.Location = New System.Drawing.Point(120, 16)
        Me.CmbSmooth0.Name = "CmbSmooth0"
        Me.CmbSmooth0.Size = New System.Drawing.Size(52, 21)
        Me.Label24.Location = New System.Drawing.Point(8, 44)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(110, 16)
        Me.Label24.Text = "B-spline smoothness"
        Me.CmbSmooth1.Location = New System.Drawing.Point(120, 40)
        Me.CmbSmooth1.Name = "CmbSmooth1"
        Me.CmbSmooth1.Size = New System.Drawing.Size(52, 21)
        Me.Label25.Location = New System.Drawing.Point(8, 68)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(110, 16)
        Me.Label25.Text = "B-spline freedom"
        Me.CmbSmooth2.Location = New System.Drawing.Point(120, 64)
        Me.CmbSmooth2.Name = "CmbSmooth2"
        Me.CmbSmooth2.Size = New System.Drawing.Size(52, 21)
        Me.Label29.Location = New System.Drawing.Point(8, 92)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(110, 16)
        Me.Label29.Text = "T-spline smoothness"
        Me.CmbSmooth3.Location = New System.Drawing.Point(120, 88)
        Me.CmbSmooth3.Name = "CmbSmooth3"
        Me.CmbSmooth3.Size = New System.Drawing.Size(52, 21)
        Me.Label30.Location = New System.Drawing.Point(8, 116)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(110, 16)
        Me.Label30.Text = "T-spline tension"
        Me.CmbSmooth4.Location = New System.Drawing.Point(120, 112)
        Me.CmbSmooth4.Name = "CmbSmooth4"
        Me.CmbSmooth4.Size = New System.Drawing.Size(52, 21)
        ' the smoothing ranges are those the smoothing prompts allow (2-20, 2-20, 3-10, 2-20, 1-100)
        For i As Integer = 2 To 20
            Me.CmbSmooth0.Items.Add(CStr(i))
            Me.CmbSmooth1.Items.Add(CStr(i))
            Me.CmbSmooth3.Items.Add(CStr(i))
        Next
        For i As Integer = 3 To 10
            Me.CmbSmooth2.Items.Add(CStr(i))
        Next
        For i As Integer = 1 To 100
            Me.CmbSmooth4.Items.Add(CStr(i))
        Next
        Me.GroupBox15.Controls.Add(Me.Label37)
        Me.GroupBox15.Controls.Add(Me.TxtGD0)
        Me.GroupBox15.Location = New System.Drawing.Point(384, 4)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(184, 48)
        Me.GroupBox15.Text = "Generalize"
        Me.Label37.Location = New System.Drawing.Point(8, 22)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(80, 16)
        Me.Label37.Text = "Tolerance"
        Me.TxtGD0.Location = New System.Drawing.Point(92, 18)
        Me.TxtGD0.Name = "TxtGD0"
        Me.TxtGD0.Size = New System.Drawing.Size(84, 20)
        Me.GroupBox16.Controls.Add(Me.Label38)
        Me.GroupBox16.Controls.Add(Me.TxtGD1)
        Me.GroupBox16.Controls.Add(Me.Label39)
        Me.GroupBox16.Controls.Add(Me.TxtGD2)
        Me.GroupBox16.Location = New System.Drawing.Point(384, 56)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(184, 72)
        Me.GroupBox16.Text = "Densify"
        Me.Label38.Location = New System.Drawing.Point(8, 22)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(80, 16)
        Me.Label38.Text = "Tolerance 1"
        Me.TxtGD1.Location = New System.Drawing.Point(92, 18)
        Me.TxtGD1.Name = "TxtGD1"
        Me.TxtGD1.Size = New System.Drawing.Size(84, 20)
        Me.Label39.Location = New System.Drawing.Point(8, 46)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(80, 16)
        Me.Label39.Text = "Tolerance 2"
        Me.TxtGD2.Location = New System.Drawing.Point(92, 42)
        Me.TxtGD2.Name = "TxtGD2"
        Me.TxtGD2.Size = New System.Drawing.Size(84, 20)
        Me.GroupBox10.Controls.Add(Me.Label28)
        Me.GroupBox10.Controls.Add(Me.TxtGD3)
        Me.GroupBox10.Controls.Add(Me.TxtGD4)
        Me.GroupBox10.Location = New System.Drawing.Point(384, 132)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(184, 72)
        Me.GroupBox10.Text = "Densify by angle"
        Me.Label28.Location = New System.Drawing.Point(8, 22)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(80, 16)
        Me.Label28.Text = "Tolerances"
        Me.TxtGD3.Location = New System.Drawing.Point(92, 18)
        Me.TxtGD3.Name = "TxtGD3"
        Me.TxtGD3.Size = New System.Drawing.Size(84, 20)
        Me.TxtGD4.Location = New System.Drawing.Point(92, 42)
        Me.TxtGD4.Name = "TxtGD4"
        Me.TxtGD4.Size = New System.Drawing.Size(84, 20)
        Me.GroupBox11.Controls.Add(Me.Label33)
        Me.GroupBox11.Controls.Add(Me.OpType0)
        Me.GroupBox11.Controls.Add(Me.OpType1)
        Me.GroupBox11.Controls.Add(Me.OpType2)
        Me.GroupBox11.Controls.Add(Me.Label32)
        Me.GroupBox11.Controls.Add(Me.TxtOffset)
        Me.GroupBox11.Location = New System.Drawing.Point(196, 152)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(180, 124)
        Me.GroupBox11.Text = "Offset"
        Me.Label33.Location = New System.Drawing.Point(8, 18)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(164, 16)
        Me.Label33.Text = "Corners"
        Me.OpType0.Location = New System.Drawing.Point(8, 36)
        Me.OpType0.Name = "OpType0"
        Me.OpType0.Size = New System.Drawing.Size(80, 20)
        Me.OpType0.Text = "Mitre"
        Me.OpType1.Location = New System.Drawing.Point(8, 58)
        Me.OpType1.Name = "OpType1"
        Me.OpType1.Size = New System.Drawing.Size(80, 20)
        Me.OpType1.Text = "Bevel"
        Me.OpType2.Location = New System.Drawing.Point(8, 80)
        Me.OpType2.Name = "OpType2"
        Me.OpType2.Size = New System.Drawing.Size(80, 20)
        Me.OpType2.Text = "Round"
        Me.Label32.Location = New System.Drawing.Point(92, 38)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(80, 16)
        Me.Label32.Text = "Distance"
        Me.TxtOffset.Location = New System.Drawing.Point(92, 58)
        Me.TxtOffset.Name = "TxtOffset"
        Me.TxtOffset.Size = New System.Drawing.Size(80, 20)
        Me.GroupBox12.Controls.Add(Me.CmbPolylineAction)
        Me.GroupBox12.Location = New System.Drawing.Point(8, 200)
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.Size = New System.Drawing.Size(180, 48)
        Me.GroupBox12.Text = "Polyline action"
        Me.CmbPolylineAction.Items.AddRange(New Object() {"Add"})
        Me.CmbPolylineAction.Location = New System.Drawing.Point(8, 18)
        Me.CmbPolylineAction.Name = "CmbPolylineAction"
        Me.CmbPolylineAction.Size = New System.Drawing.Size(164, 21)
        Me.GroupBox14.Controls.Add(Me.Label34)
        Me.GroupBox14.Controls.Add(Me.CmbLayTolPl0)
        Me.GroupBox14.Controls.Add(Me.Label35)
        Me.GroupBox14.Controls.Add(Me.TxtFuzzy0)
        Me.GroupBox14.Controls.Add(Me.Label36)
        Me.GroupBox14.Location = New System.Drawing.Point(8, 284)
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.Size = New System.Drawing.Size(560, 76)
        Me.GroupBox14.Text = "Tolerance"
        Me.Label34.Location = New System.Drawing.Point(8, 22)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(60, 16)
        Me.Label34.Text = "Layer"
        Me.CmbLayTolPl0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLayTolPl0.Location = New System.Drawing.Point(72, 18)
        Me.CmbLayTolPl0.Name = "CmbLayTolPl0"
        Me.CmbLayTolPl0.Size = New System.Drawing.Size(220, 21)
        Me.Label35.Location = New System.Drawing.Point(304, 22)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(100, 16)
        Me.Label35.Text = "Fuzzy tolerance"
        Me.TxtFuzzy0.Location = New System.Drawing.Point(408, 18)
        Me.TxtFuzzy0.Name = "TxtFuzzy0"
        Me.TxtFuzzy0.Size = New System.Drawing.Size(100, 20)
        Me.Label36.Location = New System.Drawing.Point(8, 48)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(544, 16)
        Me.PgPolyline.Controls.Add(Me.GroupBox8)
        Me.PgPolyline.Controls.Add(Me.GroupBox9)
        Me.PgPolyline.Controls.Add(Me.GroupBox15)
        Me.PgPolyline.Controls.Add(Me.GroupBox16)
        Me.PgPolyline.Controls.Add(Me.GroupBox10)
        Me.PgPolyline.Controls.Add(Me.GroupBox11)
        Me.PgPolyline.Controls.Add(Me.GroupBox12)
        Me.PgPolyline.Controls.Add(Me.GroupBox14)
        '
        'PgPolygon: polygon actions, priorities, gaps, tolerance and topology
        '
        Me.GroupBox13.Controls.Add(Me.CmbPolygonAction)
        Me.GroupBox13.Location = New System.Drawing.Point(8, 4)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(276, 48)
        Me.GroupBox13.Text = "Polygon action"
        Me.CmbPolygonAction.Items.AddRange(New Object() {"Add"})
        Me.CmbPolygonAction.Location = New System.Drawing.Point(8, 18)
        Me.CmbPolygonAction.Name = "CmbPolygonAction"
        Me.CmbPolygonAction.Size = New System.Drawing.Size(260, 21)
        Me.GroupBox17.Controls.Add(Me.CmbAddPriority)
        Me.GroupBox17.Location = New System.Drawing.Point(292, 4)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(276, 48)
        Me.GroupBox17.Text = "Add priority"
        Me.CmbAddPriority.Location = New System.Drawing.Point(8, 18)
        Me.CmbAddPriority.Name = "CmbAddPriority"
        Me.CmbAddPriority.Size = New System.Drawing.Size(260, 21)
        Me.GroupBox18.Controls.Add(Me.CmbPl2PgAction)
        Me.GroupBox18.Location = New System.Drawing.Point(8, 56)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Size = New System.Drawing.Size(276, 48)
        Me.GroupBox18.Text = "Polyline to polygon"
        Me.CmbPl2PgAction.Items.AddRange(New Object() {"Buffer and Add"})
        Me.CmbPl2PgAction.Location = New System.Drawing.Point(8, 18)
        Me.CmbPl2PgAction.Name = "CmbPl2PgAction"
        Me.CmbPl2PgAction.Size = New System.Drawing.Size(260, 21)
        Me.GroupBox19.Controls.Add(Me.CmbReshapePriority)
        Me.GroupBox19.Location = New System.Drawing.Point(292, 56)
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.Size = New System.Drawing.Size(276, 48)
        Me.GroupBox19.Text = "Reshape priority"
        Me.CmbReshapePriority.Location = New System.Drawing.Point(8, 18)
        Me.CmbReshapePriority.Name = "CmbReshapePriority"
        Me.CmbReshapePriority.Size = New System.Drawing.Size(260, 21)
        Me.GroupBox20.Controls.Add(Me.CmbGaps)
        Me.GroupBox20.Location = New System.Drawing.Point(8, 108)
        Me.GroupBox20.Name = "GroupBox20"
        Me.GroupBox20.Size = New System.Drawing.Size(276, 48)
        Me.GroupBox20.Text = "Fill gaps"
        Me.CmbGaps.Items.AddRange(New Object() {"New Polygon"})
        Me.CmbGaps.Location = New System.Drawing.Point(8, 18)
        Me.CmbGaps.Name = "CmbGaps"
        Me.CmbGaps.Size = New System.Drawing.Size(260, 21)
        Me.GroupBox21.Controls.Add(Me.Label26)
        Me.GroupBox21.Controls.Add(Me.CmbLayTolPl1)
        Me.GroupBox21.Controls.Add(Me.Label27)
        Me.GroupBox21.Controls.Add(Me.TxtFuzzy1)
        Me.GroupBox21.Location = New System.Drawing.Point(292, 108)
        Me.GroupBox21.Name = "GroupBox21"
        Me.GroupBox21.Size = New System.Drawing.Size(276, 76)
        Me.GroupBox21.Text = "Tolerance"
        Me.Label26.Location = New System.Drawing.Point(8, 22)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(100, 16)
        Me.Label26.Text = "Layer"
        Me.CmbLayTolPl1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLayTolPl1.Location = New System.Drawing.Point(112, 18)
        Me.CmbLayTolPl1.Name = "CmbLayTolPl1"
        Me.CmbLayTolPl1.Size = New System.Drawing.Size(156, 21)
        Me.Label27.Location = New System.Drawing.Point(8, 48)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(100, 16)
        Me.Label27.Text = "Fuzzy tolerance"
        Me.TxtFuzzy1.Location = New System.Drawing.Point(112, 44)
        Me.TxtFuzzy1.Name = "TxtFuzzy1"
        Me.TxtFuzzy1.Size = New System.Drawing.Size(100, 20)
        Me.GroupBox23.Controls.Add(Me.ChkMapTopology)
        Me.GroupBox23.Controls.Add(Me.ChkTrueArcs)
        Me.GroupBox23.Controls.Add(Me.Label40)
        Me.GroupBox23.Location = New System.Drawing.Point(8, 160)
        Me.GroupBox23.Name = "GroupBox23"
        Me.GroupBox23.Size = New System.Drawing.Size(276, 92)
        Me.GroupBox23.Text = "Topology and arcs"
        Me.ChkMapTopology.Location = New System.Drawing.Point(8, 18)
        Me.ChkMapTopology.Name = "ChkMapTopology"
        Me.ChkMapTopology.Size = New System.Drawing.Size(260, 20)
        Me.ChkMapTopology.Text = "Map topology"
        Me.ChkTrueArcs.Location = New System.Drawing.Point(8, 42)
        Me.ChkTrueArcs.Name = "ChkTrueArcs"
        Me.ChkTrueArcs.Size = New System.Drawing.Size(260, 20)
        Me.ChkTrueArcs.Text = "True arcs"
        Me.Label40.Location = New System.Drawing.Point(8, 66)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(260, 16)
        Me.GroupBox22.Controls.Add(Me.Label31)
        Me.GroupBox22.Location = New System.Drawing.Point(292, 188)
        Me.GroupBox22.Name = "GroupBox22"
        Me.GroupBox22.Size = New System.Drawing.Size(276, 64)
        Me.Label31.Location = New System.Drawing.Point(8, 18)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(260, 36)
        Me.PgPolygon.Controls.Add(Me.GroupBox13)
        Me.PgPolygon.Controls.Add(Me.GroupBox17)
        Me.PgPolygon.Controls.Add(Me.GroupBox18)
        Me.PgPolygon.Controls.Add(Me.GroupBox19)
        Me.PgPolygon.Controls.Add(Me.GroupBox20)
        Me.PgPolygon.Controls.Add(Me.GroupBox21)
        Me.PgPolygon.Controls.Add(Me.GroupBox23)
        Me.PgPolygon.Controls.Add(Me.GroupBox22)
        '
        'PgAbout: version and links
        '
        Me.PictureBox2.Image = ToolImageResources.etst_logo_small
        Me.PictureBox2.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.Frame1.Controls.Add(Me.Label49)
        Me.Frame1.Controls.Add(Me.LabVersion)
        Me.Frame1.Controls.Add(Me.LabBuilt)
        Me.Frame1.Controls.Add(Me.LabCompany)
        Me.Frame1.Controls.Add(Me.LabLicensed)
        Me.Frame1.Controls.Add(Me.LabLic0)
        Me.Frame1.Controls.Add(Me.LabRegister0)
        Me.Frame1.Location = New System.Drawing.Point(80, 4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(488, 132)
        Me.Frame1.Text = "Version"
        Me.Label49.Location = New System.Drawing.Point(8, 20)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(88, 16)
        Me.Label49.Text = "Version"
        Me.LabVersion.Location = New System.Drawing.Point(100, 20)
        Me.LabVersion.Name = "LabVersion"
        Me.LabVersion.Size = New System.Drawing.Size(380, 16)
        Me.LabBuilt.Location = New System.Drawing.Point(100, 40)
        Me.LabBuilt.Name = "LabBuilt"
        Me.LabBuilt.Size = New System.Drawing.Size(380, 16)
        Me.LabCompany.Location = New System.Drawing.Point(100, 60)
        Me.LabCompany.Name = "LabCompany"
        Me.LabCompany.Size = New System.Drawing.Size(380, 16)
        Me.LabLicensed.Location = New System.Drawing.Point(8, 84)
        Me.LabLicensed.Name = "LabLicensed"
        Me.LabLicensed.Size = New System.Drawing.Size(88, 16)
        Me.LabLic0.Location = New System.Drawing.Point(100, 84)
        Me.LabLic0.Name = "LabLic0"
        Me.LabLic0.Size = New System.Drawing.Size(380, 16)
        Me.LabRegister0.Location = New System.Drawing.Point(100, 104)
        Me.LabRegister0.Name = "LabRegister0"
        Me.LabRegister0.Size = New System.Drawing.Size(380, 16)
        Me.GroupBox24.Controls.Add(Me.Label44)
        Me.GroupBox24.Controls.Add(Me.LabWeb)
        Me.GroupBox24.Controls.Add(Me.Label45)
        Me.GroupBox24.Controls.Add(Me.LabSupport)
        Me.GroupBox24.Controls.Add(Me.Label46)
        Me.GroupBox24.Controls.Add(Me.LabRegister)
        Me.GroupBox24.Controls.Add(Me.Label47)
        Me.GroupBox24.Controls.Add(Me.LabPurchase)
        Me.GroupBox24.Location = New System.Drawing.Point(80, 140)
        Me.GroupBox24.Name = "GroupBox24"
        Me.GroupBox24.Size = New System.Drawing.Size(488, 120)
        Me.GroupBox24.Text = "Links"
        Me.Label44.Location = New System.Drawing.Point(8, 20)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(88, 16)
        Me.Label44.Text = "Web"
        Me.LabWeb.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabWeb.ForeColor = System.Drawing.Color.Blue
        Me.LabWeb.Location = New System.Drawing.Point(100, 20)
        Me.LabWeb.Name = "LabWeb"
        Me.LabWeb.Size = New System.Drawing.Size(380, 16)
        Me.Label45.Location = New System.Drawing.Point(8, 44)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(88, 16)
        Me.Label45.Text = "Support"
        Me.LabSupport.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabSupport.ForeColor = System.Drawing.Color.Blue
        Me.LabSupport.Location = New System.Drawing.Point(100, 44)
        Me.LabSupport.Name = "LabSupport"
        Me.LabSupport.Size = New System.Drawing.Size(380, 16)
        Me.Label46.Location = New System.Drawing.Point(8, 68)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(88, 16)
        Me.Label46.Text = "Register"
        Me.LabRegister.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabRegister.ForeColor = System.Drawing.Color.Blue
        Me.LabRegister.Location = New System.Drawing.Point(100, 68)
        Me.LabRegister.Name = "LabRegister"
        Me.LabRegister.Size = New System.Drawing.Size(380, 16)
        Me.Label47.Location = New System.Drawing.Point(8, 92)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(88, 16)
        Me.Label47.Text = "Purchase"
        Me.LabPurchase.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabPurchase.ForeColor = System.Drawing.Color.Blue
        Me.LabPurchase.Location = New System.Drawing.Point(100, 92)
        Me.LabPurchase.Name = "LabPurchase"
        Me.LabPurchase.Size = New System.Drawing.Size(380, 16)
        Me.GroupBox26.Controls.Add(Me.Label50)
        Me.GroupBox26.Controls.Add(Me.LabETS)
        Me.GroupBox26.Controls.Add(Me.LabETGT)
        Me.GroupBox26.Location = New System.Drawing.Point(80, 264)
        Me.GroupBox26.Name = "GroupBox26"
        Me.GroupBox26.Size = New System.Drawing.Size(488, 72)
        Me.GroupBox26.Text = "Products"
        Me.Label50.Location = New System.Drawing.Point(8, 20)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(88, 16)
        Me.LabETS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabETS.ForeColor = System.Drawing.Color.Blue
        Me.LabETS.Location = New System.Drawing.Point(100, 20)
        Me.LabETS.Name = "LabETS"
        Me.LabETS.Size = New System.Drawing.Size(380, 16)
        Me.LabETGT.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabETGT.ForeColor = System.Drawing.Color.Blue
        Me.LabETGT.Location = New System.Drawing.Point(100, 44)
        Me.LabETGT.Name = "LabETGT"
        Me.LabETGT.Size = New System.Drawing.Size(380, 16)
        Me.PgAbout.Controls.Add(Me.PictureBox2)
        Me.PgAbout.Controls.Add(Me.Frame1)
        Me.PgAbout.Controls.Add(Me.GroupBox24)
        Me.PgAbout.Controls.Add(Me.GroupBox26)
        '
        'the buttons under the pages
        '
        Me.CmdHelp.Location = New System.Drawing.Point(8, 494)
        Me.CmdHelp.Name = "CmdHelp"
        Me.CmdHelp.Size = New System.Drawing.Size(75, 25)
        Me.CmdHelp.TabIndex = 1
        Me.CmdHelp.Text = "Help"
        Me.CmdHelp.UseVisualStyleBackColor = True
        Me.CmdDefaults.Location = New System.Drawing.Point(89, 494)
        Me.CmdDefaults.Name = "CmdDefaults"
        Me.CmdDefaults.Size = New System.Drawing.Size(75, 25)
        Me.CmdDefaults.TabIndex = 2
        Me.CmdDefaults.Text = "Defaults"
        Me.CmdDefaults.UseVisualStyleBackColor = True
        Me.CmdApply.Location = New System.Drawing.Point(355, 494)
        Me.CmdApply.Name = "CmdApply"
        Me.CmdApply.Size = New System.Drawing.Size(75, 25)
        Me.CmdApply.TabIndex = 3
        Me.CmdApply.Text = "Apply"
        Me.CmdApply.UseVisualStyleBackColor = True
        Me.CmdOK.Location = New System.Drawing.Point(436, 494)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(75, 25)
        Me.CmdOK.TabIndex = 4
        Me.CmdOK.Text = "OK"
        Me.CmdOK.UseVisualStyleBackColor = True
        Me.CmdCancel.Location = New System.Drawing.Point(517, 494)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.CmdCancel.TabIndex = 5
        Me.CmdCancel.Text = "Cancel"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AcceptButton = Me.CmdOK
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(600, 528)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabSettings)
        Me.Controls.Add(Me.CmdHelp)
        Me.Controls.Add(Me.CmdDefaults)
        Me.Controls.Add(Me.CmdApply)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.CmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PFlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.TabSettings.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
#End Region 
End Class
End Namespace
