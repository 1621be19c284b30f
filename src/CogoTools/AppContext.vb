Imports ESRI.ArcGIS.ArcMapUI

Namespace CogoTools
    ''' <summary>
    ''' State the commands share: the ArcMap application their OnCreate hands in, the help file, the
    ''' windows the tools share, and the Win32 calls that place the prompt windows.
    ''' </summary>
    Partial Friend Module AppContext

        Friend MxApplication As IMxApplication
        ''' <summary>The hook as the few tools that keep it under this name store it.</summary>
        Friend HookApplication As IMxApplication

        ''' <summary>The compiled help file, beside the plug-in's assembly.</summary>
        Friend ReadOnly HelpFilePath As String = IO.Path.ChangeExtension(GetType(AppContext).Assembly.Location, ".chm")

        ''' <summary>Index of the owner window in SetWindowLong.</summary>
        Friend Const GWL_HWNDPARENT As Integer = -8

        ''' <summary>A window's screen rectangle, as GetWindowRect fills it.</summary>
        Friend Structure RECT
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        ''' <summary>One corner of a polygon as the chamfer and fillet tools walk it.</summary>
        Friend Structure etAngle
            Public Angle As Double
            Public dist As Double
            Public dir As Double
            Public acum As Double
            Public Channel As Integer
        End Structure

        ''' <summary>How a field's value is carried when features are split, joined or merged.</summary>
        Friend Structure attRulesX
            Public pair As String
            Public split As String
            Public union As String
        End Structure

        Private Declare Function SetWindowLongUser32 Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        Private Declare Function GetWindowRectUser32 Lib "user32" Alias "GetWindowRect" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer

        Private ReadOnly OnWindows As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT

        ''' <summary>
        ''' Sets a window attribute; the prompts use it with GWL_HWNDPARENT to make the ArcMap window their
        ''' owner. Where there is no user32 the windows keep no owner and 0 is returned.
        ''' </summary>
        Friend Function SetWindowLong(ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Long
            If OnWindows Then Return SetWindowLongUser32(hWnd, nIndex, dwNewLong)
            Dim owned As Form = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
            Dim owner As Form = TryCast(Control.FromHandle(New IntPtr(dwNewLong)), Form)
            If nIndex = GWL_HWNDPARENT AndAlso owned IsNot Nothing AndAlso owner IsNot Nothing Then owned.Owner = owner
            Return 0
        End Function

        ''' <summary>
        ''' The window's rectangle in screen pixels; non-zero on success.
        ''' </summary>
        Friend Function GetWindowRect(ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer
            If OnWindows Then Return GetWindowRectUser32(hWnd, lpRect)
            Dim window As Control = Control.FromHandle(New IntPtr(hWnd))
            If window Is Nothing Then Return 0
            Dim bounds As Rectangle = window.RectangleToScreen(window.ClientRectangle)
            lpRect.Left = bounds.Left
            lpRect.Top = bounds.Top
            lpRect.Right = bounds.Right
            lpRect.Bottom = bounds.Bottom
            Return 1
        End Function

        ''' <summary>
        ''' Opens the help file at a topic page.
        ''' </summary>
        Friend Sub ET_ShowHelp(ByVal topicId As Integer, ByVal topic As String)
            Help.ShowHelp(Nothing, HelpFilePath, HelpNavigator.Topic, topic)
        End Sub

        Private _appSession As AppSessionPanel

        ''' <summary>
        ''' The panel whose boxes the hosted combos and the graphics tools share, created on first use.
        ''' </summary>
        Friend ReadOnly Property AppSession() As AppSessionPanel
            Get
                If _appSession Is Nothing Then _appSession = New AppSessionPanel()
                Return _appSession
            End Get
        End Property
    End Module
End Namespace
