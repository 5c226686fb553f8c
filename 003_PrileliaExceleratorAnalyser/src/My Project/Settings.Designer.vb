Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The download form's controls' last values (frmDownload) and the adjustment options (AdjustmentOptions), kept per user.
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
        Public Property DownloadFormSettings() As String
            Get
                Return CType(Me("DownloadFormSettings"), String)
            End Get
            Set(value As String)
                Me("DownloadFormSettings") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property AdjustmentOptions() As String
            Get
                Return CType(Me("AdjustmentOptions"), String)
            End Get
            Set(value As String)
                Me("AdjustmentOptions") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.Prilelia.Excelerator.Analyser.My.MySettings
            Get
                Return Global.Prilelia.Excelerator.Analyser.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
