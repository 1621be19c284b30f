Imports ESRI.ArcGIS.Geometry

Namespace CogoTools
Partial Friend Class AttributeEditorForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>Lists the focus map's feature layers as sources and targets.</summary>
    Private Sub AttributeEditorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both combos receive the same layer names in the same order, so either one can pick any
        ' layer, including the same layer for both.
        For Each pLayer As ESRI.ArcGIS.Carto.IFeatureLayer In LayerUtilities.FocusMapFeatureLayers()
            _cmbSource.Items.Add(pLayer.Name)
            _cmbTarget.Items.Add(pLayer.Name)
        Next
    End Sub

    ''' <summary>
    ''' Refills the grid when a layer is chosen: one row per editable field of the target layer,
    ''' with the source layer's field of the same name (empty when it has none), the target field,
    ''' the tick and the value.
    ''' </summary>
    Private Sub LayerCombo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmbSource.TextChanged, _cmbTarget.TextChanged
        ' The grid is cleared first so that a change to either combo never leaves rows from an
        ' earlier pair. If the target name does not resolve to a layer, the grid stays empty.
        _pFlexGridAtt.Rows.Clear()
        Dim pTarget As ESRI.ArcGIS.Carto.IFeatureLayer = LayerUtilities.GetFeatureLayerByName(_cmbTarget.Text)
        If pTarget Is Nothing Then Exit Sub
        ' The source may be Nothing when no name is chosen or the name is not found. In that case
        ' every row's source column is an empty string.
        Dim pSource As ESRI.ArcGIS.Carto.IFeatureLayer = LayerUtilities.GetFeatureLayerByName(_cmbSource.Text)
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields = pTarget.FeatureClass.Fields
        For i As Integer = 0 To pFields.FieldCount - 1
            Dim pField As ESRI.ArcGIS.Geodatabase.IField = pFields.Field(i)
            ' Geometry and object-ID fields are skipped, as are fields the target reports as not
            ' editable. Only writable attribute fields get a row.
            If pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then Continue For
            If pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then Continue For
            If Not pField.Editable Then Continue For
            Dim sSource As String = ""
            ' Fields are matched by name only, and their types are not compared. FindField returns
            ' -1 when the name is absent, which leaves the source cell blank.
            If pSource IsNot Nothing AndAlso pSource.FeatureClass.FindField(pField.Name) >= 0 Then sSource = pField.Name
            ' The row's four columns are the source field name, the target field name, an unticked
            ' box and an empty value.
            _pFlexGridAtt.Rows.Add(sSource, pField.Name, False, "")
        Next
    End Sub

    ''' <summary>
    ''' These setters only store what the caller hands in: the document, the display and the click
    ''' point go into the m_p fields below.
    ''' </summary>
    Public WriteOnly Property ActiveDocument() As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Set(ByVal Value As ESRI.ArcGIS.ArcMapUI.IMxDocument)
            m_pMxDocument = Value
        End Set
    End Property
    Public WriteOnly Property Display() As ESRI.ArcGIS.Display.IAppDisplay
        Set(ByVal Value As ESRI.ArcGIS.Display.IAppDisplay)
            m_pAppDisplay = Value
        End Set
    End Property

    Public WriteOnly Property ClickPoint() As ESRI.ArcGIS.Geometry.IPoint
        Set(ByVal Value As ESRI.ArcGIS.Geometry.IPoint)
            m_pClickPoint = Value
        End Set
    End Property

    Private m_pAppDisplay As ESRI.ArcGIS.Display.IAppDisplay
    Private m_pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument
    Private m_pClickPoint As ESRI.ArcGIS.Geometry.IPoint
    Private m_lValue1, m_lValue2, m_lValue3, m_lValue4 As Long
    Private m_iIndex1, m_iIndex2 As Integer
    Private m_pActiveView As ESRI.ArcGIS.Carto.IActiveView
    Private m_oValue1 As Object
    Private m_oValue2 As Object
    Private m_bFlag1 As Boolean
    Private m_lValue5 As Long
    Private m_pSegment As ISegment
    Private m_dValue As Double
    Private m_bFlag2 As Boolean
    Private m_bFlag3 As Boolean
    Private m_iValue1 As Integer
    Private m_iValue2 As Integer
    Private m_pPolyline As IPolyline
    Private m_bFlag4 As Boolean = True

    ''' <summary>
    ''' Each character's code plus one is written as digits and padded to exactly five characters. A
    ''' prefix letter a, c, f or j marks a 1-, 2-, 3- or 4-digit number, and digits from Rnd fill
    ''' the rest. Example: "A" is 65, plus one gives 66, which has two digits, so the block is "c66"
    ''' plus two random digits, such as "c6637". The output is five times the input length, and its
    ''' padding may differ between calls.
    ''' </summary>
    Public Function EncryptTextA(ByVal Text As String) As String
        Dim strFinal As String = String.Empty
        Dim lAscii As Integer = 1
        Dim i As Integer
        Dim tempDegit As String

        For i = 1 To Len(Text)
            tempDegit = CStr(Asc(Mid$(Text, i, 1)) + lAscii)
            Select Case Len(tempDegit)
                Case 1
                    tempDegit = "a" + tempDegit + CStr(Int((10 * Rnd()) + 0)) + CStr(Int((10 * Rnd()) + 0)) + CStr(Int((10 * Rnd()) + 0))
                Case 2
                    tempDegit = "c" + tempDegit + CStr(Int((10 * Rnd()) + 0)) + CStr(Int((10 * Rnd()) + 0))
                Case 3
                    tempDegit = "f" + tempDegit + CStr(Int((10 * Rnd()) + 0))
                Case 4
                    tempDegit = "j" + tempDegit
            End Select
            strFinal += tempDegit

        Next
        Return strFinal
    End Function

    ''' <summary>
    ''' The text is read in five-character blocks. The prefix letter tells how many digits follow;
    ''' that number minus one is turned back into a character, and the padding is ignored. Example:
    ''' "c6637" takes "66", which gives 65, or "A". A block with any other first letter appends the
    ''' previous block's character again, or nothing if it is the first block.
    ''' </summary>
    Public Function DecryptTextA(ByVal Text As String) As String
        Dim tempDegit As String = String.Empty
        Dim tempStr As String
        Dim i As Integer
        Dim strFinal As String = String.Empty
        Dim lAscii As Integer = 1

        For i = 1 To Len(Text) Step 5
            tempStr = Mid(Text, i, 5)
            Select Case tempStr.Substring(0, 1)
                Case "a"
                    tempDegit = Mid$(tempStr, 2, 1)
                    tempDegit = CStr(Chr(CInt(tempDegit) - lAscii))
                Case "c"
                    tempDegit = Mid(tempStr, 2, 2)
                    tempDegit = CStr(Chr(CInt(tempDegit) - lAscii))
                Case "f"
                    tempDegit = Mid(tempStr, 2, 3)
                    tempDegit = CStr(Chr(CInt(tempDegit) - lAscii))
                Case "j"
                    tempDegit = Mid(tempStr, 2, 4)
                    tempDegit = CStr(Chr(CInt(tempDegit) - lAscii))
            End Select
            strFinal += tempDegit
        Next
        Return strFinal
    End Function

End Class
End Namespace
