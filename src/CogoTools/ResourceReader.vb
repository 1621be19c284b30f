Namespace CogoTools
''' <summary>
''' Both embedded-resource loaders read their streams through ReadStreamToEnd here.
''' </summary>
Friend Class ResourceReader

    ''' <summary>
    ''' All bytes from the stream's position to its end; no bytes for a missing stream.
    ''' </summary>
    Friend Shared Function ReadStreamToEnd(ByVal stream As IO.Stream) As Byte()
        If stream Is Nothing Then Return New Byte() {}
        Using buffer As New IO.MemoryStream()
            stream.CopyTo(buffer)
            Return buffer.ToArray()
        End Using
    End Function
End Class
End Namespace
