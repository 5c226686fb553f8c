Imports Prilelia.Excelerator.IxleVo.Standard.Data
Imports Prilelia.Excelerator.Shared.Data
Imports Prilelia.Excelerator.IxleVo.Standard.Configuration
Imports Prilelia.Excelerator.IxleVo.Standard.Security
Imports Prilelia.Excelerator.Exceptions
Imports Prilelia.IxleVo.Common.SageConfiguration

''' <summary>
''' Data services based on the getting and setting of the connection config
''' </summary>
''' <remarks></remarks>
Public Class ConnectionServices
    Implements IConnectionServices
    Const ServiceEncryptKey As String = "CHANGEME"
    'Dao injections:
    Public Property ExcelCompaniesDAO() As IExcelCompaniesDAO

    Public Sub TestConnection(ByVal connectionDetails As DBConnectionDetails) Implements IConnectionServices.TestConnection
        Try
            Dim oDsEnc As New clsDES(ServiceEncryptKey)
            connectionDetails.EncryptedPassword = oDsEnc.StringEncrypt(connectionDetails.Password)
            connectionDetails.TestConnectionString()
        Catch ex As Exception
            Throw New ApplicationException("Error testing the connection:" & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the Sage connection config for the given company from the central companies table,
    ''' using the user name, password, database type and SQL owner of the master connection.
    ''' Each module that has a database name set on the company is added to the config.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetConnectionFromMaster(ByVal company As String, ByVal masterDbConn As DBConnectionDetails) As SageConnectionConfig Implements IConnectionServices.GetConnectionFromMaster
        Dim excCompanyDTO As ExcelCompaniesDTO = Me.ExcelCompaniesDAO.GetDTO(company)
        If excCompanyDTO IsNot Nothing Then
            Dim sccNew As New SageConnectionConfig With _
                {.DatabaseName = excCompanyDTO.DbName, _
                 .DatabaseType = masterDbConn.DatabaseType, _
                 .Server = excCompanyDTO.Server, _
                 .SQLOwner = masterDbConn.SQLOwner}
            sccNew.Password = masterDbConn.Password
            sccNew.UserName = masterDbConn.UserName
            sccNew.Modules.Clear()
            With excCompanyDTO
                If Not String.IsNullOrWhiteSpace(.NLDatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("NL", .NLDatabase))
                End If
                If Not String.IsNullOrWhiteSpace(.SLDatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("SL", .SLDatabase))
                End If
                If Not String.IsNullOrWhiteSpace(.PLDatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("PL", .PLDatabase))
                End If
                If Not String.IsNullOrWhiteSpace(.PODatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("PO", .PODatabase))
                End If
                If Not String.IsNullOrWhiteSpace(.PRDatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("PR", .PRDatabase))
                End If
                If Not String.IsNullOrWhiteSpace(.CEDatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("CE", .CEDatabase))
                End If
                If Not String.IsNullOrWhiteSpace(.STDatabase) Then
                    sccNew.Modules.Add(New ModuleConfig("ST", .STDatabase))
                End If
            End With
            Return sccNew
        Else
            Throw New ExceleratorException("Company:" & company & " not found in central companies table")
        End If
    End Function

End Class
