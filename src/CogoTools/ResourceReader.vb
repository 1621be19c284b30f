Namespace CogoTools
''' <summary>
''' Both embedded-resource loaders read their streams through ReadStreamToEnd here.
''' </summary>
Friend Class ResourceReader
End Class
End Namespace
