Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
Partial Class GridSizeDialog

    Public Sub New()
        InitializeComponent()
        ' Must follow InitializeComponent, which creates these controls.
        AddHandler CmdClose.Click, AddressOf CmdClose_Click
        AddHandler CmdOK.Click, AddressOf CmdOK_Click
        ' Rows and columns share one key filter, offsets another.
        AddHandler TxtRows.KeyPress, AddressOf TxtRowsCols_KeyPress
        AddHandler TxtCols.KeyPress, AddressOf TxtRowsCols_KeyPress
        AddHandler TxtRowOffset.KeyPress, AddressOf TxtOffset_KeyPress
        AddHandler TxtColOffset.KeyPress, AddressOf TxtOffset_KeyPress
    End Sub

    ''' <summary>Undo name of the edit operation that adds the copies.</summary>
    Private Const ArrayOperationName As String = "Rectangular Array"

    ''' <summary>
    ''' Closes the dialog without changing anything.
    ''' </summary>
    Private Sub CmdClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the array: the one selected feature of the editor's current layer is copied, with
    ''' its attributes, into every other cell of a grid of TxtRows rows and TxtCols columns. The
    ''' feature itself is the cell of row 0 and column 0; the copy in row r and column c is moved by
    ''' c times the column offset in X and r times the row offset in Y (layer units), so 2 rows and 3
    ''' columns add 5 features. All copies are one edit operation, and the dialog closes. With values
    ''' that are not numbers, fewer than 1 row or column, no edit session or anything but exactly one
    ''' selected feature, the dialog beeps and stays open.
    ''' </summary>
    Private Sub CmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim pEditor As IEditor
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeature As IFeature
        Dim nSelected As Integer
        Dim nRows As Integer, nCols As Integer
        Dim dRowOffset As Double, dColOffset As Double
        Dim bStarted As Boolean = False

        If Not (IsNumeric(TxtRows.Text) AndAlso IsNumeric(TxtCols.Text) _
                AndAlso IsNumeric(TxtRowOffset.Text) AndAlso IsNumeric(TxtColOffset.Text)) Then
            Beep()
            Exit Sub
        End If
        nRows = CInt(TxtRows.Text)
        nCols = CInt(TxtCols.Text)
        dRowOffset = CDbl(TxtRowOffset.Text)
        dColOffset = CDbl(TxtColOffset.Text)
        If nRows < 1 Or nCols < 1 Then
            Beep()
            Exit Sub
        End If

        pEditor = EditorAccess.GetEditor()
        Try
            If pEditor Is Nothing OrElse pEditor.EditState <> esriEditState.esriStateEditing Then
                Beep()
                Exit Sub
            End If
            pFeatureLayer = CType(pEditor, IEditLayers).CurrentLayer
            If pFeatureLayer Is Nothing Then
                Beep()
                Exit Sub
            End If
            pFeatureClass = pFeatureLayer.FeatureClass

            pFeatureCursor = LayerUtilities.ET_GetFeatureCursorFromLayer(nSelected, pFeatureLayer)
            If pFeatureCursor Is Nothing Or nSelected <> 1 Then
                Beep()
                Exit Sub
            End If
            pFeature = pFeatureCursor.NextFeature
            If pFeature Is Nothing OrElse pFeature.Shape Is Nothing OrElse pFeature.Shape.IsEmpty Then
                Beep()
                Exit Sub
            End If

            pEditor.StartOperation()
            bStarted = True
            For iRow As Integer = 0 To nRows - 1
                For iCol As Integer = 0 To nCols - 1
                    ' The selected feature is the first cell of the grid and stays where it is.
                    If iRow = 0 And iCol = 0 Then Continue For

                    Dim pShape As IGeometry = pFeature.ShapeCopy
                    CType(pShape, ITransform2D).Move(iCol * dColOffset, iRow * dRowOffset)

                    Dim pCopy As IFeature = pFeatureClass.CreateFeature()
                    copyAttributes(pFeature, pCopy)
                    pCopy.Shape = pShape
                    pCopy.Store()
                Next
            Next
            pEditor.StopOperation(ArrayOperationName)
            bStarted = False

            If Not pEditor.Map Is Nothing Then CType(pEditor.Map, IActiveView).Refresh()
            Me.Close()

        Catch ex As Exception
            If bStarted Then pEditor.AbortOperation()
            MsgBox(Err.Description)
        Finally
            ArcObjectHelpers.ET_ReleaseObject(pFeatureCursor)
        End Try

    End Sub

    ''' <summary>
    ''' Copies every editable attribute of pSource into pTarget; the object ID and the shape are
    ''' left to the copy.
    ''' </summary>
    Private Sub copyAttributes(ByVal pSource As IFeature, ByVal pTarget As IFeature)
        Dim pFields As IFields = pSource.Fields
        For i As Integer = 0 To pFields.FieldCount - 1
            Dim pField As IField = pFields.Field(i)
            Select Case pField.Type
                Case esriFieldType.esriFieldTypeOID, esriFieldType.esriFieldTypeGeometry
                Case Else
                    If pField.Editable Then pTarget.Value(i) = pSource.Value(i)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rows and columns take whole numbers only: digits and the editing keys.
    ''' </summary>
    Private Sub TxtRowsCols_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) Or Char.IsDigit(e.KeyChar) Then Exit Sub
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Offsets take a number in map units: digits, one decimal separator and a leading minus sign
    ''' (an array can also run left or down).
    ''' </summary>
    Private Sub TxtOffset_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Dim pBox As TextBox = CType(sender, TextBox)
        Dim sDecimal As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Char.IsControl(e.KeyChar) Or Char.IsDigit(e.KeyChar) Then Exit Sub
        If CStr(e.KeyChar) = sDecimal AndAlso Not pBox.Text.Contains(sDecimal) Then Exit Sub
        If e.KeyChar = "-"c AndAlso pBox.SelectionStart = 0 AndAlso Not pBox.Text.Contains("-") Then Exit Sub
        e.Handled = True
    End Sub

End Class
End Namespace
