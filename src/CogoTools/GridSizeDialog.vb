Namespace CogoTools
Partial Class GridSizeDialog

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, which creates these controls.
        AddHandler CmdClose.Click, AddressOf CmdClose_Click
        AddHandler CmdOK.Click, AddressOf CmdOK_Click
        ' Rows and columns share one key filter, offsets another.
        AddHandler TxtRows.KeyPress, AddressOf TxtRowsCols_KeyPress
        AddHandler TxtCols.KeyPress, AddressOf TxtRowsCols_KeyPress
        AddHandler TxtRowOffset.KeyPress, AddressOf TxtOffset_KeyPress
        AddHandler TxtColOffset.KeyPress, AddressOf TxtOffset_KeyPress
    End Sub

End Class
End Namespace
