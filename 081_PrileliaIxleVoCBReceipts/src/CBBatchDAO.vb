' Reads and writes cash-book batches: each CBBatchDTO is saved as rows in the cbbatchm table, with
' optional companion rows in prcbm, cbbatchgm and cbbatchem and one status row in cbbataudm. The
' inherited SaveBatch and ExecuteInsert drive the save. This class supplies the table names,
' insert statements and parameter collections, and fills the shared ParamsBat, ParamsPr, Params370
' and ParamsE collections at batch, item and detail level. Companion tables are touched only when
' PR_INSTAL is "YES" or ProjectConfig.DA0370 or DA0659 is set, and the same checks gate parameter
' filling and page numbering. Reads use a query builder plus CBBatchResultSetExtractor for whole
' batches, and direct SQL for audit rows, open batch lists, bank accounts and duplicate-item
' checks.
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL

Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports Prilelia.API.Framework.Data
Imports Spring.Data.Core
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data

''' <summary>
''' Cash-book version of FinanceBatchDAO. The table-name properties and SQL builders below are the
''' points the base class calls back into. The DA0370 and DA0659 members mirror each other for the
''' two optional companion tables.
''' </summary>
Public Class CBBatchDAO
    Inherits FinanceBatchDAO
    Implements ICBBatchDAO

    #Region "Constructor"

    Public Sub New()
        ' Registers this DAO with the base under the CB module ledger value. CInt converts the
        ' enum member to the number the base constructor receives.
        MyBase.New(CInt(ModuleLedgerEnum.CB))

    End Sub

#End Region

    ''' <summary>
    ''' Column name the base class uses when it needs the batch number of a header row.
    ''' </summary>
    Protected Overrides ReadOnly Property BatchNoField As String
        Get
            Return "batch_no"
        End Get
    End Property

    Protected Overrides ReadOnly Property TableName As String
        Get
            ' FullTableName qualifies the bare table name. Header, item and detail values for a
            ' batch all go into this one table, one row per page.
            Return MyBase.FullTableName("cbbatchm")
        End Get
    End Property

    Protected Overrides ReadOnly Property AuditTableName As String
        Get
            ' Audit table holding one status row per batch. InsertAuditData writes to it, and
            ' GetCBAudit and GetBatchesForType read from it.
            Return MyBase.FullTableName("cbbataudm")
        End Get
    End Property

    Protected Overrides ReadOnly Property ProjectTable As String
        Get
            ' Companion table written only when the PR_INSTAL setting is "YES". Its columns use
            ' batch_num, chq_num and suppcode rather than the main table's names.
            Return MyBase.FullTableName("prcbm")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0370Table As String
        Get
            ' Companion table written only when ProjectConfig.DA0370 is set. It holds per-detail
            ' base VAT and non-recoverable VAT amounts for each item.
            Return MyBase.FullTableName("cbbatchgm")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0659Table As String
        Get
            ' Companion table written only when ProjectConfig.DA0659 is set. It holds the
            ' exchange-rate values for each item.
            Return MyBase.FullTableName("cbbatchem")
        End Get
    End Property

    Protected Overrides Function CreateGetDataQueryBuilder() As FinanceBatchQueryBuilder
        ' Returns the cash-book query builder typed as the base builder, so GetBatch gets
        ' cash-book SQL through the shared BatchNo and BuildGetQuery members.
        Return MyBase.CreateQueryBuilder(Of CBBatchQueryBuilder)()

    End Function

#Region "Retrieve Records"

    ''' <summary>
    ''' Returns the whole batch as one DTO, or Nothing when the batch number is null, empty or
    ''' whitespace. No query is run in that case.
    ''' </summary>
    Public Overrides Function GetBatch(ByVal batchno As String) As FinancialBatchDTO

        Dim qb As FinanceBatchQueryBuilder = CreateGetDataQueryBuilder()

        If String.IsNullOrWhiteSpace(batchno) Then
            Return Nothing
        End If
        qb.BatchNo = batchno

        Dim sql As String = qb.BuildGetQuery()

        ' The extractor is given the version number, both configuration objects and the NLBASECURR
        ' setting before use, because it reads every row of the batch and builds one CBBatchDTO
        ' from them.
        Dim rse = New CBBatchResultSetExtractor(Me.SageConfig.Sage500Version)
        rse.SageConfig = Me.SageConfig
        rse.ProjectConfig = Me.ProjectConfig
        rse.nlBaseCurr = Me.SageConfig.GetString("NLBASECURR")

        ' QueryWithResultSetExtractor passes the whole reader to the extractor and returns its
        ' single result. Rows for items and pages are therefore folded into one object, rather
        ' than mapped one object per row.
        Dim batch = Me.AdoTemplate.QueryWithResultSetExtractor(Of CBBatchDTO)(CommandType.Text, sql, rse)

        Return batch

    End Function

#Region " Batch Builders "

    Protected Overrides Function BuildBatchDTO(ByVal row As DataRow) As Financial.IFinancialBatch
        Throw New NotImplementedException()
    End Function

    Protected Overrides Function BuildItemDTO(ByVal finBatch As IFinancialBatch, ByVal row As DataRow) As IFinancialTransItem
        Throw New NotImplementedException()
    End Function

    Protected Overrides Function BuildDetailDTO(ByVal financialTransItem As IFinancialTransItem, ByVal row As DataRow, ByVal idx As Integer) As IFinancialTransDetail
        Throw New NotImplementedException()
    End Function

#End Region

#End Region


    ''' <summary>
    ''' Counts header rows that match batch, receipt number and payer. None of the three arguments
    ''' may be Nothing, because Trim or TrimEnd is called on each. The batch number is fully
    ''' trimmed, but the other two only lose trailing spaces, so leading spaces still take part in
    ''' the match.
    ''' </summary>
    Private Function ReceiptExist(ByVal batchNo As String, ByVal receiptNo As String,
                                  ByVal payer As String) As Boolean
        ' Converting batch_no to int makes the comparison numeric, so a stored "00000012" matches
        ' an argument of "12" whatever padding either side has.
        Dim sql As String = String.Format("select count(*) from " & Me.TableName &
                                          " where convert(int,batch_no) = @batchNo" &
                                          " and cheque_no = @receiptNo" &
                                          " and supplier = @payer")

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("batchNo").Type(DbType.String).Value(batchNo.Trim)
            .Create.Name("receiptNo").Type(DbType.String).Value(receiptNo.TrimEnd())
            .Create.Name("payer").Type(DbType.String).Value(payer.TrimEnd())
        End With

        Dim count As Integer = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters()))

        Return (count > 0)
    End Function

    ''' <summary>
    ''' Forces status "E" before the base save. InsertAuditData copies Status into batchstat, and
    ''' GetBatchesForType lists batches with status E or A, so a freshly saved batch shows up there.
    ''' Any DTO other than CBBatchDTO fails the CType.
    ''' </summary>
    Public Overloads Overrides Sub SaveBatch(ByVal finBatch As FinancialBatchDTO)
        Dim cbBatch As CBBatchDTO = CType(finBatch, CBBatchDTO)
        cbBatch.Status = "E"
        MyBase.SaveBatch(cbBatch)
    End Sub


    ''' <summary>
    ''' Reads the audit row for one batch. The single parameter is declared as an 8-character
    ''' string, the same size InsertAuditData uses for batchno. QueryForObject expects exactly one
    ''' row for the batch.
    ''' </summary>
    Public Function GetCBAudit(ByVal batchno As String) As CBBatchAudDTO Implements ICBBatchDAO.GetCBAudit

        Dim sql As String
        sql = "select * from " + Me.FullTableName("cbbataudm") + " where batchno = @batchno"

        Return Me.AdoTemplate.QueryForObject(Of CBBatchAudDTO)(CommandType.Text, sql, New CBBatchAudRowMapper(), "batchno", DbType.String, 8, batchno)

    End Function


    ''' <summary>
    ''' Lists batch numbers whose audit row has status E or A and the given batch type.
    ''' InsertAuditData writes "P" for CP-ledger batches and "R" otherwise.
    ''' </summary>
    Public Overrides Function GetBatchesForType(ByVal batchType As String) As IEnumerable(Of FinancialBatchDTO)

        Dim Batches As New List(Of FinancialBatchDTO)

        Dim sql As String
        ' The header table has one row per page of a batch, so the join repeats each batch. GROUP
        ' BY batch_no collapses them to one entry per batch.
        sql = "select batch_no from " + Me.FullTableName("cbbatchm") + " t1 join " + Me.FullTableName("cbbataudm") +
              " t2 on t1.batch_no = t2.batchno where (batchstat = 'E' " & " or batchstat = 'A')" &
              " and batchtype=@batchType group by batch_no"

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        builder.Create.Name("batchType").Type(DbType.String).Value(batchType)

        Dim BatchOuts = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql,
                                                                               builder.GetParameters)

        ' An empty result, or a Nothing data set, gives an empty list, never Nothing. Each DTO
        ' carries only its batch number (see BuildDTO).
        If BatchOuts IsNot Nothing AndAlso BatchOuts.Tables(0).Rows.Count > 0 Then

            For Each row As DataRow In BatchOuts.Tables(0).Rows
                Batches.Add(BuildDTO(row))
            Next

        End If

        Return Batches

    End Function

    ''' <summary>
    ''' Formats the page counter once and stamps it on every active parameter collection before the
    ''' base runs the inserts for that page. Each companion collection is written under the same
    ''' gate used when filling it, so a disabled table's parameters are left alone.
    ''' </summary>
    Protected Overrides Sub ExecuteInsert(ByVal pageCnt As Integer)
        Dim pageNo As String = FormatPageNo(pageCnt)
        ParamsBat("@page_no").Value = pageNo

        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            ParamsPr("@page_num").Value = pageNo
        End If

        If Me.ProjectConfig.DA0370 Then
            Params370("@page_no").Value = pageNo
        End If

        If Me.ProjectConfig.DA0659 Then
            ParamsE("@page_no").Value = pageNo
        End If

        MyBase.ExecuteInsert(pageCnt)

    End Sub


    ''' <summary>
    ''' Returns the first batch number holding the given supplier and cheque number, trailing spaces
    ''' removed, or Nothing when none match. With an empty or null checkBatch, every batch is
    ''' searched.
    ''' </summary>
    Public Overrides Function ItemExistsOnBatch(ByVal accountNo As String,
                                                ByVal itemNo As String,
                                                ByVal checkBatch As String,
                                                ByVal excludeBatch As Boolean) As String
        Dim sqlGetBatch = "select batch_no" &
                          " from " & FullTableName("cbbatchm") &
                          " where supplier=@accountNo And cheque_no=@itemNo "

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("accountNo").Type(DbType.String).Value(accountNo)
            .Create.Name("itemNo").Type(DbType.String).Value(itemNo)

            ' With excludeBatch True the search skips checkBatch, which finds the same item on
            ' another batch. With False it is limited to checkBatch. For example, an item held
            ' only on batch "00000005", checked with "00000005" and excludeBatch True, gives
            ' Nothing.
            If Not String.IsNullOrEmpty(checkBatch) Then
                If excludeBatch Then
                    sqlGetBatch += " and batch_no <> @checkBatch"
                Else
                    sqlGetBatch += " and batch_no = @checkBatch"
                End If
                ' The checkBatch parameter is added only when the clause that uses it is appended,
                ' so the SQL text and the parameter list stay in step.
                .Create.Name("checkBatch").Type(DbType.String).Value(checkBatch)

            End If

        End With

        Dim batch As DataSet
        batch = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sqlGetBatch,
                                                                       builder.GetParameters)

        If batch.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else
            ' Only the first row is read. The query has no ORDER BY, so when several batches hold
            ' the item, the database decides which one is returned.
            Return batch.Tables(0).Rows(0).Field(Of String)(0).TrimEnd
        End If

    End Function


    ''' <summary>
    ''' Builds a DTO holding only the batch number. TrimEnd removes the padding of the fixed-width
    ''' column.
    ''' </summary>
    Private Function BuildDTO(ByVal row As DataRow) As CBBatchDTO

        Dim CBBatchOut As New CBBatchDTO

        CBBatchOut.BatchNo = row("batch_no").ToString.TrimEnd

        Return CBBatchOut

    End Function

    ''' <summary>
    ''' Loads every bank account from cbbankm through the base GetData helper, with no filter. It
    ''' returns an empty list when the table has no rows.
    ''' </summary>
    Public Function GetAccounts() As List(Of CBBankDTO) Implements ICBBatchDAO.GetAccounts

        Dim Accounts As New List(Of CBBankDTO)

        Dim sql As String
        sql = "select account,name from " + Me.FullTableName("cbbankm")

        Dim rs As DataSet
        rs = MyBase.GetData(sql)

        If rs.Tables(0).Rows.Count > 0 Then

            For Each row As DataRow In rs.Tables(0).Rows
                Accounts.Add(BuildAccountsDTO(row))
            Next

        End If

        Return Accounts

    End Function

    Private Function BuildAccountsDTO(ByVal row As DataRow) As CBBankDTO

        Dim CBAccountsOut As New CBBankDTO

        ' Both columns are padded in storage, so trailing spaces are removed before they reach the
        ' DTO.
        CBAccountsOut.Account = row("account").ToString.TrimEnd
        CBAccountsOut.Name = row("name").ToString.TrimEnd

        Return CBAccountsOut

    End Function

    ''' <summary>
    ''' Reports whether the project companion table already has rows for the batch. The batch is
    ''' matched on the batch_num column used by that table, after trimming the argument on both
    ''' sides.
    ''' </summary>
    Private Function ExistPRINSTALL(ByVal batchno As String) As Boolean

        Dim sql As New System.Text.StringBuilder
        sql.Append(String.Format("select count(*) from " & Me.FullTableName("prcbm") &
                                 " where batch_num = @batchno"))
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        builder.Create.Name("batchno").Type(DbType.String).Value(batchno.Trim)
        Dim count As Integer = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql.ToString(), builder.GetParameters()))
        Return (count > 0)

    End Function

    ''' <summary>
    ''' Reports whether the DA0370 companion table already has rows for the batch number, after
    ''' trimming it.
    ''' </summary>
    Private Function ExistDA0370(ByVal batchno As String) As Boolean

        Dim sql As New System.Text.StringBuilder
        sql.Append(String.Format("select count(*) from " & Me.FullTableName("cbbatchgm") &
                                 " where batch_no = @batchno"))
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        builder.Create.Name("batchno").Type(DbType.String).Value(batchno.Trim)
        Dim count As Integer = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql.ToString(), builder.GetParameters()))
        Return (count > 0)

    End Function


    ''' <summary>
    ''' Reports whether the DA0659 companion table already has rows for the batch number, after
    ''' trimming it.
    ''' </summary>
    Private Function ExistDA0659(ByVal batchno As String) As Boolean
        Dim sql As New System.Text.StringBuilder
        sql.Append(String.Format("select count(*) from " & Me.FullTableName("cbbatchem") &
                                 " where batch_no = @batchno"))
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        builder.Create.Name("batchno").Type(DbType.String).Value(batchno.Trim)
        Dim count As Integer = CInt(AdoTemplate.ExecuteScalar(CommandType.Text, sql.ToString(), builder.GetParameters()))
        Return (count > 0)
    End Function


    ''' <summary>
    ''' Builds the header insert using positional ? markers, unlike the named @ markers in the other
    ''' insert statements. The column list, the markers and the order in which CreateParameters adds
    ''' parameters must therefore stay aligned. The base list names 107 columns. Adding or moving a
    ''' column means changing all three in the same position.
    ''' </summary>
    Protected Overrides Function InsertSQL() As String
        Dim noValues As String
        Dim values As String

        noValues = "INSERT INTO " + FullTableName("cbbatchm") + "( " &
                   "account," &
                   "account_no," &
                   "address1," &
                   "address2," &
                   "address3," &
                   "address4," &
                   "amount01," &
                   "amount02," &
                   "amount03," &
                   "amount04," &
                   "amount05," &
                   "amount06," &
                   "amount07," &
                   "amount08," &
                   "amount09," &
                   "amount10," &
                   "analysis1," &
                   "analysis2," &
                   "analysis3," &
                   "bank_branch," &
                   "bank_name," &
                   "batch_no," &
                   "cbyear," &
                   "cheque_no," &
                   "dated," &
                   "effective_date," &
                   "gorv01," &
                   "gorv02," &
                   "gorv03," &
                   "gorv04," &
                   "gorv05," &
                   "gorv06," &
                   "gorv07," &
                   "gorv08," &
                   "gorv09," &
                   "gorv10," &
                   "kind," &
                   "name," &
                   "narrative01," &
                   "narrative02," &
                   "narrative03," &
                   "narrative04," &
                   "narrative05," &
                   "narrative06," &
                   "narrative07," &
                   "narrative08," &
                   "narrative09," &
                   "narrative10," &
                   "nl_codes01," &
                   "nl_codes02," &
                   "nl_codes03," &
                   "nl_codes04," &
                   "nl_codes05," &
                   "nl_codes06," &
                   "nl_codes07," &
                   "nl_codes08," &
                   "nl_codes09," &
                   "nl_codes10," &
                   "page_no," &
                   "pay_type," &
                   "period," &
                   "post_period," &
                   "posted_ind," &
                   "sort_code," &
                   "supplier," &
                   "total_amount," &
                   "vat_age01," &
                   "vat_age02," &
                   "vat_age03," &
                   "vat_age04," &
                   "vat_age05," &
                   "vat_age06," &
                   "vat_age07," &
                   "vat_age08," &
                   "vat_age09," &
                   "vat_age10," &
                   "vat_codes01," &
                   "vat_codes02," &
                   "vat_codes03," &
                   "vat_codes04," &
                   "vat_codes05," &
                   "vat_codes06," &
                   "vat_codes07," &
                   "vat_codes08," &
                   "vat_codes09," &
                   "vat_codes10," &
                   "vat_ind," &
                   "vatable_amt01," &
                   "vatable_amt02," &
                   "vatable_amt03," &
                   "vatable_amt04," &
                   "vatable_amt05," &
                   "vatable_amt06," &
                   "vatable_amt07," &
                   "vatable_amt08," &
                   "vatable_amt09," &
                   "vatable_amt10," &
                   "vatcode01," &
                   "vatcode02," &
                   "vatcode03," &
                   "vatcode04," &
                   "vatcode05," &
                   "vatcode06," &
                   "vatcode07," &
                   "vatcode08," &
                   "vatcode09," &
                   "vatcode10"

        ' The two extra address columns are appended last, when the configured version is 8 or
        ' higher. That matches CreateParameters adding address5 and address6 after every other
        ' parameter.
        If MyBase.SageConfig.Sage500Version >= 8 Then
            noValues += ",address5," &
                        "address6"
        End If

        noValues += ")"

        values = " VALUES ( " &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?" & _
                 " ," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?" & _
                 " ," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?," &
                 "?"

        ' Adds the two markers for address5 and address6 under the same version test as the column
        ' list, keeping column and marker counts equal.
        If MyBase.SageConfig.Sage500Version >= 8 Then
            values += ",?,?"
        End If

        values += ")"

        Return noValues + values

    End Function

    ''' <summary>
    ''' Parameters for the project companion insert. The names match the @ markers in InsertPrSQL.
    ''' The sizes are declared here, and the values are filled later by SetBatchParameters,
    ''' SetItemParameters, SetDetailParameters and ExecuteInsert.
    ''' </summary>
    Protected Overrides Function CreatePRParameters() As IDbParameters

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("batch_num").Type(DbType.String).Size(8)

            .Create.Name("chq_num").Type(DbType.String).Size(10)


            ' Creates expcodeNN and jobcodeNN for NN from 01 to 10. These are the suffixes
            ' SetDetailParameters builds from the detail index with the "00" format.
            For i As Integer = 1 To 10
                Dim fname As String = "expcode" & i.ToString("00")
                .Create.Name(fname).Type(DbType.String).Size(20)
                fname = "jobcode" & i.ToString("00")
                .Create.Name(fname).Type(DbType.String).Size(20)
            Next
            .Create.Name("page_num").Type(DbType.String).Size(6)
            .Create.Name("suppcode").Type(DbType.String).Size(8)

        End With

        Return builder.GetParameters()

    End Function

    ''' <summary>
    ''' Parameters for the DA0370 insert. The ten base_vat_amountNN and ten non_recov_vatNN slots
    ''' are filled one detail at a time by SetDetailParameters. Batch, cheque, supplier, register
    ''' and page values come from the batch-level and item-level setters.
    ''' </summary>
    Protected Overrides Function CreateDA0370Parameters() As IDbParameters

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            For i As Integer = 1 To 10
                .Create.Name("base_vat_amount" & i.ToString("00")).Type(DbType.Double)
            Next

            .Create.Name("batch_no").Type(DbType.String).Size(8)

            .Create.Name("cheque_no").Type(DbType.String).Size(10)

            For i As Integer = 1 To 10
                .Create.Name("non_recov_vat" & i.ToString("00")).Type(DbType.Double)
            Next

            .Create.Name("page_no").Type(DbType.String).Size(6)

            .Create.Name("supplier").Type(DbType.String).Size(8)

            .Create.Name("vat_register").Type(DbType.String).Size(3)

        End With

        Return builder.GetParameters()

    End Function

    ''' <summary>
    ''' Parameters for the DA0659 insert. SetBatchParameters fills the batch number, and
    ''' SetItemDA0659Parameters and ExecuteInsert fill the rest.
    ''' </summary>
    Protected Overrides Function CreateDA0659Parameters() As IDbParameters

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("batch_no").Type(DbType.String).Size(8)

            .Create.Name("cheque_no").Type(DbType.String).Size(10)

            .Create.Name("supplier").Type(DbType.String).Size(8)

            .Create.Name("exrate1").Type(DbType.Double).Size(10)

            .Create.Name("exrate2").Type(DbType.Double).Size(10)

            .Create.Name("exop1").Type(DbType.String).Size(1)

            .Create.Name("exop2").Type(DbType.String).Size(1)

            .Create.Name("page_no").Type(DbType.String).Size(6)

        End With

        Return builder.GetParameters()

    End Function

    ''' <summary>
    ''' Parameter collection for the header insert. Because InsertSQL binds by position, the order
    ''' of the Create calls here must follow its column list exactly.
    ''' </summary>
    Protected Overrides Function CreateParameters() As IDbParameters

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("account").Type(DbType.String).Size(16)

            .Create.Name("account_no").Type(DbType.String).Size(20)

            .Create.Name("address1").Type(DbType.String).Size(30)

            .Create.Name("address2").Type(DbType.String).Size(30)

            .Create.Name("address3").Type(DbType.String).Size(30)

            .Create.Name("address4").Type(DbType.String).Size(30)


            ' Ten amount slots, amount01 to amount10. Each holds one detail line, so a page of the
            ' header table carries at most ten details.
            For i As Integer = 1 To 10
                .Create.Name("amount" & i.ToString("00")).Type(DbType.Double).Size(10)
            Next
            .Create.Name("analysis1").Type(DbType.String).Size(10)

            .Create.Name("analysis2").Type(DbType.String).Size(10)

            .Create.Name("analysis3").Type(DbType.String).Size(10)

            .Create.Name("bank_branch").Type(DbType.String).Size(30)

            .Create.Name("bank_name").Type(DbType.String).Size(30)

            .Create.Name("batch_no").Type(DbType.String).Size(8)

            .Create.Name("cbyear").Type(DbType.String).Size(4)

            .Create.Name("cheque_no").Type(DbType.String).Size(10)

            ' Both dates are created as DbType.Date. SetItemParameters refuses items missing
            ' either one before assigning them.
            .Create.Name("dated").Type(DbType.Date).Size(8)

            .Create.Name("effective_date").Type(DbType.Date).Size(8)


            For i As Integer = 1 To 10
                .Create.Name("gorv" & i.ToString("00")).Type(DbType.String).Size(1)
            Next
            .Create.Name("kind").Type(DbType.String).Size(1)

            .Create.Name("name").Type(DbType.String).Size(30)


            For i As Integer = 1 To 10
                .Create.Name("narrative" & i.ToString("00")).Type(DbType.String).Size(20)
            Next
            For i As Integer = 1 To 10
                .Create.Name("nl_codes" & i.ToString("00")).Type(DbType.String).Size(16)

            Next
            .Create.Name("page_no").Type(DbType.String).Size(6)

            .Create.Name("pay_type").Type(DbType.String).Size(1)

            .Create.Name("period").Type(DbType.String).Size(2)

            .Create.Name("post_period").Type(DbType.String).Size(32)

            .Create.Name("posted_ind").Type(DbType.String).Size(32)

            .Create.Name("sort_code").Type(DbType.String).Size(8)

            .Create.Name("supplier").Type(DbType.String).Size(8)

            .Create.Name("total_amount").Type(DbType.String).Size(32)


            For i As Integer = 1 To 10
                .Create.Name("vat_age" & i.ToString("00")).Type(DbType.Double).Size(10)
            Next
            For i As Integer = 1 To 10
                .Create.Name("vat_codes" & i.ToString("00")).Type(DbType.String).Size(1)
            Next
            .Create.Name("vat_ind").Type(DbType.String).Size(1)


            For i As Integer = 1 To 10
                .Create.Name("vatable_amt" & i.ToString("00")).Type(DbType.Double).Size(10)

            Next
            For i As Integer = 1 To 10
                .Create.Name("vatcode" & i.ToString("00")).Type(DbType.String).Size(3)
            Next

            ' address5 and address6 exist only when the configured version is 8 or higher.
            ' SetItemParameters writes them under the same test, so it never looks up a parameter
            ' that was not created.
            If MyBase.SageConfig.Sage500Version >= 8 Then
                .Create.Name("address5").Type(DbType.String).Size(30)
                .Create.Name("address6").Type(DbType.String).Size(30)
            End If

        End With

        Return builder.GetParameters()

    End Function

    ''' <summary>
    ''' Fills the values shared by every row of the batch. The batch number is copied into each
    ''' enabled companion collection so their rows link back to the header.
    ''' </summary>
    Protected Overrides Sub SetBatchParameters(ByVal finBatch As IFinancialBatch)

        Dim cbBatch As CBBatchDTO = CType(finBatch, CBBatchDTO)

        With cbBatch
            ParamsBat("@batch_no").Value = .BatchNo
            ParamsBat("@account").Value = .Account.GetValueOrDefault
            ' "P" for CP-ledger batches and "R" for all others. InsertAuditData applies the same
            ' rule to batchtype, so the header kind and the audit type agree.
            ParamsBat("@kind").Value = If(.ModuleLedger = ModuleLedgerEnum.CP, "P", "R")
            ParamsBat("@pay_type").Value = .PaymentType.GetValueOrDefault
            ' SetItemParameters assigns @total_amount again with the item's gross total, so
            ' whichever of the two runs later decides the stored value.
            ParamsBat("@total_amount").Value = .ItemsTotal
        End With

        If Me.ProjectConfig.DA0370 Then
            Params370("@batch_no").Value = cbBatch.BatchNo
        End If

        If Me.ProjectConfig.DA0659 Then
            ParamsE("@batch_no").Value = cbBatch.BatchNo
        End If

        If (SageConfig.GetString("PR_INSTAL") = "YES") Then
            ParamsPr("@batch_num").Value = cbBatch.BatchNo
        End If

    End Sub

    ''' <summary>
    ''' Fills the item-level DA0370 values. A VATRegister of Nothing is stored as an empty string
    ''' rather than passed through.
    ''' </summary>
    Private Sub SetItemDA0370Parameters(ByVal cbItem As CBItemDTO, ByVal pageno As Integer)

        Params370("@cheque_no").Value = cbItem.ItemNo.GetValueOrDefault
        Params370("@supplier").Value = cbItem.Account.GetValueOrDefault

        If cbItem.VATRegister IsNot Nothing Then
            Params370("@vat_register").Value = cbItem.VATRegister.GetValueOrDefault
        Else
            Params370("@vat_register").Value = ""
        End If
        Params370("@page_no").Value = MyBase.FormatPageNo(pageno)

    End Sub

    Private Sub SetItemDA0659Parameters(ByVal cbItem As CBItemDTO, ByVal pageno As Integer)

        ParamsE("@cheque_no").Value = cbItem.ItemNo.GetValueOrDefault
        ParamsE("@supplier").Value = cbItem.Account.GetValueOrDefault
        ' Only the first rate and operator come from the item's bank-to-base conversion, so
        ' BankBaseCurrConv must be set on the item. The second pair is always written as 0 and an
        ' empty string.
        ParamsE("@exrate1").Value = cbItem.BankBaseCurrConv.ExchangeRate
        ParamsE("@exrate2").Value = 0
        ParamsE("@exop1").Value = cbItem.BankBaseCurrConv.ConversionOperator
        ParamsE("@exop2").Value = ""

        ParamsE("@page_no").Value = MyBase.FormatPageNo(pageno)

    End Sub

    ''' <summary>
    ''' Fills the item-level header values and the item part of each enabled companion collection
    ''' for the given page.
    ''' </summary>
    Protected Overrides Sub SetItemParameters(ByVal transItem As IFinancialTransItem, ByVal pageNo As Integer)

        Dim cbItem As CBItemDTO = CType(transItem, CBItemDTO)

        'Batch params
        With cbItem
            ' Both dates are checked before any parameter is written, so a rejected item leaves
            ' the shared collections exactly as they were.
            If Not .Dated.HasValue Then
                Throw New Spring.Core.MethodInvocationException("Dated property is nothing")
            End If
            If Not .EffectiveDate.HasValue Then
                Throw New Spring.Core.MethodInvocationException("EffectiveDate property is nothing")
            End If

            ParamsBat("@page_no").Value = FormatPageNo(pageNo)
            ' Bank details are written only for CP-ledger batches whose item has an AccountDTO. In
            ' every other case they are blanked rather than skipped, so the shared ParamsBat
            ' collection never keeps a previous item's bank details.
            If transItem.Batch.ModuleLedger = ModuleLedgerEnum.CP AndAlso .AccountDTO IsNot Nothing Then
                ParamsBat("@account_no").Value = .AccountDTO.BankAccountNo.GetValueOrDefault
                ParamsBat("@bank_name").Value = .AccountDTO.BankName.GetValueOrDefault
                ParamsBat("@bank_branch").Value = .AccountDTO.BankBranch.GetValueOrDefault
                ParamsBat("@sort_code").Value = .AccountDTO.SortCode.GetValueOrDefault
            Else
                ParamsBat("@account_no").Value = String.Empty
                ParamsBat("@bank_name").Value = String.Empty
                ParamsBat("@bank_branch").Value = String.Empty
                ParamsBat("@sort_code").Value = String.Empty
            End If

            ParamsBat("@address1").Value = .Address1.GetValueOrDefault
            ParamsBat("@address2").Value = .Address2.GetValueOrDefault
            ParamsBat("@address3").Value = .Address3.GetValueOrDefault
            ParamsBat("@address4").Value = .Address4.GetValueOrDefault

            If MyBase.SageConfig.Sage500Version >= 8 Then
                ParamsBat("@address5").Value = cbItem.Address5.GetValueOrDefault
                ParamsBat("@address6").Value = cbItem.Address6.GetValueOrDefault
            End If

            ParamsBat("@analysis1").Value = .AnalysisCodes.Code1.GetValueOrDefault
            ParamsBat("@analysis2").Value = .AnalysisCodes.Code2.GetValueOrDefault
            ParamsBat("@analysis3").Value = .AnalysisCodes.Code3.GetValueOrDefault

            ParamsBat("@cbyear").Value = .TransYear.GetValueOrDefault
            '*************PAGE SET ABOVE 
            ParamsBat("@cheque_no").Value = cbItem.ItemNo.GetValueOrDefault
            ParamsBat("@dated").Value = .Dated.Value
            ParamsBat("@effective_date").Value = .EffectiveDate.Value
            ParamsBat("@name").Value = cbItem.Name.GetValueOrDefault
            ParamsBat("@period").Value = .TransPeriod.GetValueOrDefault

            ' post_period receives the same transaction period as period, and posted_ind is
            ' written empty.
            ParamsBat("@post_period").Value = .TransPeriod.GetValueOrDefault
            ParamsBat("@posted_ind").Value = ""

            ParamsBat("@supplier").Value = cbItem.Account.GetValueOrDefault
            ParamsBat("@vat_ind").Value = ""

            ' Overwrites the batch total set in SetBatchParameters with this item's gross total.
            ParamsBat("@total_amount").Value = .CurrencyGrossItemTotal
        End With

        'Project table parameters
        If (SageConfig.GetString("PR_INSTAL") = "YES") Then
            ParamsPr("@chq_num").Value = cbItem.ItemNo.GetValueOrDefault
            ParamsPr("@suppcode").Value = cbItem.Account.GetValueOrDefault
            ParamsPr("@page_num").Value = MyBase.FormatPageNo(pageNo)
        End If

        If ProjectConfig.DA0370 Then
            SetItemDA0370Parameters(cbItem, pageNo)
        End If

        If ProjectConfig.DA0659 Then
            SetItemDA0659Parameters(cbItem, pageNo)
        End If

    End Sub

    Protected Overrides Sub SetDetailParameters(ByVal finDetails As IFinancialTransDetail, ByVal pageNo As Integer, ByVal idx As Integer)

        Dim cbDetails As CBDetailDTO = CType(finDetails, CBDetailDTO)

        Dim i As String = idx.ToString("00")

        With cbDetails
            ' Missing numeric values become 0 through GetValueOrDefault(0), rather than being
            ' passed as null.
            ParamsBat("@amount" & i).Value = .LocalValue.GetValueOrDefault(0)
            ParamsBat("@gorv" & i).Value = .GoodsVATIndicator.GetValueOrDefault
            ParamsBat("@narrative" & i).Value = .Description.GetValueOrDefault
            ParamsBat("@nl_codes" & i).Value = .NominalCode.GetValueOrDefault
            ParamsBat("@vat_age" & i).Value = .VATPercentage.GetValueOrDefault(0)
            ' vat_codes and vatable_amt are always written as an empty string and 0, whatever the
            ' detail holds.
            ParamsBat("@vat_codes" & i).Value = ""
            ParamsBat("@vatable_amt" & i).Value = 0
            ParamsBat("@vatcode" & i).Value = .VATCode.GetValueOrDefault

            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                ParamsPr("@expcode" & i).Value = .ExpRevCode.GetValueOrDefault
                ParamsPr("@jobcode" & i).Value = .ProjectCode.GetValueOrDefault
            End If
        End With

        If ProjectConfig.DA0370 Then
            Dim baseGrossAmount As Double = 0.0

            ' Only VAT lines (indicator "V") carry their bank-currency value into base_vat_amount.
            ' Goods lines store 0. For example, detail 2 as a VAT line worth 17.5 gives
            ' @base_vat_amount02 = 17.5, while a goods line in that slot gives 0.
            If cbDetails.GoodsVATIndicator = "V" Then
                baseGrossAmount = cbDetails.BankCurrencyValue.Value
            End If

            Params370("@base_vat_amount" & i).Value = baseGrossAmount
            Params370("@non_recov_vat" & i).Value = cbDetails.LocalNonRecoverableVAT.GetValueOrDefault()
        End If

    End Sub

    Protected Overrides Function CreateBlankDetail() As IFinancialTransDetail
        ' Supplies the cash-book detail type whenever the base asks for an empty detail.
        Return New CBDetailDTO()
    End Function

    ''' <summary>
    ''' The project insert uses named markers, so each @ name here must match a parameter created in
    ''' CreatePRParameters.
    ''' </summary>
    Protected Overrides Function InsertPrSQL() As String

        Return "INSERT INTO " + FullTableName("prcbm") + " ( batch_num," &
               "chq_num," &
               "expcode01," &
               "expcode02," &
               "expcode03," &
               "expcode04," &
               "expcode05," &
               "expcode06," &
               "expcode07," &
               "expcode08," &
               "expcode09," &
               "expcode10," &
               "jobcode01," &
               "jobcode02," &
               "jobcode03," &
               "jobcode04," &
               "jobcode05," &
               "jobcode06," &
               "jobcode07," &
               "jobcode08," &
               "jobcode09," &
               "jobcode10," &
               "page_num," &
               "suppcode)" & _
               " VALUES (" & _
               " @batch_num," &
               "@chq_num," &
               "@expcode01," &
               "@expcode02," &
               "@expcode03," &
               "@expcode04," &
               "@expcode05," &
               "@expcode06," &
               "@expcode07," &
               "@expcode08," &
               "@expcode09," &
               "@expcode10," &
               "@jobcode01," &
               "@jobcode02," &
               "@jobcode03," &
               "@jobcode04," &
               "@jobcode05," &
               "@jobcode06," &
               "@jobcode07," &
               "@jobcode08," &
               "@jobcode09," &
               "@jobcode10," &
               "@page_num," &
               "@suppcode)"

    End Function

    Protected Overrides Function InsertSqlDA370() As String
        ' Column and marker names match the parameters created in CreateDA0370Parameters,
        ' including the ten numbered base VAT and non-recoverable VAT slots.
        Return "INSERT INTO " + FullTableName("cbbatchgm") + " (  " & _
                                                              "base_vat_amount01," & _
                                                              "base_vat_amount02," & _
                                                              "base_vat_amount03," & _
                                                              "base_vat_amount04," & _
                                                              "base_vat_amount05," & _
                                                              "base_vat_amount06," & _
                                                              "base_vat_amount07," & _
                                                              "base_vat_amount08," & _
                                                              "base_vat_amount09," & _
                                                              "base_vat_amount10," & _
                                                              "batch_no," & _
                                                              "cheque_no," & _
                                                              "non_recov_vat01," & _
                                                              "non_recov_vat02," & _
                                                              "non_recov_vat03," & _
                                                              "non_recov_vat04," & _
                                                              "non_recov_vat05," & _
                                                              "non_recov_vat06," & _
                                                              "non_recov_vat07," & _
                                                              "non_recov_vat08," & _
                                                              "non_recov_vat09," & _
                                                              "non_recov_vat10," & _
                                                              "page_no," & _
                                                              "supplier," & _
                                                              "vat_register" & _
                                                              ")" & _
                                                              " VALUES ( " & _
                                                              " @base_vat_amount01," & _
                                                              "@base_vat_amount02," & _
                                                              "@base_vat_amount03," & _
                                                              "@base_vat_amount04," & _
                                                              "@base_vat_amount05," & _
                                                              "@base_vat_amount06," & _
                                                              "@base_vat_amount07," & _
                                                              "@base_vat_amount08," & _
                                                              "@base_vat_amount09," & _
                                                              "@base_vat_amount10," & _
                                                              "@batch_no," & _
                                                              "@cheque_no," & _
                                                              "@non_recov_vat01," & _
                                                              "@non_recov_vat02," & _
                                                              "@non_recov_vat03," & _
                                                              "@non_recov_vat04," & _
                                                              "@non_recov_vat05," & _
                                                              "@non_recov_vat06," & _
                                                              "@non_recov_vat07," & _
                                                              "@non_recov_vat08," & _
                                                              "@non_recov_vat09," & _
                                                              "@non_recov_vat10," & _
                                                              "@page_no," & _
                                                              "@supplier," & _
                                                              "@vat_register" & _
                                                              ")"
    End Function

    Protected Overrides Function InsertSQLDA0659() As String

        ' Named markers matching CreateDA0659Parameters: one row per item holding two rate and
        ' operator pairs and the page number.
        Return "INSERT INTO " + FullTableName("cbbatchem") + " (" &
               "batch_no, " &
               "cheque_no, " &
               "supplier,  " &
               "exrate1, " &
               "exrate2, " &
               "exop1, " &
               "exop2," &
               "page_no)" & _
               " VALUES (" &
               " @batch_no, " &
               "@cheque_no, " &
               "@supplier,  " &
               "@exrate1, " &
               "@exrate2, " &
               "@exop1, " &
               "@exop2, " &
               "@page_no)"

    End Function

    ''' <summary>
    ''' Writes one audit row for the batch, holding its number, type ("P" for CP, otherwise "R") and
    ''' status. When saved through SaveBatch, the status is "E". The spare column is written empty.
    ''' </summary>
    Protected Overrides Sub InsertAuditData(ByVal financialBatch As IFinancialBatch)

        Dim cbBatch As CBBatchDTO = CType(financialBatch, CBBatchDTO)
        Dim sqlInsertAud As String = "INSERT INTO " + FullTableName("cbbataudm") + " ( batchno, batchtype," & _
                                     " batchstat, spare)"
        Dim sqlValues As String = " VALUES ( @batchno, @batchtype," & _
                                  " @batchstat, @spare)"

        Dim sql As String = sqlInsertAud + sqlValues

        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("batchno").Type(DbType.String).Size(8).Value(cbBatch.BatchNo)
            .Create.Name("batchtype").Type(DbType.String).Size(1).Value(If(cbBatch.ModuleLedger = ModuleLedgerEnum.CP, "P", "R"))
            .Create.Name("batchstat").Type(DbType.String).Size(1).Value(cbBatch.Status)
            .Create.Name("spare").Type(DbType.String).Size(8).Value("")
        End With

        ' ExecuteScalar runs the INSERT, and its return value is ignored.
        AdoTemplate.ExecuteScalar(CommandType.Text, sql, builder.GetParameters())

    End Sub

    Private Sub SetParametersForAudit(ByVal params As IDbParameters,
                                      ByVal cbBatch As CBBatchDTO)
        With cbBatch
            params("@batchtype").Value = .BatchNo
            params("@batchtype").Value = .BatchNo
            params("@batchstat").Value = .Status.GetValueOrDefault
        End With
    End Sub

    ''' <summary>
    ''' Row mapper used by GetCBAudit to turn an audit row into a CBBatchAudDTO.
    ''' </summary>
    Private Class CBBatchAudRowMapper
        Implements IRowMapper(Of CBBatchAudDTO)

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As CBBatchAudDTO Implements IRowMapper(Of CBBatchAudDTO).MapRow

            ' Relies on the template supplying a NullMappingDataReader, whose name-based GetString
            ' reads each column. Any other reader type makes this CType fail.
            Dim rdr As NullMappingDataReader = CType(reader, NullMappingDataReader)

            Dim audObj As New CBBatchAudDTO With {
                    .BatchNo = rdr.GetString("batchno"),
                    .Status = rdr.GetString("batchstat"),
                    .Type = rdr.GetString("batchtype")
                    }

            Return audObj

        End Function

    End Class

End Class
