' Reads and writes sales-ledger analysis rows in the slanalm table, keyed by customer, invoice and
' line. Save first removes any row with the same key through the three-argument Delete, then
' inserts, so repeated saves replace the row instead of adding another. GetData reads one row back
' through the nested row mapper. The single-argument Delete clears every analysis row for an
' invoice. Column and parameter names all come from the BankAnalColumns enum, and each write
' method returns False instead of throwing.
Imports Spring.Data.Common
Imports Prilelia.IxleVo.SLInvoice2.Data.DAO
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Common.Data.DAO
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Interfaces.DAO.SL

Namespace DAO.SL
    Public Class SLAnalDAO
        Inherits SageBaseDAO
        Implements ISLAnalDAO

        ''' <summary>
        ''' Member names double as the slanalm column names and the SQL parameter names through
        ''' ToString, so renaming a member changes which column the code reads or writes.
        ''' </summary>
        Private Enum BankAnalColumns
            analysis1
            analysis2
            analysis3
            invoice
            line
            customer
        End Enum

        ''' <summary>
        ''' Maps one slanalm row. The invoice key comes from the invoice column and is kept in
        ''' Item.
        ''' </summary>
        Private Class SLanalDTORowMapper(Of T As SLAnalDTO)
            Implements Spring.Data.Generic.IRowMapper(Of SLAnalDTO)


            ''' <summary>
            ''' Each column is read by name and assigned straight to its property with no trimming,
            ''' so callers get stored values as they are; rowNum is not used.
            ''' </summary>
            Public Function MapRow(ByVal reader As IDataReader, ByVal rowNum As Integer) As SLAnalDTO Implements Spring.Data.Generic.IRowMapper(Of SLAnalDTO).MapRow
                Dim slDto As SLAnalDTO


                slDto = New SLAnalDTO With {
                    .AnalysisCode1 = reader(BankAnalColumns.analysis1.ToString),
                    .AnalysisCode2 = reader(BankAnalColumns.analysis2.ToString),
                    .AnalysisCode3 = reader(BankAnalColumns.analysis3.ToString),
                    .Customer = reader(BankAnalColumns.customer.ToString),
                    .Item = reader(BankAnalColumns.invoice.ToString),
                    .Line = reader(BankAnalColumns.line.ToString)
                }
                Return slDto
            End Function
        End Class

        ''' <summary>
        ''' Binds this DAO to the Sales module through the base constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New(SageModules.Sales)
        End Sub

        ''' <summary>
        ''' Removes every analysis row for the invoice, whatever its customer or line. A Nothing
        ''' invoice makes TrimEnd throw, and that error, like any database error, is caught and
        ''' turned into False.
        ''' </summary>
        Public Function Delete(ByVal invoice As String) As Boolean Implements ISLAnalDAO.Delete

            Try
                Dim deleteSql As String
                Dim deleteParams As IDbParametersBuilder = CreateDbParametersBuilder()

                ' Only trailing spaces are dropped, so an invoice key with leading spaces must
                ' match the stored value exactly.
                deleteParams.Create.Name(BankAnalColumns.invoice.ToString).Type(DbType.String).Value(invoice.TrimEnd)

                deleteSql = "delete " & FullTableName("slanalm") & " where invoice = @invoice"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, deleteSql, deleteParams.GetParameters)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Removes the one row matching customer, invoice and line; Save calls it first to clear
        ''' the key it is about to insert. A Nothing customer or invoice becomes an empty string,
        ''' and unlike GetData the values are not trimmed.
        ''' </summary>
        Public Function Delete(ByVal customer As String, ByVal invoice As String, ByVal lineNo As Integer) As Boolean Implements ISLAnalDAO.Delete
            Try
                Dim deleteSql As String
                Dim deleteParams As IDbParametersBuilder = CreateDbParametersBuilder()

                With deleteParams
                    .Create.Name(BankAnalColumns.customer.ToString).Type(DbType.String).Value(If(customer, ""))
                    .Create.Name(BankAnalColumns.invoice.ToString).Type(DbType.String).Value(If(invoice, ""))
                    ' The line number is right-aligned to four characters, as Save's caller stores
                    ' it, so 7 becomes "   7".
                    .Create.Name(BankAnalColumns.line.ToString).Type(DbType.String).Value(lineNo.ToString().PadLeft(4))
                End With

                deleteSql = "delete " & FullTableName("slanalm") & " where customer = @customer and invoice= @invoice and line = @line"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, deleteSql, deleteParams.GetParameters)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fetches the analysis row for customer, invoice and line. Unlike Delete and Save there is
        ''' no Try here, so any query error reaches the caller, as does the error TrimEnd throws for
        ''' a Nothing customer or invoice.
        ''' </summary>
        Public Function GetData(ByVal customer As String, ByVal invoice As String, ByVal lineNo As Integer) As SLAnalDTO Implements ISLAnalDAO.GetData

            Dim queryParams As IDbParametersBuilder = CreateDbParametersBuilder()
            With queryParams
                .Create.Name(BankAnalColumns.customer.ToString).Type(DbType.String).Value(customer.TrimEnd)
                .Create.Name(BankAnalColumns.invoice.ToString).Type(DbType.String).Value(invoice.TrimEnd)
                ' The line is right-aligned to four characters, as SLInvoiceDAO has Save store it,
                ' so 7 becomes "   7".
                .Create.Name(BankAnalColumns.line.ToString).Type(DbType.String).Value(lineNo.ToString().PadLeft(4))
            End With

            Dim sql As String = "select * from " & FullTableName("slanalm") & " where customer = @customer and invoice = @invoice and line = @line"
            Dim anal As SLAnalDTO = AdoTemplate.QueryForObject(Of SLAnalDTO)(CommandType.Text, sql, New SLanalDTORowMapper(Of SLAnalDTO), queryParams.GetParameters)

            Return anal
        End Function

        ''' <summary>
        ''' Right-aligns the number to five characters with RSet, so 7 becomes "    7", one
        ''' character wider than the four-character form that Delete and GetData match on; RSet
        ''' keeps only the leftmost five characters of a longer number.
        ''' </summary>
        Protected Function FormatLineNo(ByVal line As Integer) As String

            Return RSet(line.ToString, 5)

        End Function

        ''' <summary>
        ''' Replaces the row for the DTO's customer, invoice and line and returns True, or returns
        ''' False if any step inside the Try fails.
        ''' </summary>
        Public Function Save(ByVal slAnal As SLAnalDTO) As Boolean Implements ISLAnalDAO.Save
            Dim insertSQL As String
            Dim bankAnalParams As IDbParametersBuilder

            Try
                ' Line is a string here and is converted to the Integer that Delete expects, so "
                ' 12" becomes 12 and then "  12" inside Delete, while Nothing becomes 0. A
                ' non-numeric Line throws, and Save returns False without inserting. Delete's
                ' result is ignored, so the insert still runs if the delete failed.
                Delete(slAnal.Customer, slAnal.Item, slAnal.Line)

                bankAnalParams = CreateDbParametersBuilder()

                With bankAnalParams
                    ' Every field follows the same rule: Nothing is stored as an empty string,
                    ' otherwise only trailing spaces are removed, so leading padding on Line
                    ' survives into the row.
                    If Not slAnal.AnalysisCode1 Is Nothing Then
                        .Create.Name(BankAnalColumns.analysis1.ToString).Type(DbType.String).Size(10).Value(slAnal.AnalysisCode1.TrimEnd)
                    Else
                        .Create.Name(BankAnalColumns.analysis1.ToString).Type(DbType.String).Size(10).Value("")
                    End If
                    If Not slAnal.AnalysisCode2 Is Nothing Then
                        .Create.Name(BankAnalColumns.analysis2.ToString).Type(DbType.String).Size(10).Value(slAnal.AnalysisCode2.TrimEnd)
                    Else
                        .Create.Name(BankAnalColumns.analysis2.ToString).Type(DbType.String).Size(10).Value("")
                    End If
                    If Not slAnal.AnalysisCode3 Is Nothing Then
                        .Create.Name(BankAnalColumns.analysis3.ToString).Type(DbType.String).Size(10).Value(slAnal.AnalysisCode3.TrimEnd)
                    Else
                        .Create.Name(BankAnalColumns.analysis3.ToString).Type(DbType.String).Size(10).Value("")
                    End If
                    If Not slAnal.Customer Is Nothing Then
                        .Create.Name(BankAnalColumns.customer.ToString).Type(DbType.String).Size(10).Value(slAnal.Customer.TrimEnd)
                    Else
                        .Create.Name(BankAnalColumns.customer.ToString).Type(DbType.String).Size(10).Value("")
                    End If
                    If Not slAnal.Item Is Nothing Then
                        .Create.Name(BankAnalColumns.invoice.ToString).Type(DbType.String).Size(10).Value(slAnal.Item.TrimEnd)
                    Else
                        .Create.Name(BankAnalColumns.invoice.ToString).Type(DbType.String).Size(10).Value("")
                    End If
                    If Not slAnal.Line Is Nothing Then
                        .Create.Name(BankAnalColumns.line.ToString).Type(DbType.String).Size(10).Value(slAnal.Line.TrimEnd)
                    Else
                        .Create.Name(BankAnalColumns.line.ToString).Type(DbType.String).Size(10).Value("")
                    End If
                End With

                ' The column list must stay in step with the parameter names built above from
                ' BankAnalColumns.
                insertSQL = "INSERT INTO " & FullTableName("slanalm") & "(analysis1," & _
                "analysis2,analysis3,invoice,line,customer) VALUES " & _
                "(@analysis1,@analysis2,@analysis3,@invoice,@line,@customer)"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, insertSQL, bankAnalParams.GetParameters)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
