Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Data

Namespace DAO
''' <summary>
''' Reads product groups, each a code and a description, from table stkpgm.
''' </summary>
Public Class StkpgDAO
  Inherits SageBaseDAO
  Implements IStkpgDAO

  ''' <summary>
  ''' Protected, so this class cannot be created with New from outside its class hierarchy.
  ''' </summary>
  Protected Sub New()
    MyBase.New(SageModules.Distribution)
  End Sub

  Protected ReadOnly Property TableName() As String
    Get
      Return Me.FullTableName("stkpgm")
    End Get
  End Property

  ' Return a product group
  Public Function GetData(ByVal productGroup As String) As Types.DTO.StkpgDTO Implements IStkpgDAO.GetData
	' The catch only rethrows, so callers see the original exception and stack trace unchanged.
	Try
          Dim strSQL As String = "select product_group, dsc" & _
			  " from " & TableName & " where product_group = @productGroup"
          Dim dbParameterBuilder As IDbParametersBuilder = Me.CreateDbParametersBuilder()
          ' The key is matched without trailing spaces. A Nothing productGroup throws here before
          ' any query runs.
          dbParameterBuilder.Create().Name("productGroup").Type(DbType.String).Value(productGroup.TrimEnd())

          Return AdoTemplate.QueryForObject(Of Types.DTO.StkpgDTO)(CommandType.Text, strSQL, New StkpgRowMapper(), dbParameterBuilder.GetParameters())
        Catch ex As Exception
			Throw
		End Try
  End Function

  ' Return all product group items. This may be a requirement 
  ' if using a spring AOP interface for smart client 
  ' data binding (for Form-specific batch looping)
  Public Function GetData() As List(Of Types.DTO.StkpgDTO) Implements IStkpgDAO.GetData
    Try
      ' No where or order by clause: every group is returned, in whatever order the database
      ' gives.
      Dim strSQL As String = "select product_group, dsc" & _
		" from " & TableName & ""
                    
       Return AdoTemplate.QueryWithRowMapper(Of Types.DTO.StkpgDTO)(CommandType.Text, strSQL, New StkpgRowMapper)
 
    Catch ex As Exception
		Throw
    End Try

  End Function

  ' Private class that is used for mapping rows of SQL data to DTOs
  Private Class StkpgRowMapper
    Implements IRowMapper(Of Types.DTO.StkpgDTO)

    ''' <summary>
    ''' Strings are taken as stored, without trimming.
    ''' </summary>
    Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As Types.DTO.StkpgDTO Implements IRowMapper(Of Types.DTO.StkpgDTO).MapRow
      ' reader passed in the argument is actually of more specific type
      ' that allows use of column names instead of ordinals
      Dim dataReader As NullMappingDataReader = CType(reader, NullMappingDataReader)
      Dim stkpgDTO As New Types.DTO.StkpgDTO

      stkpgDTO.ProductGroup = dataReader.GetString("product_group")
      stkpgDTO.Description = dataReader.GetString("dsc")

            Return stkpgDTO

    End Function
  End Class
End Class
End Namespace
