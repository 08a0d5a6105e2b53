Namespace My

    ''' <summary>
    ''' The user's settings (My Project/Settings.settings): the instrument's inputs 1-13, kept between runs.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()> _
        Public Property Disto3DInputs() As Global.System.Collections.Specialized.StringCollection
            Get
                Return CType(Me("Disto3DInputs"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set(ByVal value As Global.System.Collections.Specialized.StringCollection)
                Me("Disto3DInputs") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.PandorasBoxAlrinor3DDisto.My.MySettings
            Get
                Return Global.PandorasBoxAlrinor3DDisto.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
