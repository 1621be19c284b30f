' Runs during setup and removal to register or unregister the assembly for COM and then launch an
' external registration tool for ArcGIS. Install and Uninstall follow the same order: COM
' registration first, then locate the ArcGIS install directory and version, choose the tool path,
' and start the tool with arguments naming the version prefix and this assembly's file.
Imports System.Configuration.Install
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports CogoTools

Namespace CytaRen
<RunInstaller(True)> Public Class Installer1
  Inherits System.Configuration.Install.Installer

  Private components As System.ComponentModel.IContainer

  Public Sub New()
    MyBase.New()

    'This call is required by the Component Designer.
    InitializeComponent()

  End Sub

  ' Override dispose to clean up component(s)
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If Not (disposing) Then
      ElseIf Not (components Is Nothing) Then
        components.Dispose()
      End If

      'All managed resources have been cleaned up
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub      ' Dispose( ByVal disposing As Boolean)

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    components = New System.ComponentModel.Container()
  End Sub    'InitializeComponent

  Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
    MyBase.Install(stateSaver)
    Dim rs As New System.Runtime.InteropServices.RegistrationServices
    Dim installDir As String
    ' SetCodeBase records the assembly's file location so COM can load it from where it was
    ' installed; this call also runs the classes' ComRegisterFunction methods.
    rs.RegisterAssembly(Me.GetType().Assembly, AssemblyRegistrationFlags.SetCodeBase)
    Dim regToolPath As String

    installDir = ArcObjectHelpers.GetArcGISInstallDir()
    ' Left keeps at most the first four characters of the version string; a shorter string is kept
    ' whole.
    Dim versionPrefix As String = Left(ArcObjectHelpers.GetArcGISVersion(), 4)

    ' When the install directory equals a fixed table string, a fixed tool path is used instead of
    ' one built under that directory.
    If installDir = StringTable.GetString(37538) Then
      regToolPath = StringTable.GetString(132859)
    Else
      regToolPath = installDir + StringTable.GetString(132970)
    End If

    Dim targetPath As String
    targetPath = Me.GetType().Assembly.Location
    Dim regArguments As String = StringTable.GetString(133007) + versionPrefix + StringTable.GetString(133036) + targetPath + StringTable.GetString(34988)
    ' The Using block only releases the Process object; Install returns without waiting for the
    ' tool to finish.
    Using regProcess As Process = Process.Start(regToolPath, regArguments)
    End Using
  End Sub    'Install


  Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
    MyBase.Uninstall(savedState)
    Dim rs As New System.Runtime.InteropServices.RegistrationServices
    Dim installDir As String
    rs.UnregisterAssembly(Me.GetType().Assembly)
    Dim regToolPath As String

    installDir = ArcObjectHelpers.GetArcGISInstallDir()

    Dim versionPrefix As String = Left(ArcObjectHelpers.GetArcGISVersion(), 4)

    If installDir = StringTable.GetString(37538) Then
      regToolPath = StringTable.GetString(132859)
    Else
      regToolPath = installDir + StringTable.GetString(132970)
    End If

    Dim targetPath As String
    targetPath = Me.GetType().Assembly.Location
    ' Differs from the Install arguments only in the second table string.
    Dim regArguments As String = StringTable.GetString(133007) + versionPrefix + StringTable.GetString(133047) + targetPath + StringTable.GetString(34988)
    Using regProcess As Process = Process.Start(regToolPath, regArguments)
    End Using

  End Sub     'Uninstall

End Class
End Namespace
