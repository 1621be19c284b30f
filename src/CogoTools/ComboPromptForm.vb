' Shows a modal prompt with a caption, a label and an editable combo box, and returns the combo
' text as it stands when the dialog closes.
Namespace CogoTools
Partial Friend Class ComboPromptForm
    Inherits System.Windows.Forms.Form
    Dim tmpCmbList As String
    Dim blUseCurrent As Boolean
    Dim bRemoveCurrent As Boolean

    Public Function getModalResult(ByVal sTitle As String, ByVal sPar As String, ByVal sDefault As String, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String
        Dim bCentered As Boolean
        Dim lleft As Integer, lTop As Integer
        Dim lWidth As Integer, lHeight As Integer
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim frmAct As New CytaRen.SelsaLioAtClick
        If Not pEnv Is Nothing Then
            lWidth = MyBase.Width
            lHeight = MyBase.Height
            pPoint = pEnv.UpperLeft
            ' Width and height go in as the form's current size. The form moves only when this
            ' call returns True; otherwise it keeps its current position.
            bCentered = frmAct.TryGetScreenPosition(pPoint, lleft, lTop, lWidth, lHeight)
            If bCentered Then
                MyBase.Left = lleft
                MyBase.Top = lTop
            End If
        End If

        MyBase.Text = sTitle
        PromptLabel.Text = sPar
        ChoiceCombo.Text = sDefault

        ShowDialog()
        getModalResult = ChoiceCombo.Text
        Me.Close()
    End Function
End Class
End Namespace
