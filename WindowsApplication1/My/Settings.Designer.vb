Namespace My

    ''' <summary>
    ''' The program's own settings, each user-scoped and saved with My.Settings.Save().
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Private Shared addedHandler As Boolean
        Private Shared addedHandlerLockObject As New Object

        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' Assigns each setting its own value before saving: Mono saves a setting that this run never
        ''' assigned as an empty value, which would lose its default.
        ''' </summary>
        Public Overrides Sub Save()
            For Each setting As Global.System.Configuration.SettingsProperty In Properties
                Me(setting.Name) = Me(setting.Name)
            Next
            MyBase.Save()
        End Sub

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property license() As String
            Get
                Return CType(Me("license"), String)
            End Get
            Set(ByVal value As String)
                Me("license") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Playlist() As String
            Get
                Return CType(Me("Playlist"), String)
            End Get
            Set(ByVal value As String)
                Me("Playlist") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property msgList() As String
            Get
                Return CType(Me("msgList"), String)
            End Get
            Set(ByVal value As String)
                Me("msgList") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("C:\NBXOHM\")> _
        Public Property messageStore() As String
            Get
                Return CType(Me("messageStore"), String)
            End Get
            Set(ByVal value As String)
                Me("messageStore") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property password() As String
            Get
                Return CType(Me("password"), String)
            End Get
            Set(ByVal value As String)
                Me("password") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property extension() As String
            Get
                Return CType(Me("extension"), String)
            End Get
            Set(ByVal value As String)
                Me("extension") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property nbxIp() As String
            Get
                Return CType(Me("nbxIp"), String)
            End Get
            Set(ByVal value As String)
                Me("nbxIp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property marketingSettings() As String
            Get
                Return CType(Me("marketingSettings"), String)
            End Get
            Set(ByVal value As String)
                Me("marketingSettings") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("30")> _
        Public Property messageInterval() As Integer
            Get
                Return CType(Me("messageInterval"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("messageInterval") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("50")> _
        Public Property messageVolume() As Integer
            Get
                Return CType(Me("messageVolume"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("messageVolume") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("50")> _
        Public Property musicVolume() As Integer
            Get
                Return CType(Me("musicVolume"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("musicVolume") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property musicShuffle() As Boolean
            Get
                Return CType(Me("musicShuffle"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("musicShuffle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property messageShuffle() As Boolean
            Get
                Return CType(Me("messageShuffle"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("messageShuffle") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.WindowsApplication1.My.MySettings
            Get
                Return Global.WindowsApplication1.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
