Imports Autofac.Events
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Server.Types.Interfaces

Namespace Global.Prilelia.Sage200.Types.DAO

    ''' <summary>
    ''' The services every Sage data access object is built with, handed in as one dependency.
    ''' </summary>
    Public Interface IDAOServiceAggregate

        ReadOnly Property SageVersionProvider As ISageVersionProvider

        ReadOnly Property EventPublisher As IEventPublisher

        ReadOnly Property CacheManager As ICacheManager

    End Interface
End Namespace
