Imports System.Data
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common.SageConfiguration

Namespace Data
    ''' <summary>
    ''' This DB Provider type provides additional getter/setter for the connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MasterDbProvider : Inherits DelegatingDbProvider : Implements IMasterDbProvider
        ''' <summary>
        ''' Starts True so that the first connection or command request builds the target provider.
        ''' </summary>
        Private _isDirty As Boolean = True
        Public Property ConnectionConfig As IConnectionConfig

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Only marks the target as stale; the rebuild happens on the next CreateConnection or
        ''' CreateCommand call.
        ''' </summary>
        Public Sub SetIsDirty() Implements IMasterDbProvider.SetIsDirty
            _isDirty = True
        End Sub
        ''' <summary>
        ''' When flagged, rebuilds the delegated provider from the section's MasterConnectionConfig,
        ''' choosing the provider by its configured name and applying its connection string.
        ''' ConnectionConfig must be set before this runs.
        ''' </summary>
        Private Sub SetConnection()
            If _isDirty Then
                Dim connDetails As DBConnectionDetails = ConnectionConfig.GetSection.MasterConnectionConfig
                Dim provider As IDbProvider = DbProviderFactory.GetDbProvider(connDetails.Provider)
                provider.ConnectionString = connDetails.GetConnectionString
                Me.TargetDbProvider = provider
                _isDirty = False
            End If
        End Sub
        ''' <summary>
        ''' Both creation overrides refresh the target first, so they never delegate to a provider
        ''' built from outdated settings.
        ''' </summary>
        Public Overrides Function CreateConnection() As IDbConnection
            SetConnection()
            Return MyBase.CreateConnection
        End Function
        Public Overrides Function CreateCommand() As IDbCommand
            SetConnection()
            Return MyBase.CreateCommand
        End Function
    End Class
End Namespace
