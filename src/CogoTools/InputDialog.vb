' Shows a modal input form owned by the application's main window, placed at an envelope's
' upper-left corner when one is given, and returns the typed text as a Double.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports System.Windows.Forms
Namespace CogoTools
Friend Class InputDialog

    Private _accepted As Boolean
    Private _valueType As String
    Private _allowMinus As Boolean
    Public Function getModalResult(ByVal sTitle As String, ByVal sMsg As String, ByVal sVal As String, ByVal sMsg2 As String, ByVal sDefault As String, ByVal sType As String, ByVal bMinus As Boolean, ByVal pEnv As IEnvelope) As Double

        Dim pLeft As Integer
        Dim pTop As Integer
        Dim TempWidth = Me.Width
        Dim TempHeight = Me.Height
        Dim pFormAtClick As New CytaRen.SelsaLioAtClick
        If Not pEnv Is Nothing Then
            Dim bRet As Boolean
            ' The screen position is applied only when the conversion succeeds; otherwise the form
            ' keeps its current Left and Top.
            bRet = pFormAtClick.TryGetScreenPosition(pEnv.UpperLeft, pLeft, pTop, TempWidth, TempHeight)
            If bRet = True Then
                Me.Left = pLeft
                Me.Top = pTop
            End If
        End If

        Me.MessageLabel.Text = sMsg
        Me.ValueLabel.Text = sVal
        MessageLabel2.Text = sMsg2
        InputTextBox.Text = sDefault
        Me.Text = sTitle
        Me.InputTextBox.Text = sDefault
        _valueType = sType
        _allowMinus = bMinus
        Dim modResult As System.Windows.Forms.DialogResult
        Dim pApp As IApplication
        pApp = AppContext.MxApplication
        ' Makes the application's main window the owner of this form, so the modal dialog stays
        ' tied to it.
        Dim truecom As Long = AppContext.SetWindowLong(Me.Handle.ToInt32, AppContext.GWL_HWNDPARENT, pApp.hWnd)
        modResult = Me.ShowDialog()
        ' The dialog result is not checked: text that IsNumeric accepts is converted, so "12.5"
        ' gives 12.5, and anything else, including an empty box, gives 0.
        If IsNumeric(InputTextBox.Text) Then
            getModalResult = CDbl(InputTextBox.Text)
        Else
            getModalResult = 0
        End If
        Me.Close()
    End Function

End Class
End Namespace
