''' <summary>
''' Supplies the connection and configuration of the company being worked on. GetCompany lets the
''' host name the company (by setting the ByRef argument) before the connection is built.
''' </summary>
Public Interface IConfigurationProvider
    Event GetCompany(ByRef companyName As String)
    Function GetConnection() As ISageConnection
    Sub SaveConnection(connConfig As ISageConnection)
    Function GetConfiguration() As ISageConfiguration
End Interface
