' Each button of this dialog forwards to GraphicsDrawing and reports a count in SelectedLabel.
' Select shows what the selection call returns for the two combo boxes. Group and Delete set the
' label to 1 or 0 only when their call returns True.
Namespace CogoTools
Partial Friend Class ElementGroupingForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Selects the graphics of the chosen name and type, in place of the selection.</summary>
    Private Sub SelectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectButton.Click
        SelectedLabel.Text = CStr(GraphicsDrawing.SelectGraphicElements(NamesComboBox.Text, TypesComboBox.Text))
    End Sub

    ''' <summary>
    ''' Passing True takes the grouping path of DeleteGraphicElement; success leaves one element,
    ''' hence 1.
    ''' </summary>
    Private Sub GroupElementsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupElementsButton.Click
        If GraphicsDrawing.DeleteGraphicElement(True) Then SelectedLabel.Text = "1"
    End Sub

    Private Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        If GraphicsDrawing.DeleteGraphicElement() Then SelectedLabel.Text = "0"
    End Sub

    Private Sub CloseButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

End Class
End Namespace
