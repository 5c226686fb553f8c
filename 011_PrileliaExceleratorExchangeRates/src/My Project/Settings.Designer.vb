Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The download form's last choices (DownloadDetails.SaveSelections writes them), kept per user.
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

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadFromBase() As String
            Get
                Return CType(Me("DownloadFromBase"), String)
            End Get
            Set(value As String)
                Me("DownloadFromBase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadToBase() As String
            Get
                Return CType(Me("DownloadToBase"), String)
            End Get
            Set(value As String)
                Me("DownloadToBase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadFromCode() As String
            Get
                Return CType(Me("DownloadFromCode"), String)
            End Get
            Set(value As String)
                Me("DownloadFromCode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadToCode() As String
            Get
                Return CType(Me("DownloadToCode"), String)
            End Get
            Set(value As String)
                Me("DownloadToCode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadFromType() As String
            Get
                Return CType(Me("DownloadFromType"), String)
            End Get
            Set(value As String)
                Me("DownloadFromType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadToType() As String
            Get
                Return CType(Me("DownloadToType"), String)
            End Get
            Set(value As String)
                Me("DownloadToType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadFromYear() As String
            Get
                Return CType(Me("DownloadFromYear"), String)
            End Get
            Set(value As String)
                Me("DownloadFromYear") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadToYear() As String
            Get
                Return CType(Me("DownloadToYear"), String)
            End Get
            Set(value As String)
                Me("DownloadToYear") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadFromPeriod() As String
            Get
                Return CType(Me("DownloadFromPeriod"), String)
            End Get
            Set(value As String)
                Me("DownloadFromPeriod") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadToPeriod() As String
            Get
                Return CType(Me("DownloadToPeriod"), String)
            End Get
            Set(value As String)
                Me("DownloadToPeriod") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadFromSpotDate() As String
            Get
                Return CType(Me("DownloadFromSpotDate"), String)
            End Get
            Set(value As String)
                Me("DownloadFromSpotDate") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DownloadToSpotDate() As String
            Get
                Return CType(Me("DownloadToSpotDate"), String)
            End Get
            Set(value As String)
                Me("DownloadToSpotDate") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Prilelia.Excelerator.ExchangeRates.My.MySettings
            Get
                Return Global.Prilelia.Excelerator.ExchangeRates.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
