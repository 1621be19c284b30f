Namespace CogoTools
Friend Class InputForm
    Inherits System.Windows.Forms.Form

    Dim mbFlag As Boolean
    Dim msType As String
    Dim mbMinus As Boolean
    Dim msType2 As String
    Dim mbMinus2 As Boolean
    Dim msType3 As String
    Dim mbMinus3 As Boolean

    Public Sub New()
        InitializeComponent()
        AddHandler Me.KeyDown, AddressOf InputForm_KeyDown
        AddHandler Me.FormClosed, AddressOf InputForm_FormClosed
        AddHandler FirstInput.KeyDown, AddressOf FirstInput_KeyDown
        AddHandler FirstInput.KeyPress, AddressOf FirstInput_KeyPress
        AddHandler OkButton.Click, AddressOf OkButton_Click
        AddHandler SecondInput.KeyPress, AddressOf SecondInput_KeyPress
        AddHandler ThirdInput.KeyPress, AddressOf ThirdInput_KeyPress
    End Sub

    Public Function getModalResult(ByVal sTitle As String, _
                                     ByVal sDefault As String, _
                                      ByVal sDefault2 As String, _
                                       ByVal sDefault3 As String, _
                                    ByVal sPar As String, _
                                       ByVal sPar2 As String, _
                                        ByVal sPar3 As String, _
                             ByVal sType As String, ByVal sType2 As String, ByVal sType3 As String, _
                                    ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, ByVal bMinus3 As Boolean, _
                                     ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String
        Dim w As Integer
        Dim ptx As ESRI.ArcGIS.Geometry.IPoint
        Dim lx As Integer
        Dim ly As Integer
        Dim lw As Integer = Me.Width
        Dim lh As Integer = Me.Height
        Dim wsRet As String
        Dim lwnd As New CytaRen.SelsaLioAtClick
        Dim gxApp As ESRI.ArcGIS.Framework.IApplication

        If Not pEnv Is Nothing Then
            ptx = pEnv.UpperLeft
            ' Width and height start as the form's size. The form moves only when a screen
            ' position is found; otherwise it keeps its default location.
            If lwnd.TryGetScreenPosition(ptx, lx, ly, lw, lh) = True Then
                Me.Left = lx
                Me.Top = ly
            End If
        End If


        FirstLabel.Text = sPar
        SecondLabel.Text = sPar2
        ThirdLabel.Text = sPar3

        FirstInput.Text = sDefault
        SecondInput.Text = sDefault2
        ThirdInput.Text = sDefault3


        Me.Text = sTitle
        msType = sType
        msType2 = sType2
        msType3 = sType3

        mbMinus = bMinus
        mbMinus2 = bMinus2
        mbMinus3 = bMinus3


        gxApp = AppContext.MxApplication
        w = gxApp.hWnd
        ' Attaches the dialog to the host application's window before it is shown, so it stays
        ' tied to that window while modal.
        AppContext.SetWindowLong(Me.Handle.ToInt32, AppContext.GWL_HWNDPARENT, w)

        ' Blocks until the dialog closes, so the fields below are read afterwards.
        Me.ShowDialog()


        If Option1.Checked = True Then
            wsRet = StringTable.GetString(34314)
        ElseIf Option2.Checked = True Then
            wsRet = StringTable.GetString(34317)
        ElseIf Option3.Checked = True Then
            wsRet = StringTable.GetString(70160)
        ElseIf Option4.Checked = True Then
            wsRet = StringTable.GetString(70175)
        ElseIf Option5.Checked = True Then
            wsRet = StringTable.GetString(70154)
        Else
            ' With no option checked, the result falls back to the first option's value.
            wsRet = StringTable.GetString(34314)
        End If

        ' The result is the three texts and the option value joined by the same separator, four
        ' fields in all; a separator typed into an input adds extra fields.
        getModalResult = FirstInput.Text & StringTable.GetString(12021) & SecondInput.Text & StringTable.GetString(12021) & ThirdInput.Text & StringTable.GetString(12021) & wsRet

        Me.Close()
    End Function

    ''' <summary>Escape closes the prompt; getModalResult reads the boxes however it was closed.</summary>
    Private Sub InputForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then Me.Close()
    End Sub

    ''' <summary>Records whether the prompt was closed with OK.</summary>
    Private Sub InputForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        mbFlag = (Me.DialogResult = System.Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>Enter in the first box presses OK.</summary>
    Private Sub FirstInput_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            e.SuppressKeyPress = True
            OkButton.PerformClick()
        End If
    End Sub

    Private Sub FirstInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = Not IsKeyAllowed(e.KeyChar, msType, mbMinus)
    End Sub

    Private Sub SecondInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = Not IsKeyAllowed(e.KeyChar, msType2, mbMinus2)
    End Sub

    Private Sub ThirdInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = Not IsKeyAllowed(e.KeyChar, msType3, mbMinus3)
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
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
