' Part of the stand-in for ArcObjects (ESRI.ArcGIS.SystemUI): a plain stand-in for the ArcMap host,
' written for this project. It is not ESRI's code.
Option Strict Off

Namespace ESRI.ArcGIS.SystemUI

    Public Enum esriCmdBarType
        esriCmdBarTypeToolbar = 0
        esriCmdBarTypeMenu = 1
        esriCmdBarTypeShortcutMenu = 2
    End Enum

    ''' <summary>Told by a tool control when its work is complete.</summary>
    Public Interface ICompletionNotify
        Sub SetComplete()
    End Interface

    ''' <summary>A command that shows a window of its own on a toolbar.</summary>
    Public Interface IToolControl
        ReadOnly Property hWnd As Integer
        Function OnDrop(barType As esriCmdBarType) As Boolean
        Sub OnFocus(complete As ICompletionNotify)
    End Interface

End Namespace
