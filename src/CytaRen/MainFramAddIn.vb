Namespace CytaRen
    ''' <summary>
    ''' The help command of the MainFramAddIn add-in (not part of this build), which ETGRMenu lists as
    ''' "GUID.Name"; the host skips it.
    ''' </summary>
    Friend Module MainFramAddInIds
        Friend Const ClsHelpCmd_Guid As String = "{0f1c8f6e-5d3a-4b8e-9c21-7a54e2b9d013}"
        Friend Const ClsHelpCmd_Name As String = "ClsHelpCmd"
    End Module
End Namespace
