' The tests that show WinForms dialogs draw text through Mono's libgdiplus and fontconfig, which
' crash the process when two threads draw at once: test classes run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Under Mono, the first use of System.Web (115's sign-in page reads its return address with
' HttpUtility; Mono's WCF client) swaps the configuration system for the web one, which no longer
' reads the test assembly's App.config (137's provider setting, 133's server address): each test
' starts on the test assembly's own configuration again.
<Assembly: KeepAppConfig>

<AttributeUsage(AttributeTargets.Assembly)>
Public Class KeepAppConfig
    Inherits Xunit.Sdk.BeforeAfterTestAttribute

    Private Shared ReadOnly ConfigSystem As Reflection.FieldInfo = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
    Private Shared ReadOnly Original As Object = ReadOriginal()

    Private Shared Function ReadOriginal() As Object
        Dim unused = System.Configuration.ConfigurationManager.AppSettings
        Return ConfigSystem?.GetValue(Nothing)
    End Function

    Public Overrides Sub Before(methodUnderTest As Reflection.MethodInfo)
        If Original IsNot Nothing AndAlso ConfigSystem.GetValue(Nothing) IsNot Original Then
            ConfigSystem.SetValue(Nothing, Original)
            System.Configuration.ConfigurationManager.RefreshSection("appSettings")
        End If
    End Sub
End Class
