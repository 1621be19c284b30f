' Shows a modal text-entry prompt owned by the ArcMap main window and converts the entered text to
' a Double, returning 0 for anything non-numeric.
Namespace CogoTools
Partial Friend Class NumericPromptForm
    Inherits System.Windows.Forms.Form
    Dim bFlag As Boolean
    Dim sType As String
    Dim bMinus As Boolean

    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sType As String, ByVal bMinus As Boolean, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As Double
        Dim lleft As Integer, lTop As Integer
        Dim lWidth As Integer = MyBase.Width
        Dim lHeight As Integer = MyBase.Height
        Dim lHwnd As Integer
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim pApp As ESRI.ArcGIS.Framework.IApplication
        Dim frmAct As New CytaRen.SelsaLioAtClick
        If Not pEnv Is Nothing Then
            pPoint = pEnv.UpperLeft
            If frmAct.TryGetScreenPosition(pPoint, lleft, lTop, lWidth, lHeight) Then
                MyBase.Left = lleft
                MyBase.Top = lTop
            End If
        End If

        MyBase.Text = sTitle
        InputTextBox.Text = sDefault
        ' Me. is needed because the parameters shadow the fields of the same names.
        Me.sType = sType
        Me.bMinus = bMinus

        pApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        lHwnd = pApp.hWnd
        ' Setting GWL_HWNDPARENT before ShowDialog makes the application window the dialog's
        ' owner, so the dialog stays above it.
        Dim lRet As Long = AppContext.SetWindowLong(Me.Handle.ToInt32(), AppContext.GWL_HWNDPARENT, lHwnd)

        Dim retMsg As System.Windows.Forms.DialogResult = ShowDialog()
        ' For example, "12.5" returns 12.5, while "abc" or an empty box returns 0, which cannot be
        ' told apart from a typed zero.
        If IsNumeric(InputTextBox.Text) Then
            getModalResult = CDbl(InputTextBox.Text)
        Else
            getModalResult = 0
        End If
        Me.Close()
    End Function
End Class
End Namespace
