Namespace ETGeoWorkDll110
    ''' <summary>
    ''' Menu ids of the ET GeoWork library (not part of this build), which the clean-overlaps tool
    ''' and command take as their command names.
    ''' </summary>
    Friend Module ETGeoWorkDll

        Friend Const g_CONST_MenuID00050 As String = "ETGeoWorkDll110.MenuID00050"
        Friend Const g_CONST_MenuID00051 As String = "ETGeoWorkDll110.MenuID00051"

    End Module
End Namespace
