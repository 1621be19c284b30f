Namespace ET_GeoTools110_B.GeoTools
    ''' <summary>
    ''' Names that the product's main assembly (not part of this build) gives the toolbars here: the
    ''' category and texts of the GR name combo, and the ProgIDs of its own commands. Those commands are
    ''' not in this build, so the host skips them.
    ''' </summary>
    Friend NotInheritable Class Installer
        Friend Const ET_GeoToolsCategory As String = "ET GeoTools"
        Friend Const ETGRNCb_ToolCaption As String = "GR Name"
        Friend Const ETGRNCb_ToolTip As String = "GR Name"
        Friend Const ETGRNCb_ToolName As String = "CytaRen_ETGRNameCombo"
        Friend Const RenveTia100_Dll_Guid As String = "{6a4485e9-d58f-49f2-aec8-19656934452f}"
        Friend Const RenveTia100_Dll_Name As String = "RenveTia100_Dll"
        Friend Const ZoomInCmd1_progID As String = "ET_GeoTools110_B.ZoomInCmd1"
        Friend Const ZoomOutCmd1_progID As String = "ET_GeoTools110_B.ZoomOutCmd1"
        Friend Const PanCmd1_progID As String = "ET_GeoTools110_B.PanCmd1"
        Friend Const FullExtentCmd1_progID As String = "ET_GeoTools110_B.FullExtentCmd1"
        Friend Const NewETGTExploreCmd_ProgID As String = "ET_GeoTools110_B.NewETGTExploreCmd"
        Friend Const NewETGTAddXYCmd_ProgID As String = "ET_GeoTools110_B.NewETGTAddXYCmd"
        Friend Const NewETGTAddAdjXYCmd_ProgID As String = "ET_GeoTools110_B.NewETGTAddAdjXYCmd"
        Friend Const NewETGTAddfXYCmd_ProgID As String = "ET_GeoTools110_B.NewETGTAddfXYCmd"
        Friend Const NewETGTAddLLXYCmd_ProgID As String = "ET_GeoTools110_B.NewETGTAddLLXYCmd"
        Friend Const NewETGTAddLLMCmd_ProgID As String = "ET_GeoTools110_B.NewETGTAddLLMCmd"
        Friend Const NewETGTQueryCmd_ProgID As String = "ET_GeoTools110_B.NewETGTQueryCmd"
        Friend Const CreateDeviceLabelCmd_ProgID As String = "ET_GeoTools110_B.CreateDeviceLabelCmd"
        Friend Const AdvancedCADDToolsCmd1_1_0 As String = "ET_GeoTools110_B.AdvancedCADDToolsCmd1_1_0"
        Friend Const CadxNodeCommand_ProgID As String = "ET_GeoTools110_B.CadxNodeCommand"
        Friend Const CadxLineCommand_ProgID As String = "ET_GeoTools110_B.CadxLineCommand"

        Private Sub New()
        End Sub
    End Class
End Namespace
