Imports CytaRen

Namespace CogoTools
    ''' <summary>
    ''' The windows the tools share: each is opened by its tool and kept here while it is open.
    ''' </summary>
    Partial Friend Module AppContext

        ''' <summary>The attribute grid of the draw-with-attributes tools.</summary>
        Friend ToolHost As AttributeEditorForm2
        ''' <summary>The copy-attributes window.</summary>
        Friend ModuleHost As AttributeEditorForm
        ''' <summary>The split-polygon-by-area options window.</summary>
        Friend CurrentForm As ToleranceOptionsForm
        ''' <summary>The COGO traverse window.</summary>
        Friend ExtensionHost As CogoForm

        Private _commandForm As frmETGTCommand

        ''' <summary>
        ''' The settings panel that ETOpenSettingsDialog shows on its toolbar, created on first use.
        ''' </summary>
        Friend ReadOnly Property CommandForm() As frmETGTCommand
            Get
                If _commandForm Is Nothing Then _commandForm = New frmETGTCommand()
                Return _commandForm
            End Get
        End Property
    End Module
End Namespace
