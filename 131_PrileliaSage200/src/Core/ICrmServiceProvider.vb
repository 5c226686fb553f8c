Imports Prilelia.Sage200.CrmService

Namespace Core

    ''' <summary>
    ''' Gives access to the CRM web service and tells whether a CRM link or the connector is set up.
    ''' </summary>
    Public Interface ICrmServiceProvider

        Function ServiceInstanceProvider() As IServiceInstanceProvider

        ReadOnly Property IsCrmLinked As Boolean

        ReadOnly Property IsConnector As Boolean

    End Interface

    ''' <summary>
    ''' Hands out the logged-on CRM service; disposing it logs off.
    ''' </summary>
    Public Interface IServiceInstanceProvider
        Inherits IDisposable

        Function GetInstance() As WebService

    End Interface
End Namespace
