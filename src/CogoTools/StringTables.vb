Namespace CogoTools
    Module StringTables

        Friend DefaultText As String = StringTable.avy(70116)
        ''' <summary>
        ''' VB array bounds are upper indices, so this holds 21 zeros and IntTableB holds 11. That
        ''' matches the 21 entries in each string table below.
        ''' </summary>
        Friend IntTableA(20) As Integer
        Friend IntTableB(10) As Integer
        ''' <summary>
        ''' Several positions use the same table index, so those entries hold the same string.
        ''' </summary>
        Friend StringTableA As String() = New String() {StringTable.avy(70151), StringTable.avy(70154), StringTable.avy(70157), StringTable.avy(70154), StringTable.avy(34317), StringTable.avy(34314), StringTable.avy(70160), StringTable.avy(70151), StringTable.avy(70163), StringTable.avy(70166), StringTable.avy(70151), StringTable.avy(34938), StringTable.avy(70151), StringTable.avy(70169), StringTable.avy(70154), StringTable.avy(70172), StringTable.avy(70151), StringTable.avy(34314), StringTable.avy(34938), StringTable.avy(70175), StringTable.avy(70172)}
        Friend StringTableB As String() = New String() {StringTable.avy(70166), StringTable.avy(70160), StringTable.avy(70178), StringTable.avy(70181), StringTable.avy(70184), StringTable.avy(70154), StringTable.avy(70187), StringTable.avy(70157), StringTable.avy(70175), StringTable.avy(70190), StringTable.avy(70193), StringTable.avy(70160), StringTable.avy(70184), StringTable.avy(70196), StringTable.avy(70199), StringTable.avy(70151), StringTable.avy(70202), StringTable.avy(70169), StringTable.avy(70205), StringTable.avy(70175), StringTable.avy(70208)}

    End Module
End Namespace
