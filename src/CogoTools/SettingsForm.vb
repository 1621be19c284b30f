Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.System
Imports ESRI.ArcGIS.Carto
Imports ETGTCommon
Imports System.Management


Namespace CogoTools
Partial Friend Class SettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Starts as Nothing, so any use must check it has been assigned first.
    ''' </summary>
    Dim pTargetFClass As IFeatureClass = Nothing
    Dim pTargetRow As Integer
    Dim pTargetCol As Integer
    Dim iPolylineRows As Integer

    ''' <summary>The file the attribute rules of the Attributes page are kept in, one row per layer and field.</summary>
    Private Shared ReadOnly AttRulesFile As String = IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CytaRen"), "AttributeRules.xml")

    ''' <summary>
    ''' Each control that shows a setting, with the name of the setting it shows. TxtFuzzy0 and
    ''' TxtFuzzy1 both show Fuzzy and are handled apart.
    ''' </summary>
    Private Function SettingControls() As Dictionary(Of Control, String)
        Dim pControls As New Dictionary(Of Control, String)
        ' Draw page
        pControls.Add(ChkDangles, "bDrawDangles")
        pControls.Add(ChkPseudo, "bDrawPseudo")
        pControls.Add(ChkRegular, "bDrawRegular")
        pControls.Add(CmdDangle, "DangleColor")
        pControls.Add(CmdPseudo, "PseudoColor")
        pControls.Add(CmdRegular, "RegularColor")
        pControls.Add(CmbStyle, "NodeMarker")
        pControls.Add(CmbNodeSize, "NodeSize")
        pControls.Add(TxtMaxNodes, "MaxNodes")
        pControls.Add(ChkTrueCoords, "bTrueCoords")
        pControls.Add(CmdArrows, "ArrowsColor")
        pControls.Add(CmbArrowSize, "ArrowsSize")
        pControls.Add(CmbArrowLoc, "ArrowsLocation")
        pControls.Add(TxtMaxArrows, "MaxArrows")
        pControls.Add(CmdDups, "DupColor")
        pControls.Add(CmbLineWidth, "DupWidth")
        pControls.Add(TxtMaxDups, "MaxDups")
        pControls.Add(CmdFillOverlaps, "OverFillColor")
        pControls.Add(CmdOutColor, "OverOutColor")
        pControls.Add(CmbOutWidth, "OverOutlineWidth")
        pControls.Add(CmdFillGaps, "GapFillColor")
        pControls.Add(CmdOutColorGaps, "GapOutColor")
        pControls.Add(CmbOutWidthGaps, "GapOutlineWidth")
        pControls.Add(CmdVertexColor, "VertexColor")
        pControls.Add(CmbVertexStyle, "VertexMarker")
        pControls.Add(CmbVertexSize, "VertexSize")
        pControls.Add(TxtMaxVertices, "MaxVertices")
        pControls.Add(CmbVertexLayer, "VerticesLayer")
        ' Attributes page
        pControls.Add(OpSplitRangeOver, "AddressOver")
        pControls.Add(OpSplitRangeCont, "AddressCont")
        ' Polyline page: the "ask each time" flags and the smoothing values follow the tools
        ' Bezier, B-spline, T-spline, generalize, densify, densify by angle and offset.
        pControls.Add(ChkUseSettings0, "BezierParEach")
        pControls.Add(ChkUseSettings1, "BParEach")
        pControls.Add(ChkUseSettings2, "TParEach")
        pControls.Add(ChkUseSettings3, "GenParEach")
        pControls.Add(ChkUseSettings4, "DenParEach")
        pControls.Add(ChkUseSettings5, "DenAParEach")
        pControls.Add(ChkUseSettings6, "OffParEach")
        pControls.Add(CmbSmooth0, "BezierSmoothness")
        pControls.Add(CmbSmooth1, "BSmoothness")
        pControls.Add(CmbSmooth2, "BFreedom")
        pControls.Add(CmbSmooth3, "TSmoothness")
        pControls.Add(CmbSmooth4, "TTension")
        pControls.Add(TxtGD0, "GenTol")
        pControls.Add(TxtGD1, "DenTol1")
        pControls.Add(TxtGD2, "DenTol2")
        pControls.Add(TxtGD3, "DenATol1")
        pControls.Add(TxtGD4, "DenATol2")
        pControls.Add(OpType0, "OffMit")
        pControls.Add(OpType1, "OffBev")
        pControls.Add(OpType2, "OffRound")
        pControls.Add(TxtOffset, "OffDist")
        pControls.Add(CmbPolylineAction, "Pl_PolylineAction")
        ' Polygon page
        pControls.Add(CmbPolygonAction, "Pl_PolygonAction")
        pControls.Add(CmbAddPriority, "Priority")
        pControls.Add(CmbPl2PgAction, "Polyline_To_Polygon")
        pControls.Add(CmbReshapePriority, "Reshape_Priority")
        pControls.Add(CmbGaps, "Gaps_Method")
        pControls.Add(ChkMapTopology, "Map_Topology")
        pControls.Add(ChkTrueArcs, "True_Arcs")
        Return pControls
    End Function

    ''' <summary>
    ''' Fills the layer lists with the focus map's feature layers and shows the saved settings.
    ''' </summary>
    Private Sub SettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sLayers As String() = FeatureLayerNames().ToArray()
        CmbLay.Items.AddRange(sLayers)
        CmbVertexLayer.Items.AddRange(sLayers)
        CmbLayTolPl0.Items.AddRange(sLayers)
        CmbLayTolPl1.Items.AddRange(sLayers)
        For Each pSetting As KeyValuePair(Of Control, String) In SettingControls()
            ShowSetting(pSetting.Key, SettingsAccess.Settings(pSetting.Value))
        Next
        TxtFuzzy0.Text = CStr(SettingsAccess.Settings.Fuzzy)
        TxtFuzzy1.Text = TxtFuzzy0.Text
        LabVersion.Text = GetType(SettingsForm).Assembly.GetName().Version.ToString()
    End Sub

    ''' <summary>The names of the focus map's feature layers, in map order.</summary>
    Private Function FeatureLayerNames() As List(Of String)
        Dim sNames As New List(Of String)
        Dim pApp As ESRI.ArcGIS.Framework.IApplication = TryCast(AppContext.MxApplication, ESRI.ArcGIS.Framework.IApplication)
        If pApp Is Nothing Then Return sNames
        Dim pMxDoc As IMxDocument = TryCast(pApp.Document, IMxDocument)
        If pMxDoc Is Nothing OrElse pMxDoc.FocusMap Is Nothing Then Return sNames
        Dim pMap As IMap = pMxDoc.FocusMap
        For i As Integer = 0 To pMap.LayerCount - 1
            If TypeOf pMap.Layer(i) Is IFeatureLayer Then sNames.Add(pMap.Layer(i).Name)
        Next
        Return sNames
    End Function

    ''' <summary>Shows a setting's value in its control: ticks, colour buttons and text boxes.</summary>
    Private Sub ShowSetting(ByVal pControl As Control, ByVal oValue As Object)
        If TypeOf pControl Is CheckBox Then
            CType(pControl, CheckBox).Checked = CBool(oValue)
        ElseIf TypeOf pControl Is RadioButton Then
            CType(pControl, RadioButton).Checked = CBool(oValue)
        ElseIf TypeOf pControl Is Button Then
            pControl.BackColor = CType(oValue, System.Drawing.Color)
        Else
            pControl.Text = CStr(oValue)
        End If
    End Sub

    ''' <summary>
    ''' Writes every control's value into its setting and saves the settings. Text that is not a
    ''' value of the setting's type leaves that setting as it was.
    ''' </summary>
    Private Sub SaveSettings()
        For Each pSetting As KeyValuePair(Of Control, String) In SettingControls()
            Dim pControl As Control = pSetting.Key
            Try
                If TypeOf pControl Is CheckBox Then
                    SettingsAccess.Settings(pSetting.Value) = CType(pControl, CheckBox).Checked
                ElseIf TypeOf pControl Is RadioButton Then
                    SettingsAccess.Settings(pSetting.Value) = CType(pControl, RadioButton).Checked
                ElseIf TypeOf pControl Is Button Then
                    SettingsAccess.Settings(pSetting.Value) = pControl.BackColor
                Else
                    SettingsAccess.Settings(pSetting.Value) = Convert.ChangeType(pControl.Text, SettingsAccess.Settings.Properties(pSetting.Value).PropertyType)
                End If
            Catch ex As FormatException
            Catch ex As OverflowException
            End Try
        Next
        ' The two fuzzy boxes show one setting; the box that differs from the saved value is the
        ' one the user changed.
        Dim sFuzzy As String = TxtFuzzy0.Text
        If TxtFuzzy1.Text <> CStr(SettingsAccess.Settings.Fuzzy) Then sFuzzy = TxtFuzzy1.Text
        Dim dFuzzy As Double
        If Double.TryParse(sFuzzy, dFuzzy) Then SettingsAccess.Settings.Fuzzy = dFuzzy
        SettingsAccess.Settings.CurTab = TabSettings.SelectedIndex
        SettingsAccess.Settings.Save()
    End Sub

    ''' <summary>A setting's default value, as the settings class declares it.</summary>
    Private Function DefaultSetting(ByVal sName As String) As Object
        Dim pProperty As System.Configuration.SettingsProperty = SettingsAccess.Settings.Properties(sName)
        Return System.ComponentModel.TypeDescriptor.GetConverter(pProperty.PropertyType).ConvertFromInvariantString(CStr(pProperty.DefaultValue))
    End Function

    ''' <summary>Opens the address a link label shows; a label that shows none opens nothing.</summary>
    Private Sub OpenLink(ByVal pLink As Label)
        If pLink.Text.Trim() = String.Empty Then Exit Sub
        Process.Start(pLink.Text)
    End Sub

    ''' <summary>Lets the user pick a colour for a colour button, starting from its colour.</summary>
    Private Sub PickColour(ByVal pButton As Button)
        DlgColor.Color = pButton.BackColor
        If DlgColor.ShowDialog(Me) = DialogResult.OK Then pButton.BackColor = DlgColor.Color
    End Sub

    ''' <summary>
    ''' The saved attribute rules: table Rule with the columns Layer, Field, Split, Pair and Union.
    ''' An empty table when nothing has been saved yet.
    ''' </summary>
    Private Function ReadAttRules() As DataTable
        Dim pSet As New DataSet("AttributeRules")
        If IO.File.Exists(AttRulesFile) Then pSet.ReadXml(AttRulesFile, XmlReadMode.ReadSchema)
        If pSet.Tables.Contains("Rule") Then Return pSet.Tables("Rule")
        Dim pTable As DataTable = pSet.Tables.Add("Rule")
        For Each sColumn As String In New String() {"Layer", "Field", "Split", "Pair", "Union"}
            pTable.Columns.Add(sColumn, GetType(String))
        Next
        Return pTable
    End Function

    ''' <summary>A grid cell's text; an empty cell gives an empty string.</summary>
    Private Function CellText(ByVal pRow As DataGridViewRow, ByVal iCol As Integer) As String
        If pRow.Cells(iCol).Value Is Nothing Then Return String.Empty
        Return pRow.Cells(iCol).Value.ToString()
    End Function

    ''' <summary>Shows the XY tolerance of the chosen layer as the fuzzy tolerance.</summary>
    Private Sub ShowLayerTolerance(ByVal sLayerName As String)
        Dim pLayer As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(sLayerName)
        If pLayer Is Nothing OrElse pLayer.FeatureClass Is Nothing Then Exit Sub
        Dim pTolerance As ISpatialReferenceTolerance = TryCast(CType(pLayer.FeatureClass, IGeoDataset).SpatialReference, ISpatialReferenceTolerance)
        If pTolerance Is Nothing Then Exit Sub
        TxtFuzzy0.Text = CStr(pTolerance.XYTolerance)
        TxtFuzzy1.Text = TxtFuzzy0.Text
    End Sub

    Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SaveSettings()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SaveSettings()
    End Sub

    ''' <summary>Shows every setting's default value; OK or Apply saves them.</summary>
    Private Sub CmdDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each pSetting As KeyValuePair(Of Control, String) In SettingControls()
            ShowSetting(pSetting.Key, DefaultSetting(pSetting.Value))
        Next
        TxtFuzzy0.Text = CStr(DefaultSetting("Fuzzy"))
        TxtFuzzy1.Text = TxtFuzzy0.Text
    End Sub

    Private Sub CmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AppContext.ET_ShowHelp(0, String.Empty)
    End Sub

    ''' <summary>The page shown is kept, so the dialog opens on it next time.</summary>
    Private Sub TabSettings_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        SettingsAccess.Settings.CurTab = TabSettings.SelectedIndex
    End Sub

    Private Sub CmdRegular_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdRegular)
    End Sub

    Private Sub CmdPseudo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdPseudo)
    End Sub

    Private Sub CmdDangle_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdDangle)
    End Sub

    Private Sub CmdArrows_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdArrows)
    End Sub

    Private Sub CmdDups_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdDups)
    End Sub

    Private Sub CmdOutColor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdOutColor)
    End Sub

    Private Sub CmdFillOverlaps_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdFillOverlaps)
    End Sub

    Private Sub CmdOutColorGaps_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdOutColorGaps)
    End Sub

    Private Sub CmdFillGaps_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdFillGaps)
    End Sub

    Private Sub CmdVertexColor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        PickColour(CmdVertexColor)
    End Sub

    ''' <summary>The maximum counts take whole numbers only.</summary>
    Private Sub TxtMax_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        e.Handled = Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar))
    End Sub

    ''' <summary>A maximum count that is not a whole number goes back to the saved value.</summary>
    Private Sub TxtMax_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pBox As TextBox = CType(sender, TextBox)
        Dim iValue As Integer
        If Not Integer.TryParse(pBox.Text, iValue) Then pBox.Text = CStr(SettingsAccess.Settings(SettingControls()(pBox)))
    End Sub

    ''' <summary>The tolerances and distances take digits and one decimal separator.</summary>
    Private Sub TxtTolerance_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim sSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Dim bSeparator As Boolean = (CStr(e.KeyChar) = sSeparator) AndAlso Not CType(sender, TextBox).Text.Contains(sSeparator)
        e.Handled = Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse bSeparator)
    End Sub

    ''' <summary>
    ''' A value that is not a number goes back to the saved value. The two fuzzy boxes show the
    ''' same setting, so each passes its value to the other.
    ''' </summary>
    Private Sub TxtTolerance_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim pBox As TextBox = CType(sender, TextBox)
        Dim dValue As Double
        If Not Double.TryParse(pBox.Text, dValue) Then
            If pBox Is TxtFuzzy0 OrElse pBox Is TxtFuzzy1 Then
                pBox.Text = CStr(SettingsAccess.Settings.Fuzzy)
            Else
                pBox.Text = CStr(SettingsAccess.Settings(SettingControls()(pBox)))
            End If
        End If
        If pBox Is TxtFuzzy0 Then TxtFuzzy1.Text = TxtFuzzy0.Text
        If pBox Is TxtFuzzy1 Then TxtFuzzy0.Text = TxtFuzzy1.Text
    End Sub

    Private Sub CmbLayTolPl0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowLayerTolerance(CmbLayTolPl0.Text)
    End Sub

    Private Sub CmbLayTolPl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowLayerTolerance(CmbLayTolPl1.Text)
    End Sub

    ''' <summary>
    ''' Lists the chosen layer's editable attribute fields in the grid, each with its saved split,
    ''' pair and union rules.
    ''' </summary>
    Private Sub CmbLay_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        LstOptions.Visible = False
        LstFields.Visible = False
        PFlexGrid.Rows.Clear()
        LstFields.Items.Clear()
        Dim pLayer As IFeatureLayer = LayerUtilities.GetFeatureLayerByName(CmbLay.Text)
        If pLayer Is Nothing Then
            pTargetFClass = Nothing
            Exit Sub
        End If
        pTargetFClass = pLayer.FeatureClass
        Dim pRules As DataTable = ReadAttRules()
        For i As Integer = 0 To pTargetFClass.Fields.FieldCount - 1
            Dim pField As IField = pTargetFClass.Fields.Field(i)
            If pField.Type = esriFieldType.esriFieldTypeGeometry OrElse pField.Type = esriFieldType.esriFieldTypeOID OrElse Not pField.Editable Then Continue For
            LstFields.Items.Add(pField.Name)
            Dim sSplit As String = String.Empty, sPair As String = String.Empty, sUnion As String = String.Empty
            For Each pRule As DataRow In pRules.Rows
                If CStr(pRule("Layer")) = CmbLay.Text AndAlso CStr(pRule("Field")) = pField.Name Then
                    sSplit = pRule("Split").ToString()
                    sPair = pRule("Pair").ToString()
                    sUnion = pRule("Union").ToString()
                End If
            Next
            PFlexGrid.Rows.Add(pField.Name, sSplit, sPair, sUnion)
        Next
    End Sub

    ''' <summary>
    ''' A click in the split or union column offers the rule values in LstOptions, a click in the
    ''' pair column offers the layer's fields in LstFields, under the clicked cell.
    ''' </summary>
    Private Sub PFlexGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        LstOptions.Visible = False
        LstFields.Visible = False
        If e.RowIndex < 0 Then Exit Sub
        pTargetRow = e.RowIndex
        pTargetCol = e.ColumnIndex
        Dim pList As ListBox
        Select Case e.ColumnIndex
            Case 1
                ' the split modes the splitting routines tell apart
                LstOptions.Items.Clear()
                LstOptions.Items.AddRange(New Object() {StringTable.GetString(24500), StringTable.GetString(24511), StringTable.GetString(14094), StringTable.GetString(23880)})
                pList = LstOptions
            Case 3
                ' the union rules the merging routines tell apart
                LstOptions.Items.Clear()
                LstOptions.Items.AddRange(New Object() {StringTable.GetString(23823), StringTable.GetString(23834), StringTable.GetString(23843), StringTable.GetString(23858), StringTable.GetString(23873)})
                pList = LstOptions
            Case 2
                pList = LstFields
            Case Else
                Exit Sub
        End Select
        Dim pCell As Rectangle = PFlexGrid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, False)
        pList.Location = New System.Drawing.Point(PFlexGrid.Left + pCell.Left, PFlexGrid.Top + pCell.Bottom)
        pList.Visible = True
        pList.BringToFront()
    End Sub

    ''' <summary>Puts the picked rule value into the clicked cell.</summary>
    Private Sub LstOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If LstOptions.SelectedIndex < 0 Then Exit Sub
        PFlexGrid.Rows(pTargetRow).Cells(pTargetCol).Value = CStr(LstOptions.SelectedItem)
        LstOptions.Visible = False
    End Sub

    ''' <summary>Puts the picked field into the clicked pair cell.</summary>
    Private Sub LstFields_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If LstFields.SelectedIndex < 0 Then Exit Sub
        PFlexGrid.Rows(pTargetRow).Cells(pTargetCol).Value = CStr(LstFields.SelectedItem)
        LstFields.Visible = False
    End Sub

    ''' <summary>Saves the grid's rules for the chosen layer in place of the layer's old ones.</summary>
    Private Sub CmdSaveAtt_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If pTargetFClass Is Nothing Then Exit Sub
        PFlexGrid.EndEdit()
        Dim pRules As DataTable = ReadAttRules()
        For Each pRule As DataRow In pRules.Select()
            If CStr(pRule("Layer")) = CmbLay.Text Then pRule.Delete()
        Next
        For Each pRow As DataGridViewRow In PFlexGrid.Rows
            pRules.Rows.Add(CmbLay.Text, CellText(pRow, 0), CellText(pRow, 1), CellText(pRow, 2), CellText(pRow, 3))
        Next
        pRules.AcceptChanges()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(AttRulesFile))
        pRules.DataSet.WriteXml(AttRulesFile, XmlWriteMode.WriteSchema)
    End Sub

    Private Sub LabWeb_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenLink(LabWeb)
    End Sub

    Private Sub LabSupport_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenLink(LabSupport)
    End Sub

    Private Sub LabRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenLink(LabRegister)
    End Sub

    Private Sub LabPurchase_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenLink(LabPurchase)
    End Sub

    Private Sub LabETS_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenLink(LabETS)
    End Sub

    Private Sub LabETGT_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenLink(LabETGT)
    End Sub

End Class
End Namespace
