Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports System.Windows.Forms
Namespace CogoTools
''' <summary>
''' Asks for two values, each under its own label. getModalResult returns them joined by "/"
''' ("3" and "2.5" give "3/2.5"), the way the densify and circle tools split the reply; a cancelled
''' prompt returns "".
''' </summary>
Partial Friend Class InputDialog2

    Private _valueType1 As String
    Private _valueType2 As String
    Private _allowMinus1 As Boolean
    Private _allowMinus2 As Boolean

    ''' <summary>
    ''' With an envelope, the dialog opens at its upper-left corner on screen; otherwise it keeps its
    ''' default position. A value typed with "/" inside it would shift the parts.
    ''' </summary>
    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sDefault2 As String, _
                                   ByVal sPar As String, ByVal sPar2 As String, _
                                   Optional ByVal sType As String = "", Optional ByVal sType2 As String = "", _
                                   Optional ByVal bMinus As Boolean = False, Optional ByVal bMinus2 As Boolean = False, _
                                   Optional ByVal pEnv As IEnvelope = Nothing) As String

        Dim pLeft As Integer
        Dim pTop As Integer
        Dim pFormAtClick As New CytaRen.SelsaLioAtClick
        If Not pEnv Is Nothing Then
            If pFormAtClick.TryGetScreenPosition(pEnv.UpperLeft, pLeft, pTop, Me.Width, Me.Height) Then
                Me.Left = pLeft
                Me.Top = pTop
            End If
        End If

        Me.Text = sTitle
        FirstLabel.Text = sPar
        SecondLabel.Text = sPar2
        FirstInput.Text = sDefault
        SecondInput.Text = sDefault2
        _valueType1 = sType
        _valueType2 = sType2
        _allowMinus1 = bMinus
        _allowMinus2 = bMinus2

        Dim pApp As IApplication
        pApp = AppContext.MxApplication
        AppContext.SetWindowLong(Me.Handle.ToInt32, AppContext.GWL_HWNDPARENT, pApp.hWnd)

        If Me.ShowDialog() = DialogResult.OK Then
            getModalResult = FirstInput.Text & "/" & SecondInput.Text
        Else
            getModalResult = String.Empty
        End If
        Me.Close()
    End Function

    Private Sub FirstInput_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles FirstInput.KeyPress
        e.Handled = Not IsKeyAllowed(e.KeyChar, _valueType1, _allowMinus1)
    End Sub

    Private Sub SecondInput_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles SecondInput.KeyPress
        e.Handled = Not IsKeyAllowed(e.KeyChar, _valueType2, _allowMinus2)
    End Sub

    ''' <summary>
    ''' The key filter of a box: a box of the text type (string 10551, the type ModalInputForm
    ''' returns as typed) takes any key; any other type takes digits and the decimal separator, and
    ''' the minus sign only where its flag allows it. Control keys (Backspace, Ctrl+C/V) always pass.
    ''' </summary>
    Private Function IsKeyAllowed(ByVal c As Char, ByVal sType As String, ByVal bMinus As Boolean) As Boolean
        If Char.IsControl(c) OrElse sType = StringTable.GetString(10551) Then Return True
        If c = "-"c Then Return bMinus
        Return Char.IsDigit(c) OrElse CStr(c) = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function

End Class
End Namespace
