Namespace CogoTools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class InputBoxForm
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    Public _toolTip As System.Windows.Forms.ToolTip

    Friend WithEvents FileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents MethodCombo As System.Windows.Forms.ComboBox
    Friend WithEvents FirstInputBox As System.Windows.Forms.TextBox
    Friend WithEvents SecondInputBox As System.Windows.Forms.TextBox
    Friend WithEvents ThirdInputBox As System.Windows.Forms.TextBox
    Friend WithEvents FirstLabel As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
    Friend WithEvents ThirdLabel As System.Windows.Forms.Label
    Friend WithEvents SubStatusLabel As System.Windows.Forms.Label
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents RightOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents LeftOptionButton As System.Windows.Forms.RadioButton
End Class
End Namespace
