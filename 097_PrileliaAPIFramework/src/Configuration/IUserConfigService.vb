Imports System.Configuration

Namespace Configuration

    ''' <summary>
    ''' Defines API service methods to get and set user
    ''' configuration settings.
    ''' </summary>
    ''' <typeparam name="T">
    ''' Specific type of configuration section for the service implementation
    ''' </typeparam>
    ''' <remarks></remarks>
    Public Interface IUserConfigService(Of T As {ConfigurationSection, ICopyFromAble(Of T), New})

        ''' <summary>
        ''' Return a configuration object.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetConfig() As T

        ''' <summary>
        ''' Save the contents of the settings parameter as user configuration.
        ''' </summary>
        ''' <param name="settings"></param>
        ''' <remarks></remarks>
        Sub SaveConfig(ByVal settings As T)


    End Interface
End Namespace
