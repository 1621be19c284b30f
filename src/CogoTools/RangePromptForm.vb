' Shows a modal prompt with two labelled combo boxes, owned by the ArcMap main window, and returns
' both entries in one delimited string. Two pairs of start and end bounds are stored in form
' fields before the dialog opens.
Namespace CogoTools
Partial Friend Class RangePromptForm
    Inherits System.Windows.Forms.Form
    Dim lStart As Long
    Dim lStart2 As Long
    Dim lEnd As Long
    Dim lEnd2 As Long
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Long) As Long

    ''' <summary>
    ''' Returns both combo texts joined by "|": "10" and "20" give "10|20". A "|" typed into
    ''' either box makes the result ambiguous to split.
    ''' </summary>
    Public Function getModalResult(ByVal sTitle As String, ByVal sDefault As String, ByVal sDefault2 As String, ByVal sPar As String, ByVal sPar2 As String, ByVal lStart As Long, ByVal lEnd As Long, ByVal lStart2 As Long, ByVal lEnd2 As Long, ByVal pEnv As ESRI.ArcGIS.Geometry.IEnvelope) As String
        Dim bCentered As Boolean
        Dim lleft As Integer, lTop As Integer
        Dim lWidth As Integer, lHeight As Integer
        Dim lHwnd As Integer
        Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
        Dim frmAct As New CytaRen.SelsaLioAtClick
        ' Without an envelope, the form keeps its current position. With one, it moves only if
        ' TryGetScreenPosition returns True.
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
        PromptLabel1.Text = sPar
        PromptLabel2.Text = sPar2
        FirstCombo.Text = sDefault
        SecondCombo.Text = sDefault2
        MyBase.Text = sTitle
        ' Me. distinguishes the fields from the same-named parameters; without it, the fields
        ' would not be set.
        Me.lStart = lStart
        Me.lEnd = lEnd
        Me.lStart2 = lStart2
        Me.lEnd2 = lEnd2
        Dim pApp As ESRI.ArcGIS.Framework.IApplication

        pApp = CType(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        lHwnd = pApp.hWnd
        ' The owner is set before ShowDialog so the dialog opens above the application window.
        Dim lRet As Long = AppContext.SetWindowLong(Me.Handle.ToInt32(), AppContext.GWL_HWNDPARENT, lHwnd)

        ShowDialog()
        ' Both texts are returned whichever button closed the dialog.
        getModalResult = FirstCombo.Text + "|" + SecondCombo.Text
        Me.Close()
    End Function

End Class
End Namespace
