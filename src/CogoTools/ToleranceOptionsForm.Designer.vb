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
End Class
End Namespace
