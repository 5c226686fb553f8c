' Reads purchase-module user records from the pouserm table through AdoTemplate, returning either
' a full POUserDTO or the smaller POUserBaseDTO. Exist and GetData look a user up by id, and
' GetAllInvoiceAuthorisers returns the rows whose allow_invoice flag is 'Y'. Two nested row
' mappers turn reader rows into DTOs. POUserBaseMapper fills the shared identity and reporting
' fields in PopulateDTO, and POUserMapper reuses that step before adding the permission flags and
' limits. Both mappers require the reader they receive to be a NullMappingDataReader.
Imports Prilelia.IxleVo.Finance.Types
Imports System.Data.Common
Imports Prilelia.API.Framework.Data
Imports System.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.PO
Namespace Data.PO
    Public Class POUserDAO
        Inherits SageBaseDAO
        Implements IPOUserDAO
        Public Sub New()
            MyBase.New(SageModules.Purchase)
        End Sub

        ''' <summary>
        ''' Counts matching rows instead of loading one, so the result is True when one or more
        ''' users have this id and False when none do.
        ''' </summary>
        Public Function Exist(ByVal buyerID As String) As Boolean Implements IPOUserDAO.Exist
            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            builder.Create().Name("buyerid").Type(DbType.String).Value(buyerID)
            Dim sql As String = "select count(*) from " + FullTableName("pouserm") + " where id = @buyerid"
            Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())) > 0
        End Function

        ''' <summary>
        ''' Returns Nothing when no user has the id. If several rows share the id, only the first
        ''' mapped row is returned. The id parameter is declared with size 8.
        ''' </summary>
        Public Function GetData(ByVal buyerID As String) As POUserDTO Implements IPOUserDAO.GetData
            Dim sql As String = "select * from " + FullTableName("pouserm") + " where id = @buyerid"
            Dim queryResults As IList(Of POUserDTO) = AdoTemplate.QueryWithRowMapper(Of POUserDTO)(CommandType.Text, sql, New POUserMapper(), "buyerid", DbType.String, 8, buyerID)
            If queryResults.Count = 0 Then
                Return Nothing
            Else
                Return queryResults.Item(0)
            End If
        End Function

        ''' <summary>
        ''' Only rows whose allow_invoice column is exactly 'Y' qualify. Rows go through the base
        ''' mapper, so the permission flags and limits on the full DTO are not read here.
        ''' </summary>
        Public Function GetAllInvoiceAuthorisers() As IList(Of POUserBaseDTO) Implements IPOUserDAO.GetAllInvoiceAuthorisers
            Dim sql As String = "select * from " + FullTableName("pouserm") + " where allow_invoice='Y'"
            Return AdoTemplate.QueryWithRowMapper(Of POUserBaseDTO)(CommandType.Text, sql,
                                                                    New POUserBaseMapper())

        End Function


        ''' <summary>
        ''' Extends the base mapper. The shared columns come from PopulateDTO, and this class adds
        ''' five permission flags and three numeric limits.
        ''' </summary>
        Private Class POUserMapper
            Inherits POUserBaseMapper
            Implements Spring.Data.Generic.IRowMapper(Of POUserDTO)

            Public Overloads Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As POUserDTO Implements Spring.Data.Generic.IRowMapper(Of POUserDTO).MapRow
                ' DirectCast throws InvalidCastException if the reader is any other kind of
                ' IDataReader.
                Dim mappingDataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
                Dim result As New POUserDTO
                Dim resultBase As POUserBaseDTO = result
                PopulateDTO(result, mappingDataReader)
                ' Each flag is True only for the exact value 'Y'. 'N', a lowercase 'y' or any
                ' other value gives False.
                result.AllowRequisition = mappingDataReader.GetString("allow_requisition") = "Y"
                result.AllowBudget = mappingDataReader.GetString("allow_budget") = "Y"
                result.AllowBuyer = mappingDataReader.GetString("allow_buyer") = "Y"
                result.AllowFinal = mappingDataReader.GetString("allow_final") = "Y"
                result.AllowInvoice = mappingDataReader.GetString("allow_invoice") = "Y"
                resultBase.FinalAuthoriser = mappingDataReader.GetString("final_authorisor")
                ' The three limits are read as Double values.
                result.InvoiceLimit = mappingDataReader.GetDouble("invoice_limit")
                result.OrderLimit = mappingDataReader.GetDouble("order_limit")
                result.RequisitionLimit = mappingDataReader.GetDouble("requisition_limit")
                Return result
            End Function
        End Class

        Private Class POUserBaseMapper
            Implements Spring.Data.Generic.IRowMapper(Of POUserBaseDTO)

            Public Overloads Overridable Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As POUserBaseDTO Implements Spring.Data.Generic.IRowMapper(Of POUserBaseDTO).MapRow
                Dim mappingDataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
                Dim result As New POUserBaseDTO
                PopulateDTO(result, mappingDataReader)
                Return result
            End Function

            ''' <summary>
            ''' Overridable, so a derived mapper can call it and then add its own columns. It fills
            ''' the seven columns that both DTO shapes share.
            ''' </summary>
            Protected Overridable Sub PopulateDTO(ByVal result As POUserBaseDTO, ByVal nullReader As NullMappingDataReader)
                result.ID = nullReader.GetString("id")
                result.Name = nullReader.GetString("name")
                result.Department = nullReader.GetString("department")
                result.PhoneNumber = nullReader.GetString("phone_number")
                result.Manager = nullReader.GetString("manager")
                result.FinalAuthoriser = nullReader.GetString("final_authorisor")
                result.BudgetManager = nullReader.GetString("budget_manager")
            End Sub
        End Class

    End Class
End Namespace
