Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The add-in's settings: the assembly (and, when it is not "assembly.ContainerProvider", the
    ''' type) whose GetContainer gives the add-in its container, that is its edition. The
    ''' defaults are the IxleVo Standard edition's; the add-in's configuration may name another.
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

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("Prilelia.Excelerator.IxleVo.Standard")>
        Public ReadOnly Property ContainerAssembly() As String
            Get
                Return CType(Me("ContainerAssembly"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property ContainerType() As String
            Get
                Return CType(Me("ContainerType"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.VelveRel.My.MySettings
            Get
                Return Global.VelveRel.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
