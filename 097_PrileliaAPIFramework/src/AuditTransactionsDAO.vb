' Loads every row of the AuditTransactions table through the AdoTemplate inherited from
' MasterDataHelper and turns each row into an AuditDTO holding a company and a description. Each
' row is read through the customised NullMappingDataReader, so null text columns come back as
' empty strings with trailing spaces removed.
Imports Prilelia.API.Framework.Data
Imports System.Data
Public Class AuditDTO
    Public Property Description As String
    Public Property Company As String
End Class 'AuditDTO

Public Class AuditTransactionsDAO
    Inherits MasterDataHelper
    Implements IAuditTransactionsDAO
#Region "Mapper"

    Private Class AuditTransactionsMapper
        Implements Spring.Data.Generic.IRowMapper(Of AuditDTO)

        Public Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As AuditDTO Implements Spring.Data.Generic.IRowMapper(Of AuditDTO).MapRow
            ' The cast needs the reader to be the customised NullMappingDataReader, because only
            ' it has the by-name GetString that trims text and turns null into an empty string.
            Dim objNullDRV = CType(reader, NullMappingDataReader)

            Return New AuditDTO() With {
                .Company = objNullDRV.GetString("Company"),
                .Description = objNullDRV.GetString("ServiceName")}
        End Function
    End Class

#End Region

    Public Function GetTransactions() As List(Of AuditDTO) Implements IAuditTransactionsDAO.GetTransactions
        Dim sql As String = "select * from AuditTransactions"

        ' Returns one AuditDTO per row. The mapper holds no state, so one new instance is used for
        ' the whole query.
        Return AdoTemplate.QueryWithRowMapper(Of AuditDTO)(CommandType.Text, sql, New AuditTransactionsMapper())

    End Function

End Class
