' Declares a private binding to the user32 desktop-window lookup function.
Imports VB = Microsoft.VisualBasic
Namespace CogoTools
Module NativeMethods
      Private Declare Function GetDesktopWindow Lib "user32.dll" () As Integer
End Module
End Namespace
