' Declares the bundle of services a validator draws on (module access checks, clock, event
' publishing, version details, cache and message mapping), a session context contract, and an
' access exception that carries a help page reference in its Data dictionary.
Imports Autofac.Events
Imports Prilelia.API.Types.Exceptions

Public Interface IValidatorServiceAggregate
    Property ModuleAccessCheck() As Interfaces.IModuleAccessCheck
    Property DateTimeProvider() As Interfaces.IDateTimeProvider
    Property EventPublisher() As IEventPublisher
    Property SageVersionProvider() As Interfaces.ISageVersionProvider

    Property CacheManager() As DTO.Base.Interfaces.ICacheManager
    Property MessageMapper() As DTO.Base.IMessageMapper
End Interface

Public Interface ISessionContext
    Sub CacheContext()
    Sub SetContext()
    Sub Clear()
    Function IsConnected() As Boolean
End Interface

Public Class Sage200AccessException
    Inherits SageAccessException

    Public Sub New(message As String)
        MyBase.New(message)
        ' Handlers further up can read the "HelpPage" entry from Data to point the user at
        ' configuration help, while the message stays as passed in.
        Data.Add("HelpPage", "https://help.example/articles/#!sage-200-excelerator-online-help-publication/configure-sage-200-product")
    End Sub
End Class
