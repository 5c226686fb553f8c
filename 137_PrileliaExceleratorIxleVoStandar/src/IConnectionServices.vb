''' <summary>
''' Contract for testing a database connection and for building a Sage connection configuration for
''' a named company from master database connection details.
''' </summary>
Public Interface IConnectionServices
    Sub TestConnection(ByVal connectionDetails As Prilelia.IxleVo.Common.SageConfiguration.DBConnectionDetails)

    Function GetConnectionFromMaster(ByVal company As String, _
                                     ByVal masterDbConn As Prilelia.IxleVo.Common.SageConfiguration.DBConnectionDetails) _
        As Configuration.SageConnectionConfig
End Interface
