Imports CogoTools

''' <summary>
''' The prompts the tools open: a typed value comes back as the callers read it, and a prompt closed
''' without OK gives what the code gives for it. Each prompt is answered as a user would answer it.
''' </summary>
Public Class PromptTests
    Private ReadOnly host As New Host()

    Public Sub New()
        AppContext.MxApplication = host.App
    End Sub

    <Fact>
    Public Sub NumericPromptGivesTheTypedNumberOrTheDefaultWhenClosed()
        Host.AnswerNumber("12.5")
        Assert.Equal(12.5, New NumericPromptForm().getModalResult("Distance", "3", "", False, Nothing))
        Host.Answer(Of NumericPromptForm)(Sub(f) f.Close())
        Assert.Equal(3.0, New NumericPromptForm().getModalResult("Distance", "3", "", False, Nothing))
    End Sub

    <Fact>
    Public Sub RangePromptJoinsBothValuesWithTheSeparatorItsCallersSplitOn()
        Host.Answer(Of RangePromptForm)(Sub(f)
                                            f.FirstCombo.Text = "6"
                                            f.SecondCombo.Text = "40"
                                            f.OkButton.PerformClick()
                                        End Sub)
        Dim reply As String = New RangePromptForm().getModalResult("Smooth", "5", "30", "", "", 2, 20, 3, 10, Nothing)
        Assert.Equal({"6", "40"}, Split(reply, "|"))
    End Sub

    <Fact>
    Public Sub ValueDialogGivesTheTypedValue()
        Host.Answer(Of InputDialog)(Sub(f)
                                        f.InputTextBox.Text = "4.25"
                                        f.OkButton.PerformClick()
                                    End Sub)
        Assert.Equal(4.25, New InputDialog().getModalResult("Split", "", "10", "", "5", "", False, Nothing))
    End Sub

    <Fact>
    Public Sub TwoValueDialogGivesBothValuesOrNothingWhenCancelled()
        Host.AnswerTwo("3", "2.5")
        Assert.Equal({"3", "2.5"}, Split(New InputDialog2().getModalResult("Densify", "1", "1", "", ""), "/"))
        Host.Answer(Of InputDialog2)(Sub(f) f.CancelInputButton.PerformClick())
        Assert.Equal("", New InputDialog2().getModalResult("Densify", "1", "1", "", ""))
    End Sub

    <Fact>
    Public Sub ThreeValueFormGivesTheValuesAndTheOptionInOrder()
        Host.Answer(Of InputForm)(Sub(f)
                                      f.FirstInput.Text = "10"
                                      f.SecondInput.Text = "20"
                                      f.ThirdInput.Text = "45"
                                      f.OkButton.PerformClick()
                                  End Sub)
        Dim sep As String = StringTable.GetString(12021)
        Dim reply As String = New InputForm().getModalResult("Rectangle", "1", "1", "0", "", "", "", "", "", "", False, False, False, Nothing)
        Assert.Equal("10" & sep & "20" & sep & "45" & sep & StringTable.GetString(34314), reply)
    End Sub

    <Fact>
    Public Sub CogoPromptGivesItsThreeValuesOrEmptyBoxesWhenClosed()
        Dim sep As String = StringTable.GetString(12021)
        Host.Answer(Of CogoInputForm)(Sub(f)
                                          f.Value1TextBox.Text = "25"
                                          f.Value2TextBox.Text = "90"
                                          f.Value3TextBox.Text = "180"
                                          f.OkButton.PerformClick()
                                      End Sub)
        Assert.Equal("25" & sep & "90" & sep & "180", New CogoInputForm().getModalResult("Pie", "10", "45", "0", "", "", "", "", "", "", False, False, False, Nothing))
        Host.Answer(Of CogoInputForm)(Sub(f) f.Close())
        Assert.Equal(sep & sep, New CogoInputForm().getModalResult("Pie", "10", "45", "0", "", "", "", "", "", "", False, False, False, Nothing))
    End Sub

    <Fact>
    Public Sub ComboPromptGivesTheChosenTextOrTheDefaultWhenClosed()
        Host.Answer(Of ComboPromptForm)(Sub(f)
                                            f.ChoiceCombo.Text = "NAME"
                                            f.OkButton.PerformClick()
                                        End Sub)
        Assert.Equal("NAME", New ComboPromptForm().getModalResult("Field", "", "<none>", Nothing))
        Host.Answer(Of ComboPromptForm)(Sub(f) f.Close())
        Assert.Equal("<none>", New ComboPromptForm().getModalResult("Field", "", "<none>", Nothing))
    End Sub

    <Fact>
    Public Sub TextPromptGivesTheTypedText()
        Host.Answer(Of ModalInputForm)(Sub(f)
                                           f.InputTextBox.Text = "Road 7"
                                           f.OkButton.PerformClick()
                                       End Sub)
        Assert.Equal("Road 7", New ModalInputForm().getModalResult("Name", "Road", "", False, Nothing))
    End Sub
End Class
