Option Strict Off
Option Explicit On

Namespace CogoTools
Partial Friend Class ServerSettingsForm

	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		InitializeComponent()
		' Closing and loading handlers are attached only after InitializeComponent has built the
		' controls.
		AddHandler Me.FormClosed, AddressOf ServerSettingsForm_FormClosed
		AddHandler Me.Load, AddressOf ServerSettingsForm_Load
	End Sub

	''' <summary>Opens with the cursor in the server box and no test result shown.</summary>
	Private Sub ServerSettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.ActiveControl = ServerTextBox
		ResultLabel.Text = String.Empty
	End Sub

	''' <summary>
	''' A test result belongs to the showing it was made in; a dialog shown again (its Load does
	''' not run twice) starts without it.
	''' </summary>
	Private Sub ServerSettingsForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
		ResultLabel.Text = String.Empty
	End Sub

End Class
End Namespace
