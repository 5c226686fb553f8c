Imports Prilelia.Excelerator.Shared.Data
Imports Prilelia.API.Framework.Data
Imports System.Collections.Generic
Imports Spring.Data.Common
Imports Spring.Data
Imports Spring.Data.Generic

Namespace Data
    ''' <summary>
    ''' Reads rows of the ExcelCompanies table through the master database provider handed to the
    ''' base class.
    ''' </summary>
    Public Class ExcelCompaniesDAO : Inherits DataHelper2 : Implements IExcelCompaniesDAO
        Public Sub New(ByVal masterDbProvider As IMasterDbProvider)
            MyBase.New(masterDbProvider)
            ' Makes the template wrap every data reader in a NullMappingDataReader, which the row
            ' mapper relies on when it converts the reader it receives.
            AdoTemplate.DataReaderWrapperType = GetType(NullMappingDataReader)
        End Sub

#Region "Row Mappers"
        ''' <summary>
        ''' Maps one ExcelCompanies row to a DTO by copying eleven text columns by name, so these
        ''' column names must match the table's.
        ''' </summary>
        Private Class ExcelCompaniesRowMapper
            Implements IRowMapper(Of ExcelCompaniesDTO)
            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As ExcelCompaniesDTO Implements IRowMapper(Of ExcelCompaniesDTO).MapRow
                ' This implicit conversion succeeds only because of the wrapper type set in the
                ' constructor. It gives the mapper access to the wrapper's null-mapping getters.
                Dim oCompany As NullMappingDataReader = reader
                Return New ExcelCompaniesDTO With _
                {.Company = oCompany.GetString("Company"),
                 .Description = oCompany.GetString("Description"),
                 .Server = oCompany.GetString("Server"),
                 .DbName = oCompany.GetString("DBName"),
                 .NLDatabase = oCompany.GetString("NLDatabase"),
                 .PLDatabase = oCompany.GetString("PLDatabase"),
                 .SLDatabase = oCompany.GetString("SLDatabase"),
                 .STDatabase = oCompany.GetString("STDatabase"),
                 .PODatabase = oCompany.GetString("PODatabase"),
                 .CEDatabase = oCompany.GetString("CEDatabase"),
                 .PRDatabase = oCompany.GetString("PRDatabase")}
            End Function
        End Class
#End Region

        ''' <summary>
        ''' Looks up one company by its code using a parameterised query, so the value is never
        ''' spliced into the SQL text.
        ''' </summary>
        Public Function GetDTO(company As String) As ExcelCompaniesDTO Implements IExcelCompaniesDAO.GetDTO
            Dim parameters As IDbParametersBuilder = CreateDbParametersBuilder()
            ' The parameter name Company has to match the @Company placeholder in the SQL below.
            parameters.Create.Name("Company").Type(DbType.String).Value(company)
            Dim sql As String = "SELECT * FROM ExcelCompanies where Company=@Company"
            Return AdoTemplate.QueryForObject(Of ExcelCompaniesDTO)( _
                    CommandType.Text, _
                    sql, _
                    New ExcelCompaniesRowMapper(), _
                parameters.GetParameters())
        End Function

        ''' <summary>
        ''' Returns every row of the table, mapped through the same row mapper, with no filter or
        ''' ordering.
        ''' </summary>
        Public Function GetDTOs() As IList(Of ExcelCompaniesDTO) Implements IExcelCompaniesDAO.GetDTOs
            Dim sql As String = "SELECT * FROM ExcelCompanies"
            Return AdoTemplate.QueryWithRowMapper(Of ExcelCompaniesDTO)( _
                    CommandType.Text, _
                    sql, _
                    New ExcelCompaniesRowMapper())
        End Function

    End Class


End Namespace
