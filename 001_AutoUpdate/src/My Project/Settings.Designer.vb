Namespace My

    ''' <summary>
    ''' The project's application settings. A setting's default stands here; the caller's config
    ''' file (applicationSettings, section AutoUpdate.My.MySettings) can give it another value.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.Configuration.SettingsProvider(GetType(Global.System.Configuration.LocalFileSettingsProvider))> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8091/wsSCIM/Service1.asmx")> _
        Public ReadOnly Property AutoUpdate_wsSCIM_Service1() As String
            Get
                Return CType(Me("AutoUpdate_wsSCIM_Service1"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8091/wsControle/Service1.asmx")> _
        Public ReadOnly Property AutoUpdate_wsControle_Service1() As String
            Get
                Return CType(Me("AutoUpdate_wsControle_Service1"), String)
            End Get
        End Property
    End Class
End Namespace
