' Writes one stock-to-nominal movement row per Save call, choosing between two tables by the
' UseNewMovements flag. With the flag off, the six DTO values go straight into stnlmovm in a
' single insert with no retry. With it on, the same six values plus transaction type, order
' number, warehouse, product and a six-digit sequence number go into stgltrm. That sequence starts
' one above the current maximum for the account, transaction type and reference, and is bumped and
' retried on each duplicate-key failure. Both paths build a parameter collection, fill it through
' SetParameters, then execute it against the matching insert text.
#Region " Imports "

Imports Prilelia.IxleVo.Distribution.Common.Interfaces
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.BaseClasses
Imports Prilelia.API.Framework.Exceptions
Imports Spring.Data.Common
Imports Spring.Data
#End Region

Namespace Stock

    Public Class STNLMovDAO
        Inherits SageBaseDAO
        Implements ISTNLMovDAO

        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        ''' <summary>
        ''' Defaults to False, so the old stnlmovm layout is used unless a caller sets this before
        ''' calling Save.
        ''' </summary>
        Public Property UseNewMovements As Boolean Implements ISTNLMovDAO.UseNewMovements

        Public Sub Save(ByRef oSTNLMovDTO As STNLMovDTO) Implements ISTNLMovDAO.Save
            If UseNewMovements Then
                InsertNewRow(oSTNLMovDTO)
            Else
                InsertOldRow(oSTNLMovDTO)
            End If

        End Sub

        Private Function InsertSql() As String
            Dim insertStr As String = "INSERT INTO " & FullTableName("stnlmovm") &
                 " ( account,amount_posted,comments,movement_date,post_flag,tranaction_ref)"
            Dim valuesStr As String = " VALUES ( ?,?,?,?,?,?)"


            Return insertStr & valuesStr
        End Function

        Private Function InsertSqlNew() As String
            Dim insertStr As String = "INSERT INTO " & FullTableName("stgltrm") &
                 " ( account,amount_posted,comments,movement_date,post_flag,transaction_ref, transaction_type, order_number, warehouse, product, sequence_number)"
            Dim valuesStr As String = " VALUES ( ?,?,?,?,?,?,?,?,?,?,?)"


            Return insertStr & valuesStr
        End Function

        ''' <summary>
        ''' Starts from the six base parameters and appends five, so the collection's order matches
        ''' the eleven columns listed in InsertSqlNew.
        ''' </summary>
        Private Function CreateParametersNew() As Spring.Data.Common.IDbParameters

            Dim parameters As Spring.Data.Common.IDbParameters = CreateParameters()

            With parameters
                .Add("transaction_type", DbType.String, 1)
                .Add("order_number", DbType.String, 10)
                .Add("warehouse", DbType.String, 2)
                .Add("product", DbType.String, 20)
                .Add("sequence_number", DbType.String, 6)
            End With

            Return parameters

        End Function

        Private Function CreateParameters() As Spring.Data.Common.IDbParameters

            Dim parameterBuilder As IDbParametersBuilder = CreateDbParametersBuilder()
            With parameterBuilder
                .Create().Name("account").Type(DbType.String).Size(16)
                .Create().Name("amount_posted").Type(DbType.Double)
                .Create().Name("comments").Type(DbType.String).Size(60)
                .Create().Name("movement_date").Type(DbType.Date)
                .Create().Name("post_flag").Type(DbType.String).Size(1)
                ' The parameter keeps this spelling in both paths; in the new insert it fills the
                ' sixth column, transaction_ref.
                .Create().Name("tranaction_ref").Type(DbType.String).Size(10)
            End With

            Return parameterBuilder.GetParameters()

        End Function

        ''' <summary>
        ''' Fills only the six shared columns; InsertNewRow sets the remaining five itself.
        ''' CurrentParams is assigned first because the Set*Param calls are given only a name and a
        ''' value.
        ''' </summary>
        Private Sub SetParameters(ByVal params As Spring.Data.Common.IDbParameters, ByVal stNLMovDTO As STNLMovDTO)

            CurrentParams = params

            SetStringParam("account", stNLMovDTO.PostingCode)
            SetDoubleParam("amount_posted", (stNLMovDTO.Amount))
            SetStringParam("comments", stNLMovDTO.Comments)
            SetDateParam("movement_date", stNLMovDTO.MovementDate)
            ' Posted True is stored as "Y", False as "N".
            SetStringParam("post_flag", CStr(IIf(stNLMovDTO.Posted, "Y", "N")))
            SetStringParam("tranaction_ref", stNLMovDTO.TransactionReference)

        End Sub

        Private Sub InsertNewRow(ByRef stNLMovDTO As STNLMovDTO)

            Dim parameters = CreateParametersNew()
            Dim insert As String = ConvertParameterString(InsertSqlNew(), parameters)

            Dim nextSequencePms = New DbParametersBuilder(DbProvider)
            nextSequencePms.Create().Name("Account").Type(DbType.String).Value(stNLMovDTO.PostingCode)
            nextSequencePms.Create().Name("TransactionType").Type(DbType.String).Value(stNLMovDTO.TransactionType)
            nextSequencePms.Create().Name("TransactionRef").Type(DbType.String).Value(stNLMovDTO.TransactionReference)

            ' The lookup is keyed on account, transaction type and reference only, not on
            ' warehouse or product.
            Dim nextSequenceCmd = "select MAX(sequence_number)from " & FullTableName("stgltrm") & _
                                  " where account  = @Account and transaction_type=@TransactionType and transaction_ref=@TransactionRef"

            Dim nextSequenceNum = AdoTemplate.ExecuteScalar(CommandType.Text, nextSequenceCmd, nextSequencePms.GetParameters())

            ' An empty match (DBNull) starts at 0; otherwise the stored text is converted and
            ' incremented, e.g. a maximum of "000004" gives 5, written as "000005".
            Dim sequenceNumber As Integer = If(IsDBNull(nextSequenceNum), 0, CInt(nextSequenceNum) + 1)

            Call SetParameters(parameters, stNLMovDTO)

            With stNLMovDTO
                parameters("@order_number").Value = .OrderNumber
                parameters("@warehouse").Value = .Warehouse
                parameters("@product").Value = .Product
                parameters("@transaction_type").Value = .TransactionType
            End With

            Dim inserted As New Boolean
            inserted = False
            Do Until inserted
                parameters("@sequence_number").Value = sequenceNumber.ToString("D6")
                Try
                    ' Set before the insert so that a successful call leaves it True and ends the
                    ' loop; only a duplicate key clears it again.
                    inserted = True
                    AdoTemplate.ExecuteScalar(CommandType.Text, insert, parameters)
                Catch dError As Spring.Data.DuplicateKeyException
                    inserted = False

                Catch ex As Exception
                    ' Any error other than a duplicate key leaves the loop at once, wrapped in a
                    ' DataException.
                    Throw New System.Data.DataException("Error saving stnlmovm", ex)

                End Try
                ' The increment and the 99999 check run only after a duplicate key.
                If Not inserted Then
                    sequenceNumber += 1

                    ' Starting from 99997, two duplicates in a row reach 99999 and throw without
                    ' that value ever being tried.
                    If sequenceNumber >= 99999 Then
                        Throw New ServiceException("No more sequence numbers available")
                    End If
                End If
            Loop

        End Sub

        Private Sub InsertOldRow(ByRef stNLMovDTO As STNLMovDTO)

            Dim parameters As Spring.Data.Common.IDbParameters = CreateParameters()
            Dim insert As String = ConvertParameterString(InsertSql(), parameters)

            Call SetParameters(parameters, stNLMovDTO)

            ' No retry here; a duplicate-key error from this insert is not caught and passes to
            ' the caller.
            AdoTemplate.ExecuteScalar(CommandType.Text, insert, parameters)

        End Sub


    End Class

End Namespace
