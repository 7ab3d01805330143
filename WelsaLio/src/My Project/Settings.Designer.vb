Namespace My

    ''' <summary>
    ''' The user-scoped settings of Settings.settings, kept by Save.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("5")> _
        Public Property CheckEveryMinutes() As Long
            Get
                Return CType(Me("CheckEveryMinutes"), Long)
            End Get
            Set(ByVal value As Long)
                Me("CheckEveryMinutes") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property EnterpriseAddress() As String
            Get
                Return CType(Me("EnterpriseAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("EnterpriseAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("50")> _
        Public Property NumberOfSamplesToKeep() As Long
            Get
                Return CType(Me("NumberOfSamplesToKeep"), Long)
            End Get
            Set(ByVal value As Long)
                Me("NumberOfSamplesToKeep") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property OnAlarmSendEmail() As Boolean
            Get
                Return CType(Me("OnAlarmSendEmail"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("OnAlarmSendEmail") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property EmailAddress() As String
            Get
                Return CType(Me("EmailAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("EmailAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property EmailServer() As String
            Get
                Return CType(Me("EmailServer"), String)
            End Get
            Set(ByVal value As String)
                Me("EmailServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Ping() As String
            Get
                Return CType(Me("Ping"), String)
            End Get
            Set(ByVal value As String)
                Me("Ping") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Web() As String
            Get
                Return CType(Me("Web"), String)
            End Get
            Set(ByVal value As String)
                Me("Web") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Process() As String
            Get
                Return CType(Me("Process"), String)
            End Get
            Set(ByVal value As String)
                Me("Process") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property CustomMachineAlarms() As String
            Get
                Return CType(Me("CustomMachineAlarms"), String)
            End Get
            Set(ByVal value As String)
                Me("CustomMachineAlarms") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ForwardingEnterpriseAddress() As String
            Get
                Return CType(Me("ForwardingEnterpriseAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("ForwardingEnterpriseAddress") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ForwardAll() As Boolean
            Get
                Return CType(Me("ForwardAll"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ForwardAll") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ForwardAdvisory() As Boolean
            Get
                Return CType(Me("ForwardAdvisory"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ForwardAdvisory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ForwardPreFailure() As Boolean
            Get
                Return CType(Me("ForwardPreFailure"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ForwardPreFailure") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property AlarmOnNoContact() As Boolean
            Get
                Return CType(Me("AlarmOnNoContact"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AlarmOnNoContact") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("30")> _
        Public Property NoContactAlarmMinutes() As Long
            Get
                Return CType(Me("NoContactAlarmMinutes"), Long)
            End Get
            Set(ByVal value As Long)
                Me("NoContactAlarmMinutes") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property LicensedNumberOfClients() As Long
            Get
                Return CType(Me("LicensedNumberOfClients"), Long)
            End Get
            Set(ByVal value As Long)
                Me("LicensedNumberOfClients") = value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
