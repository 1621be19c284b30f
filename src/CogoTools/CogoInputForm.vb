Imports ESRI.ArcGIS.Geometry
Imports CytaRen

Namespace CogoTools
    Partial Friend Class CogoInputForm
        Private Const GWL_HWNDPARENT As Integer = -8

        Dim bAccepted As Boolean
        Dim bIsMinus1 As Boolean
        Dim sType1 As String
        Dim bIsMinus2 As Boolean
        Dim sType2 As String
        Dim bIsMinus3 As Boolean
        Dim sType3 As String

        Public Sub New()
            InitializeComponent()
            AddHandler Me.KeyDown, AddressOf CogoInputForm_KeyDown
            AddHandler Me.FormClosed, AddressOf CogoInputForm_FormClosed
            AddHandler Value1TextBox.KeyDown, AddressOf Value1TextBox_KeyDown
            AddHandler Value1TextBox.KeyPress, AddressOf Value1TextBox_KeyPress
            AddHandler OkButton.Click, AddressOf OkButton_Click
            AddHandler Value2TextBox.KeyPress, AddressOf Value2TextBox_KeyPress
            AddHandler Value3TextBox.KeyPress, AddressOf Value3TextBox_KeyPress
        End Sub

        Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sDefault2 As String, _
                    ByVal sDefault3 As String, ByVal sPar As String, ByVal sPar2 As String, ByVal sPar3 As String, _
                    ByVal sType As String, ByVal sType2 As String, ByVal sType3 As String, _
                    ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, ByVal bMinus3 As Boolean, _
                    ByVal pEnv As IEnvelope) As String

            'show formats and capture result
            'result returned as formatted string
            'a combined string of three values with separators
            Dim iEditX As Integer, iEditY As Integer
            Dim bOK As Boolean
            Dim iOrigX As Integer, iOrigY As Integer
            Dim sResult As String
            Dim iH As Integer

            iOrigX = Me.Width
            iOrigY = Me.Height

            Dim pFAc As New SelsaLioAtClick
            If Not pEnv Is Nothing Then
                ' The envelope's upper-left corner and the form's own width and height go to
                ' TryGetScreenPosition. Left and Top change only when it returns True; otherwise
                ' the form keeps its default position.
                bOK = pFAc.TryGetScreenPosition(pEnv.UpperLeft, iEditX, iEditY, iOrigX, iOrigY)
                If bOK Then Me.Left = iEditX : Me.Top = iEditY
            End If

            Label1.Text = sPar
            Label2.Text = sPar2
            Label3.Text = sPar3

            Value1TextBox.Text = sDefault
            Value2TextBox.Text = sDefault2
            Value3TextBox.Text = sDefault3

            Me.Text = sTitle
            sType1 = sType
            Me.sType2 = sType2
            Me.sType3 = sType3
            bIsMinus1 = bMinus
            bIsMinus2 = bMinus2
            bIsMinus3 = bMinus3

            Dim pApp As ESRI.ArcGIS.Framework.IApplication
            pApp = AppContext.MxApplication
            iH = pApp.hWnd
            ' GWL_HWNDPARENT (-8) is the Win32 index that sets a window's owner, so passing the
            ' application's window handle keeps this dialog above the main window.
            Dim lret As Long = AppContext.SetWindowLong(Me.Handle.ToInt32, GWL_HWNDPARENT, iH)

            Me.ShowDialog()


            ' All three boxes are joined with the same separator, so the caller splits on it. A
            ' value typed with that separator inside it would shift the parts.
            sResult = Value1TextBox.Text & StringTable.GetString(12021) & Value2TextBox.Text & StringTable.GetString(12021) & Value3TextBox.Text

            Me.Close()
            Return sResult

        End Function

        ''' <summary>
        ''' Escape closes the prompt without accepting it (see CogoInputForm_FormClosed).
        ''' </summary>
        Private Sub CogoInputForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Escape Then
                e.Handled = True
                Me.Close()
            End If
        End Sub

        ''' <summary>
        ''' A prompt closed any other way than by OK (Escape, the window's close box) empties its
        ''' three boxes, so getModalResult hands back only the two separators and the caller's
        ''' IsNumeric checks reject it: nothing the caller holds is changed.
        ''' </summary>
        Private Sub CogoInputForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
            If Not bAccepted Then
                Value1TextBox.Text = ""
                Value2TextBox.Text = ""
                Value3TextBox.Text = ""
            End If
        End Sub

        ''' <summary>
        ''' Enter in the first box accepts the prompt as OK does.
        ''' </summary>
        Private Sub Value1TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                e.SuppressKeyPress = True
                OkButton_Click(OkButton, EventArgs.Empty)
            End If
        End Sub

        Private Sub Value1TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            e.Handled = Not isKeyAllowed(e.KeyChar, sType1, bIsMinus1)
        End Sub

        Private Sub Value2TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            e.Handled = Not isKeyAllowed(e.KeyChar, sType2, bIsMinus2)
        End Sub

        Private Sub Value3TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            e.Handled = Not isKeyAllowed(e.KeyChar, sType3, bIsMinus3)
        End Sub

        ''' <summary>
        ''' Accepts the three values as typed and ends the modal prompt.
        ''' </summary>
        Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            bAccepted = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

        ''' <summary>
        ''' The key filter of a box, as in the other prompts: a box of the text type (string 10551, the
        ''' type ModalInputForm returns as typed) takes any key; any other type takes digits and the
        ''' decimal separator, and the minus sign only where its flag allows it. Control keys (Backspace,
        ''' Ctrl+C/V) always pass.
        ''' </summary>
        Private Function isKeyAllowed(ByVal cKey As Char, ByVal sType As String, ByVal bMinus As Boolean) As Boolean
            If Char.IsControl(cKey) OrElse sType = StringTable.GetString(10551) Then Return True
            If cKey = "-"c Then Return bMinus
            Return Char.IsDigit(cKey) OrElse CStr(cKey) = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End Function
    End Class
End Namespace
