' Resolves the plugin folders by appending "Customisations" or "Runnable" to a base path. The base
' path is the configured plugin path or, failing that, a folder under roaming AppData. Each result
' is cached in a field after the first call. ExConfiguration must be set before either method is
' first called.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.Shared

    Public Class PluginsPath
        Implements IPluginsPath

        Public Property ExConfiguration As IExConfiguration

        Public Function GetCustomisationPluginPath() As String Implements IPluginsPath.GetCustomisationPluginPath
            ' Once cached, the path never changes for this instance, even if the settings change
            ' later.
            If _customisationPath IsNot Nothing Then Return _customisationPath

            _customisationPath = IO.Path.Combine(Me.GetPath, "Customisations")
            Return _customisationPath
        End Function

        Function GetRunnablePluginPath() As String Implements IPluginsPath.GetRunnablePluginPath
            If _runnablePluginPath IsNot Nothing Then Return _runnablePluginPath


            _runnablePluginPath = IO.Path.Combine(Me.GetPath, "Runnable")
            Return _runnablePluginPath
        End Function

        Private Function GetPath() As String
            ' Settings are read only on an uncached call, so at most once per method per instance.
            Dim settings As ExceleratorSettings = ExConfiguration.GetExceleratorSettings
            ' A blank or whitespace setting falls back to roaming AppData, e.g.
            ' AppData\Roaming\Prilelia\Plugins\Runnable.
            If Not String.IsNullOrWhiteSpace(settings.PluginPath) Then Return settings.PluginPath

            Dim user_appData As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            Return IO.Path.Combine(user_appData, "Prilelia\Plugins")
        End Function

        Private _customisationPath As String
        Private _runnablePluginPath As String
    End Class
End Namespace
