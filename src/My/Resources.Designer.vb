Namespace My.Resources

    '''<summary>
    '''  The strongly-typed reader of My/Resources.resx. Its str entries are hidden strings, shipped empty.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("My.Resources.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property str11171() As String
            Get
                Return ResourceManager.GetString("str11171", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str16727() As String
            Get
                Return ResourceManager.GetString("str16727", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str17533() As String
            Get
                Return ResourceManager.GetString("str17533", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str21065() As String
            Get
                Return ResourceManager.GetString("str21065", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str21978() As String
            Get
                Return ResourceManager.GetString("str21978", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22410() As String
            Get
                Return ResourceManager.GetString("str22410", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22578() As String
            Get
                Return ResourceManager.GetString("str22578", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22693() As String
            Get
                Return ResourceManager.GetString("str22693", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22716() As String
            Get
                Return ResourceManager.GetString("str22716", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22755() As String
            Get
                Return ResourceManager.GetString("str22755", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22768() As String
            Get
                Return ResourceManager.GetString("str22768", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22813() As String
            Get
                Return ResourceManager.GetString("str22813", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22912() As String
            Get
                Return ResourceManager.GetString("str22912", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str22935() As String
            Get
                Return ResourceManager.GetString("str22935", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23091() As String
            Get
                Return ResourceManager.GetString("str23091", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23120() As String
            Get
                Return ResourceManager.GetString("str23120", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23143() As String
            Get
                Return ResourceManager.GetString("str23143", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23184() As String
            Get
                Return ResourceManager.GetString("str23184", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23201() As String
            Get
                Return ResourceManager.GetString("str23201", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23248() As String
            Get
                Return ResourceManager.GetString("str23248", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23289() As String
            Get
                Return ResourceManager.GetString("str23289", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23382() As String
            Get
                Return ResourceManager.GetString("str23382", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23463() As String
            Get
                Return ResourceManager.GetString("str23463", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23504() As String
            Get
                Return ResourceManager.GetString("str23504", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23539() As String
            Get
                Return ResourceManager.GetString("str23539", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23572() As String
            Get
                Return ResourceManager.GetString("str23572", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23582() As String
            Get
                Return ResourceManager.GetString("str23582", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23631() As String
            Get
                Return ResourceManager.GetString("str23631", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23674() As String
            Get
                Return ResourceManager.GetString("str23674", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23760() As String
            Get
                Return ResourceManager.GetString("str23760", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23823() As String
            Get
                Return ResourceManager.GetString("str23823", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23834() As String
            Get
                Return ResourceManager.GetString("str23834", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23843() As String
            Get
                Return ResourceManager.GetString("str23843", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23858() As String
            Get
                Return ResourceManager.GetString("str23858", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23873() As String
            Get
                Return ResourceManager.GetString("str23873", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23880() As String
            Get
                Return ResourceManager.GetString("str23880", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23907() As String
            Get
                Return ResourceManager.GetString("str23907", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23952() As String
            Get
                Return ResourceManager.GetString("str23952", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23961() As String
            Get
                Return ResourceManager.GetString("str23961", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str23994() As String
            Get
                Return ResourceManager.GetString("str23994", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str24033() As String
            Get
                Return ResourceManager.GetString("str24033", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str24078() As String
            Get
                Return ResourceManager.GetString("str24078", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str24232() As String
            Get
                Return ResourceManager.GetString("str24232", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property str24267() As String
            Get
                Return ResourceManager.GetString("str24267", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
