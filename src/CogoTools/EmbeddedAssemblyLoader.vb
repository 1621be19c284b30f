' Loads an assembly stored as a manifest resource of the running assembly, once per application
' domain, and keeps it in a shared field.
Namespace CogoTools
Friend Class EmbeddedAssemblyLoader
    Private Shared ReadOnly _assembly As System.Reflection.Assembly

    Shared Sub New()
        If _assembly Is Nothing Then
            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            Dim serName As String = assem.GetName.Name
            Dim n As String
            For Each n In assem.GetManifestResourceNames()
                ' Only the resource named exactly as this assembly's simple name is loaded; when
                ' there is none, the field stays Nothing.
                If serName = n Then
                    Using stream As IO.Stream = assem.GetManifestResourceStream(serName)
                        Dim assemblyBytes As Byte() = ResourceReader.ReadStreamToEnd(stream)
                        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.Load(assemblyBytes)
                        _assembly = asm
                        Return
                    End Using
                End If
            Next
        End If
    End Sub
End Class
End Namespace
