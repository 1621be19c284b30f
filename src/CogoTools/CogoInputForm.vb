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
    End Class
End Namespace
