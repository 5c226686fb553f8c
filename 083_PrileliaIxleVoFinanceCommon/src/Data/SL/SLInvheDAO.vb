' Reads and removes sales ledger invoice header records in slinvhem, identified by batch, customer
' and item. GetData fetches exactly one header through a row mapper that reads columns by
' position. Delete clears a whole batch and reports the outcome as a Boolean instead of throwing.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.SL


Namespace Data.SL
    Public Class SLInvheDAO
        Inherits SageBaseDAO
        Implements ISLInvheDAO

        Public Sub New()
            MyBase.New(SageModules.SalesLedger)
        End Sub

        ''' <summary>
        ''' Maps columns by ordinal, so the first seven columns returned by select * must come in
        ''' the order BatchNo, customer, Item, OVatState, CVatState, SSDState, Spare. Any other
        ''' column order shifts the values into the wrong fields.
        ''' </summary>
        Private Class SLInvheDTORowMapper(Of T As SLInvheDTO)
            Implements Spring.Data.Generic.IRowMapper(Of SLInvheDTO)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As SLInvheDTO Implements Spring.Data.Generic.IRowMapper(Of SLInvheDTO).MapRow

                Return New SLInvheDTO With {.BatchNo = reader.GetString(0),
                                            .customer = reader.GetString(1),
                                            .Item = reader.GetString(2),
                                            .OVatState = reader.GetString(3),
                                            .CVatState = reader.GetString(4),
                                            .SSDState = reader.GetString(5),
                                            .Spare = reader.GetString(6)
                                            }

            End Function
        End Class

        Public Function GetData(ByVal batch As String, ByVal customer As String, ByVal invoice As String) As Object Implements ISLInvheDAO.GetData
            Try
                Dim sql As String = "select * from " & FullTableName("slinvhem") & " where batch = @batch and customer = @customer and item = @item"

                Dim dbparameters = CreateDbParametersBuilder()
                With dbparameters
                    ' The invoice argument is matched against the item column.
                    .Create.Name("batch").Type(DbType.String).Value(batch.TrimEnd())
                    .Create.Name("customer").Type(DbType.String).Value(customer.TrimEnd())
                    .Create.Name("item").Type(DbType.String).Value(invoice.TrimEnd())
                End With

                ' QueryForObject requires exactly one row. When nothing matches, it raises
                ' EmptyResultDataAccessException, and the catch passes that on unchanged, unlike
                ' the contacts DAO, which turns it into an empty list.
                Return AdoTemplate.QueryForObject(Of SLInvheDTO)(CommandType.Text, sql, New SLInvheDTORowMapper(Of SLInvheDTO), dbparameters.GetParameters())
            Catch ex As Exception
                Throw
            End Try
        End Function

        Public Function Insert(ByVal slInvhe As SLInvheDTO) As Boolean Implements ISLInvheDAO.Insert

            Return False

        End Function

        Public Function Delete(ByVal batchno As String) As Boolean Implements ISLInvheDAO.Delete
            Try
                ' Removes every header in the batch, whatever its customer or item.
                Dim sql As String = "delete " & FullTableName("slinvhem") & " where batch =@batch"
                Dim dbparameters = CreateDbParametersBuilder()
                dbparameters.Create.Name("batch").Type(DbType.String).Value(batchno.TrimEnd)
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbparameters.GetParameters())
                Return True

            Catch ex As Exception
                ' Any failure is reported as False and the exception itself is dropped, so callers
                ' see only success or failure.
                Return False
            End Try
        End Function
    End Class
End Namespace
