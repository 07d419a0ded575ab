Namespace My
    ''' <summary>
    ''' The project's settings: the address of the WSVisual web service and the host pinged for a
    ''' connection check. Both default to this machine (WSVisual: the cloud server stand-in,
    ''' stubs/CloudServer); a program's .config file (applicationSettings, section
    ''' TelsaTra.My.MySettings) or a caller may set others.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.DefaultSettingValue("http://127.0.0.1:8731/account/services/service.asmx")>
        Public ReadOnly Property LT_InteropFileDialog_WSVisual_Service() As String
            Get
                Return CType(Me("LT_InteropFileDialog_WSVisual_Service"), String)
            End Get
        End Property

        ''' <summary>
        ''' The host pinged to tell whether the machine is online.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSetting(),
         Global.System.Configuration.DefaultSettingValue("127.0.0.1")>
        Public ReadOnly Property ConnectionCheckHost() As String
            Get
                Return CType(Me("ConnectionCheckHost"), String)
            End Get
        End Property
    End Class
End Namespace
