Namespace CogoTools
''' <summary>
''' Dialog that asks for up to three values and a side for one method; getModalResult fills it,
''' shows it modally and returns the entered result.
''' </summary>
Friend Class InputBoxForm
    Inherits System.Windows.Forms.Form

    Private _flag1 As Boolean
    Private _flag2 As Boolean
    ''' <summary>
    ''' The type and minus-sign rule for each of the three boxes, reset on every getModalResult
    ''' call.
    ''' </summary>
    Private _type1 As String
    Private _allowMinus1 As Boolean
    Private _type2 As String
    Private _allowMinus2 As Boolean
    Private _type3 As String
    Private _allowMinus3 As Boolean

    Public Sub New()
        InitializeComponent()

        AddHandler MethodCombo.SelectedIndexChanged, AddressOf MethodCombo_SelectedIndexChanged

        AddHandler FirstInputBox.TextChanged, AddressOf FirstInputBox_TextChanged
        AddHandler FirstInputBox.LostFocus, AddressOf FirstInputBox_LostFocus
        AddHandler FirstInputBox.KeyPress, AddressOf FirstInputBox_KeyPress
        AddHandler FirstInputBox.GotFocus, AddressOf FirstInputBox_GotFocus

        AddHandler SecondInputBox.TextChanged, AddressOf SecondInputBox_TextChanged
        AddHandler SecondInputBox.KeyPress, AddressOf SecondInputBox_KeyPress

        AddHandler ThirdInputBox.GotFocus, AddressOf ThirdInputBox_GotFocus
        AddHandler ThirdInputBox.KeyPress, AddressOf ThirdInputBox_KeyPress
        AddHandler ThirdInputBox.TextChanged, AddressOf ThirdInputBox_TextChanged
        AddHandler ThirdInputBox.LostFocus, AddressOf ThirdInputBox_LostFocus

        AddHandler OkButton.Click, AddressOf OkButton_Click
    End Sub

    Public Function getModalResult(ByVal sTitle As String, _
        ByVal sDefault As String, _
        ByVal sDefault2 As String, _
      ByVal sPar As String, _
      ByVal sPar2 As String, _
      ByVal sType As String, ByVal sType2 As String, _
      ByVal bMinus As Boolean, ByVal bMinus2 As Boolean, _
         ByVal sMethod As String, ByVal sSubMethod As String, _
         ByVal bLeft As Boolean, _
   ByVal sDefault3 As String, _
         ByVal sPar3 As String, ByVal sType3 As String, _
               ByVal bMinus3 As Boolean) As String

        Dim dW As Double
        Dim dH As Double


        dW = Me.Width
        dH = Me.Height

        ' Cleared first so a reused form keeps no entries from an earlier method.
        MethodCombo.Items.Clear()

        ' Each known method sets which controls show. The last two share the same six entries and
        ' differ only in the caption and third box.
        Select Case sMethod

            Case CStr(StringTable.GetString(5623))
                LeftOptionButton.Visible = False
                RightOptionButton.Visible = False
                ThirdLabel.Visible = False
                ThirdInputBox.Visible = False

                MethodCombo.Items.Add(StringTable.GetString(111748))
                MethodCombo.Items.Add(StringTable.GetString(113115))
                MethodCombo.Items.Add( _
                 StringTable.GetString(113144))
                MethodCombo.Items.Add(StringTable.GetString(113155))

                ' The sub-status label shows only when the first parameter label equals this one
                ' string.
                Select Case sPar
                    Case CStr(StringTable.GetString(113012))
                        SubStatusLabel.Visible = True
                    Case Else
                        SubStatusLabel.Visible = False
                End Select
                CaptionLabel.Visible = False

            Case CStr(StringTable.GetString(15439))
                CaptionLabel.Visible = True
                SubStatusLabel.Visible = False
                LeftOptionButton.Visible = True
                RightOptionButton.Visible = True
                ThirdLabel.Visible = True
                ThirdInputBox.Visible = True

                MethodCombo.Items.Add(StringTable.GetString(113162))
                MethodCombo.Items.Add(StringTable.GetString(113185))
                MethodCombo.Items.Add(StringTable.GetString(113204))
                MethodCombo.Items.Add(StringTable.GetString(113229))
                MethodCombo.Items.Add(StringTable.GetString(113248))
                MethodCombo.Items.Add(StringTable.GetString(113269))

            Case CStr(StringTable.GetString(112185))
                CaptionLabel.Visible = False
                SubStatusLabel.Visible = False
                LeftOptionButton.Visible = True
                RightOptionButton.Visible = True
                ThirdLabel.Visible = False
                ThirdInputBox.Visible = False

                MethodCombo.Items.Add(StringTable.GetString(113162))
                MethodCombo.Items.Add(StringTable.GetString(113185))
                MethodCombo.Items.Add(StringTable.GetString(113204))
                MethodCombo.Items.Add(StringTable.GetString(113229))
                MethodCombo.Items.Add(StringTable.GetString(113248))
                MethodCombo.Items.Add(StringTable.GetString(113269))

            Case Else
                Dim emptyResult As String = ""
                Me.Close()
                Return emptyResult
        End Select

        ' Both buttons are set either way, so exactly one side is checked.
        If bLeft = True Then
            LeftOptionButton.Checked = True
            RightOptionButton.Checked = False
        Else
            RightOptionButton.Checked = True
            LeftOptionButton.Checked = False
        End If

        ' Runs after the items are added so a matching entry can be selected.
        MethodCombo.Text = sSubMethod

        Me.Text = sTitle


        FirstInputBox.Text = sDefault
        SecondInputBox.Text = sDefault2
        ThirdInputBox.Text = sDefault3

        FirstLabel.Text = sPar
        SecondLabel.Text = sPar2
        ThirdLabel.Text = sPar3

        ' TextChanged handlers have already run for the default texts above, before these rules
        ' are stored.
        Me._type1 = sType
        Me._type2 = sType2
        Me._type3 = sType3
        Me._allowMinus1 = bMinus
        Me._allowMinus2 = bMinus2
        Me._allowMinus3 = bMinus3


        ' Reading Handle creates the window, and this runs before ShowDialog, so the dialog opens
        ' tied to the host window.
        AppContext.SetWindowLong(Me.Handle.ToInt32(), AppContext.GWL_HWNDPARENT, AppContext.ExtensionHost.Handle.ToInt32())

        Me.Top = AppContext.ExtensionHost.Top
        Me.Left = AppContext.ExtensionHost.Left
        Me.ShowDialog()

        ' The result is read only after ShowDialog returns, and it depends on the method the
        ' caller passed.
        Dim result As String = _getModalResult(sMethod)

        Me.Close()
        getModalResult = result
    End Function

    ''' <summary>
    ''' The course the dialog was filled for, as the COGO grid keeps it (see CogoForm.CmdAdd_Click):
    ''' sMethod (the kind), then each label and its value joined by the 15268 separator, and for
    ''' the curve kinds the side (16946 for left, 16955 for right) last. A straight line gives two
    ''' label/value pairs, a curve three (the third is its direction), a tangent curve two. A dialog
    ''' closed without OK, or a kind this dialog does not know, gives "".
    ''' </summary>
    Private Function _getModalResult(ByVal sMethod As String) As String

        Dim sSep As String = StringTable.GetString(15268)
        Dim sSide As String
        Dim sResult As String

        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then Return ""

        If LeftOptionButton.Checked Then
            sSide = StringTable.GetString(16946)
        Else
            sSide = StringTable.GetString(16955)
        End If

        sResult = sMethod & sSep & FirstLabel.Text & sSep & FirstInputBox.Text & sSep & SecondLabel.Text & sSep & SecondInputBox.Text

        Select Case sMethod
            Case CStr(StringTable.GetString(5623))
                Return sResult
            Case CStr(StringTable.GetString(15439))
                Return sResult & sSep & ThirdLabel.Text & sSep & ThirdInputBox.Text & sSep & sSide
            Case CStr(StringTable.GetString(112185))
                Return sResult & sSep & sSide
        End Select
        Return ""

    End Function

    ''' <summary>
    ''' The boxes hold what the picked method needs, so their labels follow it: the labels the COGO
    ''' window shows for the same method (CogoForm.methodLabels). Four entries are the straight-line
    ''' methods; six are the curve methods, which the curve and the tangent curve share. As in
    ''' getModalResult, the sub-status label shows for the line method whose first label is the
    ''' 113012 one.
    ''' </summary>
    Private Sub MethodCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim iKind As Integer
        Dim sLabels() As String

        If MethodCombo.SelectedIndex < 0 Then Exit Sub
        If AppContext.ExtensionHost Is Nothing Then Exit Sub

        If MethodCombo.Items.Count = 4 Then
            iKind = 0
        Else
            iKind = 1
        End If
        sLabels = AppContext.ExtensionHost.methodLabels(iKind, MethodCombo.SelectedIndex)
        FirstLabel.Text = sLabels(0)
        SecondLabel.Text = sLabels(1)
        If iKind = 0 Then
            SubStatusLabel.Visible = (FirstLabel.Text = CStr(StringTable.GetString(113012)))
        End If
    End Sub

    ''' <summary>
    ''' _flag1 marks the first box as changed since it got the focus, so LostFocus only rewrites a
    ''' direction the user typed.
    ''' </summary>
    Private Sub FirstInputBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        _flag1 = True
        checkValues()
    End Sub

    Private Sub FirstInputBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        FirstInputBox.SelectAll()
        _flag1 = False
    End Sub

    ''' <summary>
    ''' The first box holds a direction only for the first straight-line method; a changed direction
    ''' is written back in the standard form of the COGO window's direction type, unit and angle
    ''' precision.
    ''' </summary>
    Private Sub FirstInputBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If _flag1 AndAlso MethodCombo.Items.Count = 4 AndAlso MethodCombo.SelectedIndex = 0 Then
            FirstInputBox.Text = standardDirection(FirstInputBox.Text)
        End If
        _flag1 = False
    End Sub

    Private Sub FirstInputBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isKeyAllowed(e.KeyChar, _type1, _allowMinus1)
    End Sub

    Private Sub SecondInputBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        checkValues()
    End Sub

    Private Sub SecondInputBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isKeyAllowed(e.KeyChar, _type2, _allowMinus2)
    End Sub

    ''' <summary>
    ''' _flag2 does for the third box (the curve's direction) what _flag1 does for the first.
    ''' </summary>
    Private Sub ThirdInputBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        _flag2 = True
        checkValues()
    End Sub

    Private Sub ThirdInputBox_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        ThirdInputBox.SelectAll()
        _flag2 = False
    End Sub

    ''' <summary>
    ''' The third box shows only for a curve, where it holds the curve's direction.
    ''' </summary>
    Private Sub ThirdInputBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If _flag2 Then
            ThirdInputBox.Text = standardDirection(ThirdInputBox.Text)
        End If
        _flag2 = False
    End Sub

    Private Sub ThirdInputBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        e.Handled = Not isKeyAllowed(e.KeyChar, _type3, _allowMinus3)
    End Sub

    ''' <summary>
    ''' Accepts the entries and ends the modal dialog; _getModalResult then reads them.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' OK is enabled while each box the method shows holds what its type takes: any text that is not
    ''' empty for the text type (10551), a number for any other. Before getModalResult has stored the
    ''' types, and for the third box while it is hidden, every entry passes.
    ''' </summary>
    Private Sub checkValues()
        OkButton.Enabled = isValueOk(FirstInputBox.Text, _type1) _
            AndAlso isValueOk(SecondInputBox.Text, _type2) _
            AndAlso (Not ThirdInputBox.Visible OrElse isValueOk(ThirdInputBox.Text, _type3))
    End Sub

    Private Function isValueOk(ByVal sText As String, ByVal sType As String) As Boolean
        If sType Is Nothing Then Return True
        If sType = StringTable.GetString(10551) Then Return Len(Trim(sText)) > 0
        Return IsNumeric(sText)
    End Function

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

    ''' <summary>
    ''' A direction in the standard text of the COGO window's direction type and unit at its angle
    ''' precision (2 when the precision box holds no number); the text as it was when the window is
    ''' gone or the direction cannot be read.
    ''' </summary>
    Private Function standardDirection(ByVal sDir As String) As String
        Dim pHost As CogoForm = AppContext.ExtensionHost
        Dim lAngPrec As Integer = 2
        Dim sStanDir As String = ""

        If pHost Is Nothing Then Return sDir
        Try
            If IsNumeric(pHost.TxtAPrec.Text) Then lAngPrec = CInt(pHost.TxtAPrec.Text)
            If pHost.standardizeDir(sDir, pHost.CmbDirType.Text, pHost.CmbAngType.Text, lAngPrec, sStanDir) Then Return sStanDir
        Catch ex As Exception
        End Try
        Return sDir
    End Function
End Class
End Namespace
