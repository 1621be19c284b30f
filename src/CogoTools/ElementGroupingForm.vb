Namespace CogoTools
Partial Friend Class ElementGroupingForm

    ''' <summary>
    ''' InitializeComponent creates the controls declared in the designer file, so it must run
    ''' before any of them is used.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
End Namespace
