Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Namespace CogoTools
    ''' <summary>
    ''' The control host behind AppContext.AppSession. The two hosted combos give ArcMap the handles of
    ''' ETG_cbGRName and cob; the graphics tools read their layer, field and value choices from the
    ''' other boxes.
    ''' </summary>
    Friend Class AppSessionPanel
        Inherits UserControl

        Friend G_MXDocument As IMxDocument
        Friend G_AppFWDocument As IApplication
        Friend m_Application As IApplication
        Friend txtDocument As IMxDocument

        Friend WithEvents ETG_cbGRName As ComboBox
        Friend WithEvents cob As ComboBox
        Friend WithEvents cboLayerSource As ComboBox
        Friend WithEvents cboIDSource As ComboBox
        Friend WithEvents LayerSelector As ComboBox
        Friend WithEvents FieldSelector As ComboBox
        Friend WithEvents cmb_to As ComboBox
        Friend WithEvents cmb_without As ComboBox
        Friend WithEvents cbo_FLayer As ComboBox
        Friend WithEvents cmb_Selected_Layer As ComboBox
        Friend WithEvents cboLayer As ComboBox
        Friend WithEvents cboLayerET As ComboBox
        Friend WithEvents ET_ListeLayers As ComboBox
        Friend WithEvents ET_ListeTypeField As ComboBox
        Friend WithEvents Cmb_VertexFieldID As ComboBox
        Friend WithEvents txtLayerName As TextBox
        Friend WithEvents txtTargetArea As TextBox
        Friend WithEvents txtGeoTable As TextBox
        Friend WithEvents txtField As TextBox
        Friend WithEvents txtDiscriminator As TextBox
        Friend WithEvents textLayer As TextBox
        Friend WithEvents textDistance As TextBox
        Friend WithEvents Txt_LayerName As TextBox

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
            Me.ETG_cbGRName = New ComboBox()
            Me.cob = New ComboBox()
            Me.cboLayerSource = New ComboBox()
            Me.cboIDSource = New ComboBox()
            Me.LayerSelector = New ComboBox()
            Me.FieldSelector = New ComboBox()
            Me.cmb_to = New ComboBox()
            Me.cmb_without = New ComboBox()
            Me.cbo_FLayer = New ComboBox()
            Me.cmb_Selected_Layer = New ComboBox()
            Me.cboLayer = New ComboBox()
            Me.cboLayerET = New ComboBox()
            Me.ET_ListeLayers = New ComboBox()
            Me.ET_ListeTypeField = New ComboBox()
            Me.Cmb_VertexFieldID = New ComboBox()
            Me.txtLayerName = New TextBox()
            Me.txtTargetArea = New TextBox()
            Me.txtGeoTable = New TextBox()
            Me.txtField = New TextBox()
            Me.txtDiscriminator = New TextBox()
            Me.textLayer = New TextBox()
            Me.textDistance = New TextBox()
            Me.Txt_LayerName = New TextBox()
            Me.SuspendLayout()
            Dim boxes As Control() = {ETG_cbGRName, cob, cboLayerSource, cboIDSource, LayerSelector, FieldSelector, cmb_to, _
                cmb_without, cbo_FLayer, cmb_Selected_Layer, cboLayer, cboLayerET, ET_ListeLayers, ET_ListeTypeField, _
                Cmb_VertexFieldID, txtLayerName, txtTargetArea, txtGeoTable, txtField, txtDiscriminator, textLayer, _
                textDistance, Txt_LayerName}
            For i As Integer = 0 To boxes.Length - 1
                boxes(i).Location = New Point(3, 3 + 27 * i)
                boxes(i).Size = New Size(160, 21)
            Next
            Me.Controls.AddRange(boxes)
            Me.Name = "AppSessionPanel"
            Me.Size = New Size(166, 6 + 27 * boxes.Length)
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace
