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
#End Region 
End Class
End Namespace
