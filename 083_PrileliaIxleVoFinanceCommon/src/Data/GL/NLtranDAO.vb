' Reads and writes general-ledger transaction rows in the nltranm table through Spring.NET ADO
' helpers. Insert builds a typed parameter set, fills it from an NLtranDTO and runs a positional
' INSERT. CountTransactions and GetData build SQL text by concatenation and run it through the
' base class GetData. GetData turns each returned row into an NLtranDTO with BuildDTO. GetData and
' BuildDTO both read ProjectConfig.DA1170: when it is on, the query joins nltranlkm and the DTO
' also gets project and expense codes, so the two methods must keep agreeing on that flag.
Imports System.Collections.Generic
Imports System.Data
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data.Common
Imports Spring.Data.Generic

Namespace Data.GL
    ''' <summary>
    ''' Data access for the nltranm transaction table; table names come from FullTableName, which
    ''' the base class provides for the module chosen in the constructor.
    ''' </summary>
    Public Class NLtranDAO
        Inherits SageBaseDAO
        Implements INLtranDAO

        Public Sub New()
            ' Passes SageModules.GL to the base constructor, so that module is used for everything
            ' the base class supplies, including FullTableName.
            MyBase.New(SageModules.GL)
        End Sub

        ''' <summary>
        ''' Inserts one transaction row; the DTO is not changed and nothing is returned to the
        ''' caller.
        ''' </summary>
        Public Sub Insert(nlTran As NLtranDTO) Implements INLtranDAO.Insert
            Dim parameters As IDbParameters = CreateParameters()
            ' Hands the insert text to ConvertParameterString together with the parameter set and
            ' executes the text it returns.
            Dim sql As String = ConvertParameterString(InsertSQL(), parameters)

            ' Values are set after the parameter set is built, so each call of Insert starts from
            ' a new, empty set.
            SetParameters(parameters, nlTran)

            ' ExecuteScalar is used to run the INSERT; whatever it returns is discarded.
            AdoTemplate.ExecuteScalar(CommandType.Text, sql, parameters)
        End Sub

        Private Function InsertSQL() As String
            ' The column list has the same 38 names in the same order as CreateParameters; the
            ' placeholders are positional, so a column added or moved here needs its parameter at
            ' the same position there.
            Return "INSERT INTO " & FullTableName("nltranm") & " (account_code,analysis_code1,analysis_code2,analysis_code3,batch_reference,currency_amount,currency_code,currency_type,element1,element2,element3,element4,element5,exchange_rate,from_period,history_ref,journal_amount,journal_date,journal_desc,journal_number,multidiv,nl_contra,nlyear,origin,post_date,posting_code,pre_base_amt,pre_rept_amt,report_amount,revalue_status,seq,source1,source2,spare,trans_period,transaction_date,transaction_group,vat_code) " & "VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
        End Function

        Private Function CreateParameters() As IDbParameters
            ' Declares each parameter's name, DbType and size in column order; SetParameters later
            ' finds them by name.
            Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

            builder.Create.Name("account_code").Type(DbType.String).Size(16)
            builder.Create.Name("analysis_code1").Type(DbType.String).Size(10)
            builder.Create.Name("analysis_code2").Type(DbType.String).Size(10)
            builder.Create.Name("analysis_code3").Type(DbType.String).Size(10)
            builder.Create.Name("batch_reference").Type(DbType.String).Size(16)
            ' Amount and rate columns are declared as Double; date columns as Date; all the rest
            ' as String with the width given.
            builder.Create.Name("currency_amount").Type(DbType.Double).Size(10)
            builder.Create.Name("currency_code").Type(DbType.String).Size(3)
            builder.Create.Name("currency_type").Type(DbType.String).Size(2)
            builder.Create.Name("element1").Type(DbType.String).Size(16)
            builder.Create.Name("element2").Type(DbType.String).Size(14)
            builder.Create.Name("element3").Type(DbType.String).Size(12)
            builder.Create.Name("element4").Type(DbType.String).Size(10)
            builder.Create.Name("element5").Type(DbType.String).Size(8)
            builder.Create.Name("exchange_rate").Type(DbType.Double).Size(10)
            builder.Create.Name("from_period").Type(DbType.String).Size(2)
            builder.Create.Name("history_ref").Type(DbType.String).Size(13)
            builder.Create.Name("journal_amount").Type(DbType.Double).Size(10)
            builder.Create.Name("journal_date").Type(DbType.Date).Size(10)
            builder.Create.Name("journal_desc").Type(DbType.String).Size(20)
            builder.Create.Name("journal_number").Type(DbType.String).Size(10)
            builder.Create.Name("multidiv").Type(DbType.String).Size(1)
            builder.Create.Name("nl_contra").Type(DbType.String).Size(16)
            builder.Create.Name("nlyear").Type(DbType.String).Size(2)
            builder.Create.Name("origin").Type(DbType.String).Size(2)
            builder.Create.Name("post_date").Type(DbType.Date).Size(10)
            builder.Create.Name("posting_code").Type(DbType.String).Size(16)
            builder.Create.Name("pre_base_amt").Type(DbType.Double).Size(10)
            builder.Create.Name("pre_rept_amt").Type(DbType.Double).Size(10)
            builder.Create.Name("report_amount").Type(DbType.Double).Size(10)
            builder.Create.Name("revalue_status").Type(DbType.String).Size(1)
            builder.Create.Name("seq").Type(DbType.String).Size(10)
            builder.Create.Name("source1").Type(DbType.String).Size(24)
            builder.Create.Name("source2").Type(DbType.String).Size(24)
            builder.Create.Name("spare").Type(DbType.String).Size(5)
            builder.Create.Name("trans_period").Type(DbType.String).Size(2)
            builder.Create.Name("transaction_date").Type(DbType.Date).Size(10)
            builder.Create.Name("transaction_group").Type(DbType.String).Size(10)
            builder.Create.Name("vat_code").Type(DbType.String).Size(3)

            Return builder.GetParameters()
        End Function

        Private Sub SetParameters(params As IDbParameters, nlTran As NLtranDTO)
            ' Each DTO property is copied to the parameter of the matching column name; the order
            ' here does not matter, because lookup is by name.
            params("account_code").Value = nlTran.AccountCode
            params("analysis_code1").Value = nlTran.AnalysisCode1
            params("analysis_code2").Value = nlTran.AnalysisCode2
            params("analysis_code3").Value = nlTran.AnalysisCode3
            params("batch_reference").Value = nlTran.BatchReference
            params("currency_amount").Value = nlTran.CurrencyAmount
            params("currency_code").Value = nlTran.CurrencyCode
            params("currency_type").Value = nlTran.CurrencyType
            params("element1").Value = nlTran.Element1
            params("element2").Value = nlTran.Element2
            params("element3").Value = nlTran.Element3
            params("element4").Value = nlTran.Element4
            params("element5").Value = nlTran.Element5
            params("exchange_rate").Value = nlTran.ExchangeRate
            params("from_period").Value = nlTran.FromPeriod
            params("history_ref").Value = nlTran.HistoryRef
            params("journal_amount").Value = nlTran.JournalAmount
            params("journal_date").Value = nlTran.JournalDate
            params("journal_desc").Value = nlTran.JournalDesc
            params("journal_number").Value = nlTran.JournalNumber
            params("multidiv").Value = nlTran.Multidiv
            params("nl_contra").Value = nlTran.NlContra
            params("nlyear").Value = nlTran.Nlyear
            params("origin").Value = nlTran.Origin
            params("post_date").Value = nlTran.PostDate
            params("posting_code").Value = nlTran.Postingcode
            params("pre_base_amt").Value = nlTran.PreBaseAmt
            params("pre_rept_amt").Value = nlTran.PreReptAmt
            params("report_amount").Value = nlTran.ReportAmount
            params("revalue_status").Value = nlTran.RevalueStatus
            params("seq").Value = nlTran.Seq
            params("source1").Value = nlTran.Source1
            params("source2").Value = nlTran.Source2
            params("spare").Value = nlTran.Spare
            params("trans_period").Value = nlTran.TransPeriod
            params("transaction_date").Value = nlTran.TransactionDate
            params("transaction_group").Value = nlTran.TransactionGroup
            params("vat_code").Value = nlTran.VatCode
        End Sub

        ''' <summary>
        ''' Counts rows whose posting_code starts with the given code, for example "100" also counts
        ''' "1001" and "100A".
        ''' </summary>
        Public Function CountTransactions(postingCode As String) As Long Implements INLtranDAO.CountTransactions
            Dim count As Long = 0
            ' Single quotes in the code are doubled so it stays inside the quoted LIKE pattern,
            ' and the trailing % makes the match a prefix match; the count comes back in a column
            ' aliased cnt.
            Dim dsCount As DataSet = MyBase.GetData("select cnt=count(*) from " & FullTableName("nltranm") & " where posting_code like '" & Replace(postingCode, "'", "''") & "%'")

            ' If no row comes back, count stays 0.
            If dsCount.Tables(0).Rows.Count > 0 Then
                ' The cnt value is read as text and converted to Long on assignment.
                count = dsCount.Tables(0).Rows(0)("cnt").ToString()
            End If

            Return count
        End Function

        ''' <summary>
        ''' Returns every transaction with the given journal number, or with the given transaction
        ''' group when isTransactionGroup is True; if nothing matches, the result is an empty list,
        ''' not Nothing.
        ''' </summary>
        Public Overloads Function GetData(journalNo As String, isTransactionGroup As Boolean) As List(Of NLtranDTO) Implements INLtranDAO.GetData
            Dim Wsql As String = " where "
            Dim strSQL As String
            Dim textGroup As String
            Dim nlTrans As New List(Of NLtranDTO)

            ' With DA1170 on, the left join adds project_code and expense_code from nltranlkm,
            ' matched on both transaction_group and seq; nltranm rows with no matching link row
            ' are still returned.
            If ProjectConfig.DA1170 Then
                strSQL = "select t1.*, t2.project_code, t2.expense_code from " & FullTableName("nltranm") & " t1 left join " & FullTableName("nltranlkm") & " t2 on t1.transaction_group = t2.transaction_group and t1.seq = t2.seq"
                ' transaction_group is qualified with t1 because both joined tables have that
                ' column; the unqualified text in the other branch is used when there is no join.
                textGroup = " t1.transaction_group = '"
            Else
                strSQL = "select * from " & FullTableName("nltranm")
                textGroup = " transaction_group = '"
            End If

            If Not isTransactionGroup Then
                ' Trailing spaces are trimmed and quotes doubled; for example, journalNo "J1  "
                ' with isTransactionGroup False gives "... where  journal_number = 'J1'".
                strSQL = strSQL & Wsql & " journal_number = '" & journalNo.TrimEnd().Replace("'", "''") & "'"

            Else
                ' The same key is compared against transaction_group instead, using the column
                ' text chosen above.
                strSQL = strSQL & Wsql & textGroup & journalNo.TrimEnd().Replace("'", "''") & "'"
            End If

            Dim ds As DataSet = MyBase.GetData(strSQL)

            If ds.Tables(0).Rows.Count > 0 Then

                ' The guard only skips the loop; a table with zero rows would add nothing anyway.
                For Each row As DataRow In ds.Tables(0).Rows
                    nlTrans.Add(BuildDTO(row, 1))
                Next
            End If

            Return nlTrans
        End Function

        ''' <summary>
        ''' Copies one result row into a new NLtranDTO by column name. The values are assigned as
        ''' they come, so they are converted implicitly to each property's type.
        ''' </summary>
        Private Function BuildDTO(row As DataRow, type As Integer) As NLtranDTO
            Dim dto As New NLtranDTO
            'Always load base dtos
            dto.AccountCode = row("account_code").ToString.TrimEnd()
            dto.AnalysisCode1 = row("analysis_code1")
            dto.AnalysisCode2 = row("analysis_code2")
            dto.AnalysisCode3 = row("analysis_code3")
            dto.BatchReference = row("batch_reference")
            dto.CurrencyAmount = row("currency_amount")
            dto.CurrencyCode = row("currency_code")
            dto.CurrencyType = row("currency_type")
            dto.Element1 = row("element1")
            dto.Element2 = row("element2")
            dto.Element3 = row("element3")
            dto.Element4 = row("element4")
            ' DataRow looks up columns by name without regard to case when the name is not
            ' ambiguous, so "Element5", "NLYear" and "Spare" find the lower-case columns.
            dto.Element5 = row("Element5")
            dto.ExchangeRate = row("exchange_rate")
            dto.FromPeriod = row("from_period")
            dto.HistoryRef = row("history_ref")
            dto.JournalAmount = row("journal_amount")
            dto.JournalDate = row("journal_date")
            dto.JournalDesc = row("journal_desc")
            dto.JournalNumber = row("journal_number")
            dto.Multidiv = row("multidiv")
            dto.NlContra = row("nl_contra")
            dto.Nlyear = row("NLYear")
            dto.Origin = row("origin")
            dto.PostDate = row("post_date")
            dto.Postingcode = row("posting_code")
            dto.PreBaseAmt = row("pre_base_amt")
            dto.PreReptAmt = row("pre_rept_amt")
            dto.ReportAmount = row("report_amount")
            dto.RevalueStatus = row("revalue_status")
            dto.Seq = row("seq")
            dto.Source1 = row("source1")
            dto.Source2 = row("source2")
            dto.Spare = row("Spare")
            dto.TransPeriod = row("trans_period")
            dto.TransactionDate = row("transaction_date")
            dto.TransactionGroup = row("transaction_group")
            dto.VatCode = row("vat_code")

            ' These two columns exist only in the joined query from GetData, so this check must
            ' use the same flag that chose that query.
            If ProjectConfig.DA1170 Then
                dto.ProjectCode = row("project_code")
                dto.ExpRevCode = row("expense_code")
            End If


            Return dto
        End Function

        ''' <summary>
        ''' Builds an NLtranDTO from a data reader for Spring's row-mapping calls, using typed
        ''' getters per column instead of the DataRow conversions in BuildDTO.
        ''' </summary>
        Private Class NLAnalDTORowMapper(Of T As NLtranDTO)
            Implements IRowMapper(Of NLtranDTO)

            Public Function MapRow(reader As IDataReader, rowNum As Integer) As NLtranDTO Implements IRowMapper(Of NLtranDTO).MapRow

                ' DirectCast requires the reader to be a NullMappingDataReader; any other reader
                ' type throws InvalidCastException here.
                Dim dataReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
                Dim dto As New NLtranDTO

                dto.AccountCode = dataReader.GetString("account_code")
                dto.AnalysisCode1 = dataReader.GetString("analysis_code1")
                dto.AnalysisCode2 = dataReader.GetString("analysis_code2")
                dto.AnalysisCode3 = dataReader.GetString("analysis_code3")
                dto.BatchReference = dataReader.GetString("batch_reference")
                ' GetDouble is used for amounts and the rate, and GetDate for the three date
                ' columns, matching the types declared in CreateParameters.
                dto.CurrencyAmount = dataReader.GetDouble("currency_amount")
                dto.CurrencyCode = dataReader.GetString("currency_code")
                dto.CurrencyType = dataReader.GetString("currency_type")
                dto.Element1 = dataReader.GetString("element1")
                dto.Element2 = dataReader.GetString("element2")
                dto.Element3 = dataReader.GetString("element3")
                dto.Element4 = dataReader.GetString("element4")
                dto.Element5 = dataReader.GetString("Element5")
                dto.ExchangeRate = dataReader.GetDouble("exchange_rate")
                dto.FromPeriod = dataReader.GetString("from_period")
                dto.HistoryRef = dataReader.GetString("history_ref")
                dto.JournalAmount = dataReader.GetDouble("journal_amount")
                dto.JournalDate = dataReader.GetDate("journal_date")
                dto.JournalDesc = dataReader.GetString("journal_desc")
                dto.JournalNumber = dataReader.GetString("journal_number")
                dto.Multidiv = dataReader.GetString("multidiv")
                dto.NlContra = dataReader.GetString("nl_contra")
                dto.Nlyear = dataReader.GetString("NLYear")
                dto.Origin = dataReader.GetString("origin")
                dto.PostDate = dataReader.GetDate("post_date")
                dto.Postingcode = dataReader.GetString("posting_code")
                dto.PreBaseAmt = dataReader.GetDouble("pre_base_amt")
                dto.PreReptAmt = dataReader.GetDouble("pre_rept_amt")
                dto.ReportAmount = dataReader.GetDouble("report_amount")
                dto.RevalueStatus = dataReader.GetString("revalue_status")
                ' Seq is read as a string, matching its String parameter on insert.
                dto.Seq = dataReader.GetString("seq")
                dto.Source1 = dataReader.GetString("source1")
                dto.Source2 = dataReader.GetString("source2")
                dto.Spare = dataReader.GetString("Spare")
                dto.TransPeriod = dataReader.GetString("trans_period")
                dto.TransactionDate = dataReader.GetDate("transaction_date")
                dto.TransactionGroup = dataReader.GetString("transaction_group")
                dto.VatCode = dataReader.GetString("vat_code")

                ' Unlike BuildDTO, this mapper sets neither ProjectCode nor ExpRevCode and does
                ' not trim AccountCode.
                Return dto
            End Function
        End Class

    End Class

End Namespace
