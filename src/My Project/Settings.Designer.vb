' The project's settings (My.Settings), in the form the settings designer gives them.

Namespace My

    ''' <summary>
    ''' Application settings. GlobalTranslationsConnectionString2 is the design-time connection of
    ''' the translation-memory table adapter; GdbSqlite gives the adapter its own connection to the
    ''' database file chosen in the options before it runs a query.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),
         Global.System.Configuration.DefaultSettingValueAttribute("data source=GlobalTranslations.sqlite")>
        Public ReadOnly Property GlobalTranslationsConnectionString2() As String
            Get
                Return CType(Me("GlobalTranslationsConnectionString2"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.MultiLang.My.MySettings
            Get
                Return Global.MultiLang.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
