Namespace My

    ''' <summary>
    ''' The user settings of Settings.settings: the ROM folder and the grid's columns.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean

        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                    addedHandler = True
                End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ROMPath() As String
            Get
                Return CType(Me("ROMPath"), String)
            End Get
            Set(ByVal value As String)
                Me("ROMPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colGameIconVisible() As Boolean
            Get
                Return CType(Me("colGameIconVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colGameIconVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colGameTitleVisible() As Boolean
            Get
                Return CType(Me("colGameTitleVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colGameTitleVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colVersionVisible() As Boolean
            Get
                Return CType(Me("colVersionVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colVersionVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colSizeVisible() As Boolean
            Get
                Return CType(Me("colSizeVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colSizeVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property colGameCodeVisible() As Boolean
            Get
                Return CType(Me("colGameCodeVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colGameCodeVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property colFileNameVisible() As Boolean
            Get
                Return CType(Me("colFileNameVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colFileNameVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property colFolderVisible() As Boolean
            Get
                Return CType(Me("colFolderVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colFolderVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property colZipRarVisible() As Boolean
            Get
                Return CType(Me("colZipRarVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colZipRarVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property colFullPathVisible() As Boolean
            Get
                Return CType(Me("colFullPathVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colFullPathVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colSaveProfileVisible() As Boolean
            Get
                Return CType(Me("colSaveProfileVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colSaveProfileVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colRatingVisible() As Boolean
            Get
                Return CType(Me("colRatingVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colRatingVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property colCommentsVisible() As Boolean
            Get
                Return CType(Me("colCommentsVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("colCommentsVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0,1,2,3,4,5,6,7,8,9,10,11")> _
        Public Property columnOrder() As String
            Get
                Return CType(Me("columnOrder"), String)
            End Get
            Set(ByVal value As String)
                Me("columnOrder") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.DS_X_Manager.My.MySettings
            Get
                Return Global.DS_X_Manager.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
