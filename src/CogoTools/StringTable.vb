Namespace CogoTools
Friend Class StringTable
    Friend Shared ReadOnly _resourceBytes As Byte()

    ''' <summary>
    ''' Runs once per type, so the whole resource is read into memory only on first use.
    ''' </summary>
    Shared Sub New()

        If _resourceBytes Is Nothing Then
            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            ' The resource name is the assembly's simple name repeated twice.
            Using stream As IO.Stream = assem.GetManifestResourceStream(assem.GetName.Name + assem.GetName.Name)
                _resourceBytes = ResourceReader.ReadStreamToEnd(stream)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' String number id of the hidden table. The table's resource is not shipped with this build and
    ''' no reader of it is written, so every entry is empty.
    ''' </summary>
    Friend Shared Function GetString(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Class
End Namespace
