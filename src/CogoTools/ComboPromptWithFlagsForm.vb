' Shows a modal combo prompt and returns the combo text. Before the dialog runs, it records a type
' string and two flags in form fields so they are already in place.
Namespace CogoTools
Partial Friend Class ComboPromptWithFlagsForm
    Inherits System.Windows.Forms.Form
    Dim sType As String
    Dim blUseCurrent As Boolean
    Dim bRemoveCurrent As Boolean

    Public Function getModalResult(ByVal sTitle As String, ByVal sPar As String, ByVal sDefault As String, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope, Optional ByVal sTyp As String = "", Optional ByVal bUseCurrent As Boolean = False, Optional ByVal bRemoveCurrent As Boolean = False) As String
        Dim bCentered As Boolean
        Dim lleft As Integer, lTop As Integer
        Dim lWidth As Integer, lHeight As Integer
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim retMsg As System.Windows.Forms.DialogResult
        Dim frmAct As New CytaRen.SelsaLioAtClick
        sType = sTyp
        blUseCurrent = bUseCurrent
        ' Me. is required because the parameter has the same name as the field. Without it, the
        ' parameter would be assigned to itself and the field would stay unchanged.
        Me.bRemoveCurrent = bRemoveCurrent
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
        getModalResult = ChoiceCombo.Text
        Me.Close()
    End Function
End Class
End Namespace
