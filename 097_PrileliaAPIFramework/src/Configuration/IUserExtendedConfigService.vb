Imports System.Configuration

Namespace Configuration
    ''' <summary>
    ''' Defines API service methods to get and set user
    ''' configuration settings.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IUserExtendedConfigService(Of T As {ConfigurationSection, ICopyFromAble(Of T), New})
        Inherits IUserConfigService(Of T)
        ''' <summary>
        ''' Adds methods that return several configuration sections of type T to the single-section
        ''' get and save.
        ''' </summary>
        Function GetConfigurations() As List(Of T)
        Function GetConfigurations(ByVal application As List(Of String)) As List(Of T)
    End Interface
End Namespace
