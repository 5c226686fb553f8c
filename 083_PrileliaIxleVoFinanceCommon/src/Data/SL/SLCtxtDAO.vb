' Stores and reads the free text lines kept per customer account in slctxtm. Save inserts one line
' at a time. DeleteAllForCustomer removes every line for the account held in the public SLctxtD
' field. ReadIntoSingleLine joins an account's lines back into one DTO.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.SL
    Public Class SLctxtDAO
        Inherits SageBaseDAO

        ''' <summary>
        ''' Holds the account that DeleteAllForCustomer acts on; set its AccountCode before calling
        ''' that method, since the method takes no argument.
        ''' </summary>
        Public SLctxtD As SLctxtDTO

        Public Sub New()
            MyBase.New(SageModules.SalesLedger)
            SLctxtD = New SLctxtDTO
        End Sub

        Public Sub Save(ByVal slctxtDTO As SLctxtDTO)
            ' Writes a single line, so the caller supplies line_number for each line it saves; all
            ' four values are trimmed at the end before binding.
            Dim slctxt As String = "insert into " & FullTableName("slctxtm") & " (account_code, line_number, text, statement_pos) " &
                                        " values (@account_code, @line_number, @text, @statement_pos) "

            Dim dbparameters = CreateDbParametersBuilder()
            With dbparameters
                .Create.Name("account_code").Type(DbType.String).Size(8).Value(slctxtDTO.AccountCode.TrimEnd())
                .Create.Name("line_number").Type(DbType.String).Size(3).Value(slctxtDTO.LineNumber.TrimEnd())
                .Create.Name("text").Type(DbType.String).Size(70).Value(slctxtDTO.Text.TrimEnd())
                .Create.Name("statement_pos").Type(DbType.String).Size(1).Value(slctxtDTO.StatementPos.TrimEnd())
            End With
            AdoTemplate.ExecuteScalar(CommandType.Text, slctxt, dbparameters.GetParameters())

        End Sub

        Public Sub DeleteAllForCustomer()
            Try
                Dim sql As String = "delete from " & FullTableName("slctxtm") & " where account_code=@account_code"
                ' Trim strips leading as well as trailing spaces. Any error is passed on to the
                ' caller.
                AdoTemplate.ExecuteScalar(CommandType.Text, sql, "account_code", DbType.String, 8, Trim(SLctxtD.AccountCode))

            Catch ex As Exception
                Throw
            End Try
        End Sub

        Public Function ReadIntoSingleLine(ByVal accountCode As String) As SLctxtDTO
            Dim sql As String = "select * from " & FullTableName("slctxtm") & " where account_code = @account_code order by line_number"
            Dim dbparameters = CreateDbParametersBuilder()
            dbparameters.Create.Name("account_code").Type(DbType.String).Size(8).Value(accountCode.TrimEnd())
            Dim refdatatable As DataTable = AdoTemplate.ClassicAdoTemplate.DataTableCreateWithParams(CommandType.Text, sql, dbparameters.GetParameters())
            Dim rows As DataRowCollection = refdatatable.Rows

            ' An account with no lines gives Nothing rather than an empty DTO, so callers must
            ' test for it.
            If refdatatable.Rows.Count = 0 Then
                Return Nothing
            Else
                Dim slctxt As New SLctxtDTO

                ' Lines join in line_number order.
                ' StatementPos ends up holding the value from the last row read.
                For Each row As DataRow In rows
                    slctxt.SingleTextLine = slctxt.SingleTextLine & row("text")
                    slctxt.StatementPos = row("statement_pos")
                Next
                Return slctxt
            End If

        End Function

    End Class
End Namespace
