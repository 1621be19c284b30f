' Converts a map point to a screen position for a box of a given size anchored at that point,
' flipping the box to the other side of the point when it would leave the primary screen.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports CogoTools

Namespace CytaRen
Public Class SelsaLioAtClick

        Private m_application As IMxApplication
        Private viewHwnd As Integer
        ''' <summary>
        ''' FromMapPoint gives coordinates relative to the view window, so the window's left and top
        ''' are added to get screen coordinates. For example, on a 1920-pixel-wide screen with width
        ''' 300, x 1700 exceeds 1620 and becomes 1400, while x 500 stays 500.
        ''' </summary>
        Friend Function TryGetScreenPosition(ByVal pPoint As ESRI.ArcGIS.Geometry.IPoint, ByRef locX As Integer, ByRef locY As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
            Dim ReturnValue As Integer
            Dim screenXLoc1 As Integer = 0, screenXLoc2 As Integer, screenYLoc As Integer = 0, screenYLoc2 As Integer
            Dim displayTransformation As IDisplayTransformation
            Dim screenDisplay As IScreenDisplay
            Dim pScreenRect As AppContext.RECT

            Try
                screenDisplay = AppContext.MxApplication.Display
                displayTransformation = screenDisplay.DisplayTransformation
                viewHwnd = screenDisplay.hWnd
                ReturnValue = AppContext.GetWindowRect(viewHwnd, pScreenRect)
                displayTransformation.FromMapPoint(pPoint, screenXLoc1, screenYLoc)
                screenXLoc1 = screenXLoc1 + pScreenRect.Left
                screenYLoc = screenYLoc + pScreenRect.Top
                screenXLoc2 = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - width
                screenYLoc2 = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - height
                locX = CInt(IIf(screenXLoc2 < screenXLoc1, screenXLoc1 - width, screenXLoc1))
                locY = CInt(IIf(screenYLoc2 < screenYLoc, screenYLoc - height, screenYLoc))
                Return True
            Catch ex As Exception
                MsgBox(Err.Description)
                Return False

            End Try

        End Function

End Class

End Namespace
