Namespace My

    ''' <summary>
    ''' The user settings of Settings.settings: the recent files list, the start-mode picker,
    ''' the last project and whether to load it, the see-through toolbox and the advanced mode;
    ''' the network: this station's address (empty: the host name's), the address the session
    ''' and media server announcements go to, and where NatNet frames arrive.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.SettingsSerializeAs(Global.System.Configuration.SettingsSerializeAs.Xml)>
        Public Property LastLoadedFiles() As Global.System.Collections.ArrayList
            Get
                Return CType(Me("LastLoadedFiles"), Global.System.Collections.ArrayList)
            End Get
            Set(ByVal value As Global.System.Collections.ArrayList)
                Me("LastLoadedFiles") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property ShowStartupModeSelection() As Boolean
            Get
                Return CType(Me("ShowStartupModeSelection"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowStartupModeSelection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LoadLastPath() As String
            Get
                Return CType(Me("LoadLastPath"), String)
            End Get
            Set(ByVal value As String)
                Me("LoadLastPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LoadLastSetting() As Boolean
            Get
                Return CType(Me("LoadLastSetting"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LoadLastSetting") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property SemiTransparentMode() As Boolean
            Get
                Return CType(Me("SemiTransparentMode"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SemiTransparentMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property AdvancedMode() As Boolean
            Get
                Return CType(Me("AdvancedMode"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AdvancedMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property LocalIp() As String
            Get
                Return CType(Me("LocalIp"), String)
            End Get
            Set(ByVal value As String)
                Me("LocalIp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("255.255.255.255")>
        Public Property BroadcastIp() As String
            Get
                Return CType(Me("BroadcastIp"), String)
            End Get
            Set(ByVal value As String)
                Me("BroadcastIp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("239.255.42.99")>
        Public Property NatNetMulticastIp() As String
            Get
                Return CType(Me("NatNetMulticastIp"), String)
            End Get
            Set(ByVal value As String)
                Me("NatNetMulticastIp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1511")>
        Public Property NatNetPort() As Integer
            Get
                Return CType(Me("NatNetPort"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("NatNetPort") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.TorlaBex.My.MySettings
            Get
                Return Global.TorlaBex.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
