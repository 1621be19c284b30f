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
        AppContext.SetWindowLong(Me.Handle.ToInt32(), -8, AppContext.ExtensionHost.Handle.ToInt32())

        Me.Top = AppContext.ExtensionHost.Top
        Me.Left = AppContext.ExtensionHost.Left
        Me.ShowDialog()

        ' The result is read only after ShowDialog returns, and it depends on the method the
        ' caller passed.
        Dim result As String = _getModalResult(sMethod)

        Me.Close()
        getModalResult = result
    End Function
End Class
End Namespace
