Namespace CogoTools
    ''' <summary>
    ''' The computer the plug-in runs on (file system, ...), as My.Computer gives it.
    ''' </summary>
    Friend Module MyHost

        Private ReadOnly m_computer As New Global.Microsoft.VisualBasic.Devices.Computer

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return m_computer
            End Get
        End Property

    End Module
End Namespace
