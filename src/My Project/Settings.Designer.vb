Option Strict On
Option Explicit On

Namespace My

    ' The web-service addresses the proxies read. They point at the stand-in service on this
    ' machine (stubs/Service).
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
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8765/FileUploads.asmx")> _
        Public ReadOnly Property PmsIMS_com_caldatra_fileuploads_MTDFileUploads() As String
            Get
                Return CType(Me("PmsIMS_com_caldatra_fileuploads_MTDFileUploads"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8765/pmsDcrService.asmx")> _
        Public ReadOnly Property PmsPatch_org_telsavia_pmsDcrService() As String
            Get
                Return CType(Me("PmsPatch_org_telsavia_pmsDcrService"), String)
            End Get
        End Property
    End Class
End Namespace
