Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The settings of part 131 that its files read: the address the CRM service proxy starts
    ''' with. CrmServiceProvider sets the address from the CRM settings before any call; this
    ''' default points at the CRM stand-in on this machine (stubs/CrmService).
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.0.0.0")>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8093/crm/eware.dll/webservice/webservice")>
        Public ReadOnly Property Prilelia_Sage200_CrmService_WebService() As String
            Get
                Return CType(Me("Prilelia_Sage200_CrmService_WebService"), String)
            End Get
        End Property
    End Class
End Namespace
