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

End Class
End Namespace
