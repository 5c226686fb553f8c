Namespace Interfaces
''' <summary>
''' The two paths are separate, one for customisation and one for running.
''' </summary>
Public Interface IPluginsPath
    Function GetCustomisationPluginPath() As String 'Get the path to folders for developers to work on their own plugins
    Function GetRunnablePluginPath() As String 'Get the path to folders for the nightly build process and actual functionality to run from
End Interface
End Namespace
