' Writes stock movement history rows to the stkhstm table. Save builds a positional insert from
' InsertSql and CreateParameters and fills it through SetParameters. It then picks a sequence
' number one above the highest existing number for the same warehouse, product and date. On
' duplicate-key errors it steps upward until an insert succeeds. The column list, the placeholders
' and the parameter builder are matched purely by position, so all three must keep the same order
' and length.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types
Imports Spring.Data.Core
Imports Spring.Data.Common

Namespace Stock

    Public Class STHistoryDAO : Inherits SageBaseDAO : Implements ISTHistoryDAO

        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        Private Function InsertSql() As String

            ' The columns are in alphabetical order, and CreateParameters declares its parameters
            ' in exactly this order.
            Dim insert As String = "INSERT INTO " & FullTableName("stkhstm") &
                " ( batch_number,comments,dated,expiry_date,from_bin_number,lot_number,movement_cost," &
                "movement_date,movement_quantity,movement_reference,movement_source,nl_category," &
                "opening_balance,product,sequence_no,serial_number,spare,sub_contract_cost," &
                "to_bin_number,total_labour_cost,total_overhead_cos,transaction_type,user_id," &
                "val_only_adj_ind,warehouse)"

            ' Each ? is filled by position from the parameter collection, with one placeholder per
            ' listed column.
            Dim values As String = " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"

            Return insert & values

        End Function

        Private Function CreateParameters() As IDbParameters
            'The order of parameters MUST be followed
            Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
            With builder
                ' Size gives the provider each string's length. Here warehouse is 2 characters and
                ' sequence_no is 6, which matches the D6 format used in Save.
                .Create().Name("batch_number").Type(DbType.String).Size(10)
                .Create().Name("comments").Type(DbType.String).Size(60)
                .Create().Name("dated").Type(DbType.Date)
                .Create().Name("expiry_date").Type(DbType.Date)
                .Create().Name("from_bin_number").Type(DbType.String).Size(10)
                .Create().Name("lot_number").Type(DbType.String).Size(10)
                .Create().Name("movement_cost").Type(DbType.Double)
                .Create().Name("movement_date").Type(DbType.Date)
                .Create().Name("movement_quantity").Type(DbType.Double)
                .Create().Name("movement_reference").Type(DbType.String).Size(10)
                .Create().Name("movement_source").Type(DbType.String).Size(10)
                .Create().Name("nl_category").Type(DbType.String).Size(3)
                .Create().Name("opening_balance").Type(DbType.Double)
                .Create().Name("product").Type(DbType.String).Size(20)
                .Create().Name("sequence_no").Type(DbType.String).Size(6)
                .Create().Name("serial_number").Type(DbType.String).Size(20)
                .Create().Name("spare").Type(DbType.String).Size(48)
                .Create().Name("sub_contract_cost").Type(DbType.Double)
                .Create().Name("to_bin_number").Type(DbType.String).Size(10)
                .Create().Name("total_labour_cost").Type(DbType.Double)
                .Create().Name("total_overhead_cos").Type(DbType.Double)
                .Create().Name("transaction_type").Type(DbType.String).Size(4)
                .Create().Name("user_id").Type(DbType.String).Size(8)
                .Create().Name("val_only_adj_ind").Type(DbType.String).Size(1)
                .Create().Name("warehouse").Type(DbType.String).Size(2)
            End With

            Return builder.GetParameters()
        End Function

        ''' <summary>
        ''' Save, but make sure sequence number is unique
        ''' </summary>
        ''' <param name="stHistoryDTO"></param>
        ''' <remarks></remarks>
        Public Sub Save(stHistoryDTO As STHistoryDTO) Implements ISTHistoryDAO.Save

            Dim p As IDbParameters = CreateParameters()
            ' The command text and parameter collection are prepared once, before the retry loop,
            ' and every insert attempt reuses them.
            Dim sSql As String = ConvertParameterString(InsertSql(), p)
            Dim success As Boolean = False

            ' The sequence_no copied from the DTO here is overwritten on every pass of the loop
            ' below.
            SetParameters(p, stHistoryDTO)

            'initialize sequence_no
            Dim nextBuilder As New DbParametersBuilder(DbProvider)

            With nextBuilder
                .Create().Name("warehouse").Type(DbType.String).Value(stHistoryDTO.Warehouse)
                .Create().Name("product").Type(DbType.String).Value(stHistoryDTO.Product)
                .Create().Name("dated").Type(DbType.Date).Value(stHistoryDTO.Dated)
            End With

            Dim sqlText As String = "select MAX(sequence_no) as NEXT_SEQ from " & FullTableName("stkhstm") & _
                " where warehouse=@warehouse and product = @product and dated = @dated"

            Dim nextSeq As Object = AdoTemplate.ExecuteScalar(CommandType.Text, sqlText, nextBuilder.GetParameters)
            ' With no history yet for this warehouse, product and date, MAX returns DBNull and the
            ' number starts at -1, so the first insert uses 000000. For example, an existing
            ' maximum of 000041 converts to 41, and the first attempt then uses 000042.
            Dim nextSeqNum As Integer = If(IsDBNull(nextSeq), -1, CType(nextSeq, Integer))

            ' The number is incremented on every pass, so a row inserted concurrently with the
            ' same number pushes this insert on to the next one. The loop has no upper bound, and
            ' it ends only on success or on an error other than a duplicate key.
            While Not success
                nextSeqNum += 1
                success = True

                p("@sequence_no").Value = nextSeqNum.ToString("D6")

                Try
                    AdoTemplate.ExecuteScalar(CommandType.Text, sSql, p)
                Catch ex As Spring.Data.DuplicateKeyException
                    success = False
                    'and try again
                Catch ex As Exception
                    ' Any other failure is rethrown as a DataException with the original as its
                    ' inner exception, which ends Save without a row being written.
                    Throw New DataException("Error saving stkhstm", ex)
                End Try

            End While

        End Sub

        ''' <summary>
        ''' Setting CurrentParams first is required, because SetParam writes into whichever
        ''' collection CurrentParams holds. The cost columns read StockCostsBreakdown, so a DTO
        ''' whose breakdown is Nothing throws NullReferenceException here.
        ''' </summary>
        Private Sub SetParameters(params As IDbParameters, stHistDTO As STHistoryDTO)
            CurrentParams = params
            SetParam("batch_number", stHistDTO.BatchNumber)
            SetParam("comments", stHistDTO.Comments)
            SetParam("dated", stHistDTO.Dated)
            SetParam("expiry_date", stHistDTO.ExpiryDate)
            SetParam("from_bin_number", stHistDTO.FromBinNumber)
            SetParam("lot_number", stHistDTO.LotNumber)
            SetParam("movement_cost", stHistDTO.MovementCost)
            SetParam("movement_date", stHistDTO.MovementDate)
            SetParam("movement_quantity", stHistDTO.MovementQuantity)
            SetParam("movement_reference", stHistDTO.MovementReference)
            SetParam("movement_source", stHistDTO.MovementSource)
            SetParam("nl_category", stHistDTO.NLCategory)
            SetParam("opening_balance", stHistDTO.OpeningBalance)
            SetParam("product", stHistDTO.Product)
            SetParam("sequence_no", stHistDTO.SequenceNumber)
            SetParam("serial_number", stHistDTO.SerialNumber)
            ' spare is always written as an empty string, whatever the DTO holds.
            SetParam("spare", String.Empty)
            SetParam("sub_contract_cost", stHistDTO.StockCostsBreakdown.SubContract)
            SetParam("to_bin_number", stHistDTO.ToBinNumber)
            SetParam("total_labour_cost", stHistDTO.StockCostsBreakdown.Labour)
            SetParam("total_overhead_cos", stHistDTO.StockCostsBreakdown.Overhead)
            SetParam("transaction_type", stHistDTO.TransactionType)
            SetParam("user_id", stHistDTO.UserID)
            SetParam("val_only_adj_ind", stHistDTO.ValueOnlyAdjIndicator)
            SetParam("warehouse", stHistDTO.Warehouse)
        End Sub

    End Class

End Namespace
