' Holds two fixed 21-entry string tables built from StringTable lookups, and two integer tables
' that Initialize fills from the values Licensing.LicenceServer returns for those strings. Until
' Initialize succeeds, the integer tables hold zeros.
Namespace CogoTools
    Module StringTables

        Friend DefaultText As String = StringTable.GetString(70116)
        ''' <summary>
        ''' VB array bounds are upper indexes, so IntTableA holds 21 values, matching StringTableA's
        ''' 21 entries, and IntTableB holds 11.
        ''' </summary>
        Friend IntTableA(20) As Integer
        Friend IntTableB(10) As Integer
        Friend StringTableA As String() = New String() {StringTable.GetString(70151), StringTable.GetString(70154), StringTable.GetString(70157), StringTable.GetString(70154), StringTable.GetString(34317), StringTable.GetString(34314), StringTable.GetString(70160), StringTable.GetString(70151), StringTable.GetString(70163), StringTable.GetString(70166), StringTable.GetString(70151), StringTable.GetString(34938), StringTable.GetString(70151), StringTable.GetString(70169), StringTable.GetString(70154), StringTable.GetString(70172), StringTable.GetString(70151), StringTable.GetString(34314), StringTable.GetString(34938), StringTable.GetString(70175), StringTable.GetString(70172)}
        Friend StringTableB As String() = New String() {StringTable.GetString(70166), StringTable.GetString(70160), StringTable.GetString(70178), StringTable.GetString(70181), StringTable.GetString(70184), StringTable.GetString(70154), StringTable.GetString(70187), StringTable.GetString(70157), StringTable.GetString(70175), StringTable.GetString(70190), StringTable.GetString(70193), StringTable.GetString(70160), StringTable.GetString(70184), StringTable.GetString(70196), StringTable.GetString(70199), StringTable.GetString(70151), StringTable.GetString(70202), StringTable.GetString(70169), StringTable.GetString(70205), StringTable.GetString(70175), StringTable.GetString(70208)}

        ''' <summary>
        ''' Fills IntTableA and IntTableB with the check values the licence grants for the two string
        ''' tables. A refused licence leaves both tables as they are.
        ''' </summary>
        Friend Sub Initialize()
            Dim granted As Integer() = Licensing.LicenceServer.RequestCheckValues(StringTableA, StringTableB)
            If granted Is Nothing Then Exit Sub
            ' The 32 slots are filled in order: values 0 to 20 go to IntTableA and 21 to 31 go to
            ' IntTableB. With 25 values, IntTableB(4) to IntTableB(10) keep their old contents,
            ' and values beyond 32 are ignored.
            For i As Integer = 0 To Math.Min(granted.Length, IntTableA.Length + IntTableB.Length) - 1
                If i < IntTableA.Length Then
                    IntTableA(i) = granted(i)
                Else
                    IntTableB(i - IntTableA.Length) = granted(i)
                End If
            Next
        End Sub

    End Module
End Namespace
