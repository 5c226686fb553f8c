Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.IxleVo.Standard.Security

Public Class StandardConfigProvider
    Implements IConfigurationProvider

    ''' <summary>
    ''' GetConnection raises this with an empty string, and the value of companyName after the event
    ''' decides whether a named company is looked up through the master connection.
    ''' </summary>
    Public Event GetCompany As IConfigurationProvider.GetCompanyEventHandler Implements IConfigurationProvider.GetCompany

    ''' <summary>
    ''' Key handed to a new clsDES in every branch of GetConnection before the returned Password is
    ''' encrypted into EncryptedPassword.
    ''' </summary>
    Private Const ServiceEncryptKey As String = "<ENCRYPTION_KEY>"

    ''' <summary>
    ''' Must be set before GetConnection, whose section supplies UseMaster, the master details and
    ''' the local connection.
    ''' </summary>
    Public Property ConnectionConfig As IConnectionConfig

    Public Property ConnectionServices As IConnectionServices

    ''' <summary>
    ''' Chooses among three sources: a raised company name with UseMaster true uses that company
    ''' from the master; a blank name with UseMaster true uses MasterCompanyName; a blank name with
    ''' UseMaster false uses the section's own SageConnectionConfig.
    ''' </summary>
    Public Function GetConnection() As ISageConnection Implements IConfigurationProvider.GetConnection
        Dim connectionSection As ConnectionSection
        Try
            connectionSection = ConnectionConfig.GetSection()
        Catch ex As Exception
            ' Only the message is carried over, so the original exception type and stack trace are
            ' not kept.
            Throw New Exception("Error loading connections file:" + ex.Message)
        End Try

        Dim useMaster As Boolean = connectionSection.UseMaster

        Dim companyName As String = String.Empty
        ' With no handler attached, or one that leaves the name blank, the blank-name branches
        ' below run.
        RaiseEvent GetCompany(companyName)

        If Not String.IsNullOrWhiteSpace(companyName) Then
            If Not useMaster Then
                ' A company name is rejected, not ignored, when the master option is off.
                Throw New ApplicationException("The sage_company range should not be used unless the central Excel Companies option is selected")
            End If
            Dim masterConnectionConfig As Prilelia.IxleVo.Common.SageConfiguration.DBConnectionDetails = connectionSection.MasterConnectionConfig
            Dim config As Configuration.SageConnectionConfig = Me.ConnectionServices.GetConnectionFromMaster(companyName, masterConnectionConfig)
            Dim des As New clsDES
            des.Key = ServiceEncryptKey
            ' Callers receive both the plain Password and its encrypted form on the same object.
            config.EncryptedPassword = des.StringEncrypt(config.Password)
            Return config
        Else
            If (useMaster) Then
                Dim sageConfig As Configuration.SageConnectionConfig = ConnectionServices.GetConnectionFromMaster(connectionSection.MasterCompanyName, connectionSection.MasterConnectionConfig)
                Dim des As New clsDES
                des.Key = ServiceEncryptKey
                sageConfig.EncryptedPassword = des.StringEncrypt(sageConfig.Password)
                Return sageConfig
            Else
                Dim localConfig As Configuration.SageConnectionConfig = connectionSection.SageConnectionConfig
                Dim des As New clsDES
                des.Key = ServiceEncryptKey
                localConfig.EncryptedPassword = des.StringEncrypt(localConfig.Password)
                Return localConfig
            End If
        End If
    End Function

    Public Sub SaveConnection(connConfig As ISageConnection) Implements IConfigurationProvider.SaveConnection
        Throw New NotImplementedException()
    End Sub

    Public Function GetConfiguration() As ISageConfiguration Implements IConfigurationProvider.GetConfiguration
        ' A new default SageConfig is built on each call, and ConnectionConfig is not read.
        Return New Prilelia.IxleVo.Common.SageConfiguration.SageConfig
    End Function
End Class
