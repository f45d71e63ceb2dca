Namespace My

    ''' <summary>
    ''' The program's settings: the help address, the usage website and this copy's licensee details.
    ''' Their values are in WorkbookSearchEngine.exe.config beside the program (App.config).
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("help@company.example")> _
        Public ReadOnly Property cfgHelpEmailAddress() As String
            Get
                Return CType(Me("cfgHelpEmailAddress"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8085/usage/")> _
        Public ReadOnly Property cfgUsageWebsiteUrl() As String
            Get
                Return CType(Me("cfgUsageWebsiteUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public ReadOnly Property cfgCustomerName() As String
            Get
                Return CType(Me("cfgCustomerName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public ReadOnly Property cfgCustomerID() As String
            Get
                Return CType(Me("cfgCustomerID"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("WorkbookSearchEngine")> _
        Public ReadOnly Property cfgProductName() As String
            Get
                Return CType(Me("cfgProductName"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public ReadOnly Property cfgProductID() As String
            Get
                Return CType(Me("cfgProductID"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public ReadOnly Property cfgCopyID() As String
            Get
                Return CType(Me("cfgCopyID"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.WorkbookSearchEngine.My.MySettings
            Get
                Return Global.WorkbookSearchEngine.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
