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
End Class
End Namespace
