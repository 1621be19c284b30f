' A progress window for a long loop. The caller sets the public fields and shows the form, calls
' initStep to start each phase and updateProgress for each step, and checks cancelPressed, which
' Cancel sets. Every update refreshes the form and calls DoEvents, so the window repaints and
' Cancel can be clicked while work runs on the UI thread. All handlers swallow exceptions, so bad
' values leave the display partly updated instead of stopping the caller.
Imports CogoTools

Namespace CytaRen
Public Class frmRun
    Public titleText As String
    Public descriptionText As String
    Public progressMessage As String
    Public minRange As Integer
    Public maxRange As Integer
    Public stepValue As Integer
    Public curPosition As Integer
    Public cancelPressed As Boolean
    ' Membro oggetto per incapsulare la progress bar e semplificarne l'utilizzo durante un ciclo
    ' Parameters:
    '   titleText   : testo vsualizzato nella titlebar della finestra
    '   minRange    : valore minimo della progress bar
    '   maxRange    : valore massimo della progress bar
    '   stepValue   : valore di incremento della progress bar
    '   curPosition : valore corrente della progress bar

#Region " attributi/proprieta/metodi classe "
    ''' <summary>
    ''' Load copies the public fields into the controls, so they must be set before the form is
    ''' shown. Minimum and Maximum are set before Value so the starting value falls in range.
    ''' </summary>
    Private Sub frmRun_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Text = titleText
            cancelPressed = False
            DescriptionLabel.Text = descriptionText
            ProgressControl.Minimum = minRange
            ProgressControl.Maximum = maxRange
            ProgressControl.Step = stepValue
            ProgressControl.Value = minRange
            ' In VB an unset (Nothing) message compares equal to String.Empty, so leaving
            ' progressMessage unset also selects the label built from the current position, the
            ' maximum and two string-table pieces.
            If progressMessage = String.Empty Then
                ProgressLabel.Text = curPosition.ToString + StringTable.GetString(11971) + maxRange.ToString + StringTable.GetString(13687)
            Else
                ProgressLabel.Text = progressMessage
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts a new phase: it stores the new range and messages and resets curPosition to the new
    ''' minimum, so the next updateProgress counts from there.
    ''' </summary>
    Public Sub initStep(ByVal desc As String, ByVal mess As String, ByVal minR As Integer, ByVal maxR As Integer, ByVal iStep As Integer)
        Try
            descriptionText = desc
            progressMessage = mess
            minRange = minR
            maxRange = maxR
            stepValue = iStep
            curPosition = minRange
            DescriptionLabel.Text = desc
            ProgressLabel.Text = mess
            ProgressControl.Minimum = minR
            ProgressControl.Maximum = maxR
            ProgressControl.Step = iStep
            ProgressControl.Value = minRange
            Me.Refresh()
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' An empty desc keeps the current description. An empty mess falls back to the phase's
    ''' progressMessage, or to the built "position of maximum" label when that is empty too.
    ''' </summary>
    Public Sub updateProgress(ByVal desc As String, ByVal mess As String, ByVal newValue As Integer)
        Try
            curPosition = newValue
            If desc <> String.Empty Then DescriptionLabel.Text = desc
            If mess <> String.Empty Then
                ProgressLabel.Text = mess
            Else
                If progressMessage = String.Empty Then
                    ProgressLabel.Text = curPosition.ToString + StringTable.GetString(11971) + maxRange.ToString + StringTable.GetString(13687)
                Else
                    ProgressLabel.Text = progressMessage
                End If

            End If
            ' A newValue outside Minimum..Maximum makes the ProgressBar throw. The exception is
            ' swallowed after the labels have changed but before the refresh, so the bar keeps its
            ' old position.
            ProgressControl.Value = curPosition
            Me.Refresh()
            Windows.Forms.Application.DoEvents()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Cancel only sets the flag and blanks the display. The form stays open until the caller
    ''' reacts to cancelPressed.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Try
            cancelPressed = True
            curPosition = 0
            DescriptionLabel.Text = StringTable.GetString(13710)
            ProgressLabel.Text = String.Empty
            ProgressControl.Value = 0
            Me.Refresh()
            Windows.Forms.Application.DoEvents()

        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class
End Namespace
