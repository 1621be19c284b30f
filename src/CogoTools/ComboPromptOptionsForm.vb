' Shows a modal prompt with a caption, a label and an editable combo box, optionally placed from
' an envelope's upper-left corner, and returns the combo text. The options string is kept in a
' form field first.
Namespace CogoTools
Partial Friend Class ComboPromptOptionsForm
    Inherits System.Windows.Forms.Form
    Dim sopts As String
    Public Function getModalResult(ByVal sTitle As String, ByVal sPar As String, ByVal sDefault As String, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope, ByVal sOptions As String) As String
        Dim bCentered As Boolean
        Dim lleft As Integer, lTop As Integer
        Dim lWidth As Integer, lHeight As Integer
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim retMsg As System.Windows.Forms.DialogResult
        Dim frmAct As New CytaRen.SelsaLioAtClick
        sopts = sOptions
        If Not pEnv Is Nothing Then
            lWidth = MyBase.Width
            lHeight = MyBase.Height
            pPoint = pEnv.UpperLeft
            bCentered = frmAct.TryGetScreenPosition(pPoint, lleft, lTop, lWidth, lHeight)
            If bCentered Then
                MyBase.Left = lleft
                MyBase.Top = lTop
            End If
        End If

        MyBase.Text = sTitle
        PromptLabel.Text = sPar
        ChoiceCombo.Text = sDefault

        retMsg = ShowDialog()
        ' The dialog result is captured but does not decide the return value, so OK and Cancel
        ' both return the combo text.
        getModalResult = ChoiceCombo.Text
        Me.Close()
    End Function

End Class
End Namespace
