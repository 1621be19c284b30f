' Shows a one-line input dialog owned by the application window, optionally placed at the screen
' position of an envelope's upper-left corner, and returns the typed text. Every type except the
' one matching string 10551 gets numeric validation; for those types, non-numeric input comes back
' as string 34938.
Imports ESRI.ArcGIS.Framework

Namespace CogoTools
    Partial Friend Class ModalInputForm

        ''' <summary>
        ''' Win32 SetWindowLong index for a window's owner handle.
        ''' </summary>
        Private Const GWL_HWNDPARENT As Integer = -8

        Private returnAllowed As Boolean
        Private m_sType As String
        Private reqMinusSignA As Boolean

        ''' <summary>Show the question modally and return the answer.</summary>
        Public Function getModalResult(ByVal sTitle As String, _
                                       ByVal sDefault As String, _
                                       ByVal sType As String, _
                                       ByVal bMinus As Boolean, _
                                       ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String

            Dim pA As Integer, pB As Integer
            Dim retVal As Boolean
            Dim sA As Integer
            Dim sB As Integer

            sA = Width
            sB = Height

            Dim atClickFormEngine As New CytaRen.SelsaLioAtClick

            'This is for when a sending point is given
            If Not pEnv Is Nothing Then
                ' The form's width and height are passed along with the envelope's upper-left
                ' corner. If no position is found, the form keeps its default start location.
                retVal = atClickFormEngine.TryGetScreenPosition(pEnv.UpperLeft, pA, pB, sA, sB)
                If retVal Then
                    Left = pA
                    Top = pB
                Else
                    'nop - keep windows user interface default welcom location
                End If
            End If

            Text = sTitle
            InputTextBox.Text = sDefault
            m_sType = sType
            reqMinusSignA = bMinus

            Dim ptk As ESRI.ArcGIS.Framework.IApplication
            Dim appHWnd As Integer
            ptk = AppContext.MxApplication
            appHWnd = ptk.hWnd
            ' Sets the application's main window as this form's owner before the form is shown
            ' modally.
            AppContext.SetWindowLong(Handle.ToInt32, GWL_HWNDPARENT, appHWnd)
            Dim result As System.Windows.Forms.DialogResult = ShowDialog()

            ' The dialog result is not consulted: the text box contents decide the answer however
            ' the dialog was closed.
            If m_sType = StringTable.GetString(10551) Then
                getModalResult = InputTextBox.Text
            Else
                If IsNumeric(InputTextBox.Text) Then
                    getModalResult = InputTextBox.Text
                Else : getModalResult = StringTable.GetString(34938)
                End If
            End If

            Me.Close()

            Return getModalResult

        End Function
    End Class
End Namespace
