' Stores and reads purchase-ledger invoice batches in the plinvm table and in optional side
' tables, building on FinanceBatchDAO. Saving starts in SaveBatch. It builds the DA1173 statement
' and parameters, resets the running line counter and optionally writes DA0904 item extensions,
' then hands the batch to the base class. SetBatchParameters, SetItemParameters and
' SetDetailParameters fill the shared parameter sets ParamsBat, ParamsPr, Params370, ParamsE and
' Params1173, and ExecuteInsert then writes one row per page into each active table. The
' ProjectConfig flags, the PR_INSTAL setting and Sage500Version decide which side tables and
' columns take part, and the same tests guard the SQL text, the parameter lists and the value
' setting, so the three stay in step. Reading goes through GetBatch, which loads a batch with a
' result-set extractor and then overlays per-line analysis codes from planalm; the other queries
' look up existing items, references and batch numbers.
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data.Common
Imports Spring.Data.Core
Imports Spring.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Common

Public Class PLInvoiceBatchDAO : Inherits FinanceBatchDAO : Implements IPLInvoiceBatchDAO

    Private _CurrencyFactory As ICurrencyFactory
    ''' <summary>
    ''' Parameter set for the plinvpsm insert. SaveBatch rebuilds it for every save,
    ''' SetBatchParameters and SetItemParameters fill it, and ExecuteInsert runs it only when
    ''' ProjectConfig.DA1173 is on.
    ''' </summary>
    Protected Params1173 As IDbParameters
    ''' <summary>
    ''' Insert statement for plinvpsm, paired with Params1173. Its @-named placeholders must match
    ''' the names created in CreateParametersDA1173.
    ''' </summary>
    Protected InsSQL1173 As String

    ''' <summary>
    ''' Running count of detail lines across all items of the current save. SaveBatch sets it to
    ''' zero, and SetItemParameters adds each item's line count before writing it back to plinvm.
    ''' </summary>
    Private lastLine As Integer
    Private currentLine As Integer
    Protected ceraCode As CE.CeracodeDTO
    Protected totalRetentionAmount As Decimal


    Public Property CurrencyFactory() As ICurrencyFactory
        Get
            Return _CurrencyFactory
        End Get
        Set(ByVal value As ICurrencyFactory)
            _CurrencyFactory = value
        End Set
    End Property

    ''' <summary>
    ''' Used only by InsertAuditData. It is dereferenced without a Nothing check, so it must be
    ''' injected before a batch is saved.
    ''' </summary>
    Private _PLInvoiceAuditDAO As IPLInvoiceAuditDAO
    Public Property PLInvoiceAuditDAO() As IPLInvoiceAuditDAO
        Get
            Return _PLInvoiceAuditDAO
        End Get
        Set(ByVal value As IPLInvoiceAuditDAO)
            _PLInvoiceAuditDAO = value
        End Set
    End Property

    Private _DA0904ExtensionDAO As IDA0904ExtensionDAO
    Public Property DA0904ExtensionDAO() As IDA0904ExtensionDAO
        Get
            Return _DA0904ExtensionDAO
        End Get
        Set(ByVal value As IDA0904ExtensionDAO)
            _DA0904ExtensionDAO = value
        End Set
    End Property


    ''' <summary>
    ''' Receives one Insert per invoice from SaveDA0904 and one Delete per batch from
    ''' DeleteDA0904Table, and only when ProjectConfig.DA0904 is on. It must be set before those
    ''' paths run.
    ''' </summary>
    Private _PLItemExtDAO As IPLItemExtDAO
    Public Property PLItemExtDAO() As IPLItemExtDAO
        Get
            Return _PLItemExtDAO
        End Get
        Set(ByVal value As IPLItemExtDAO)
            _PLItemExtDAO = value
        End Set
    End Property


    ''' <summary>
    ''' Target of the planalm analysis-code rows written from SetDetailParameters. It is called
    ''' during parameter setup, so it must be set before any save that carries analysis codes.
    ''' </summary>
    Private _PLAnalDAO As IPLAnalDAO
    Public Property PLAnalDAO() As IPLAnalDAO
        Get
            Return _PLAnalDAO
        End Get
        Set(ByVal value As IPLAnalDAO)
            _PLAnalDAO = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the default authorisation date in SetItemParameters and the default user time. Due
    ''' date and user date take the system clock instead.
    ''' </summary>
    Private _TodaysDate As ITodaysDate
    Public Property TodaysDate() As ITodaysDate
        Get
            Return _TodaysDate
        End Get
        Set(ByVal value As ITodaysDate)
            _TodaysDate = value
        End Set
    End Property

    Public Sub New()

        MyBase.New(CStr(3))
    End Sub

    ''' <summary>
    ''' Returns the PL-specific query builder, so GetBatch gets a select statement that suits
    ''' PLInvoiceResultSetExtractor.
    ''' </summary>
    Protected Overrides Function CreateGetDataQueryBuilder() As FinanceBatchQueryBuilder
        Return CreateQueryBuilder(Of DAO.PLInvoiceBatchQueryBuilder)()
    End Function

    Public Overrides Function GetBatch(ByVal batchno As String) As Financial.FinancialBatchDTO
        ' A blank or whitespace batch number returns Nothing without touching the database.
        If String.IsNullOrWhiteSpace(batchno) Then
            Return Nothing
        End If

        Dim queryBuilder As FinanceBatchQueryBuilder = CreateGetDataQueryBuilder()
        queryBuilder.BatchNo = batchno
        Dim selectStatement As String = queryBuilder.BuildGetQuery()

        ' The extractor gets the same SageConfig and ProjectConfig objects this DAO uses, so
        ' reading and saving see one configuration.
        Dim resultSetExtractor As New PLInvoiceResultSetExtractor()
        resultSetExtractor.SageConfig = SageConfig
        resultSetExtractor.ProjectConfig = ProjectConfig
        Dim batch As PLInvoiceBatchDTO = AdoTemplate.QueryWithResultSetExtractor(Of PLInvoiceBatchDTO)(CommandType.Text, selectStatement,
                                                                                                       resultSetExtractor)
        ' Nothing from the extractor means no batch matched, and the analysis-code pass is
        ' skipped.
        If batch Is Nothing Then
            Return Nothing
        End If
        For Each plInvoice As PLInvoiceDTO In batch.PLInvoiceList
            'Add Analysis Codes
            Dim analyLines As Dictionary(Of Integer, Financial.AnalysisCodesDTO) = GetAnalysisCodes(plInvoice.Account, plInvoice.ItemNo)

            ' A zero-based position within DetailList. It lines up with the planalm line written
            ' on save, (pageNo - 1) * 10 + idx - 1. For example, page 2 slot 3 was saved as 12,
            ' which is the thirteenth detail here, provided DetailList keeps the order it was
            ' saved in.
            Dim idx As Integer = 0

            For Each detail As PLInvoiceDetailDTO In plInvoice.DetailList
                'analysis codes
                If analyLines.ContainsKey(idx) Then
                    ' The stored analysis values may carry trailing padding, which is trimmed so
                    ' the codes compare equal to values typed in.
                    detail.AnalysisCodes.Code1 = analyLines(idx).Code1.GetValueOrDefault().TrimEnd()
                    detail.AnalysisCodes.Code2 = analyLines(idx).Code2.GetValueOrDefault().TrimEnd()
                    detail.AnalysisCodes.Code3 = analyLines(idx).Code3.GetValueOrDefault().TrimEnd()
                End If
                idx += 1
            Next
        Next
        Return batch
    End Function

    Public Function GetAnalysisCodes(ByVal account As String,
                                     ByVal item As String) As Dictionary(Of Integer, Financial.AnalysisCodesDTO)
        ' Reads every analysis line for one supplier and invoice.
        ' PLInvoiceAnalysisCodesResultSetExtractor turns the rows into a dictionary keyed by line
        ' number.
        Dim sql As String = "select line, analysis1, analysis2, analysis3 " &
                            "from " & FullTableName("planalm") & " " &
                            "where supplier=@supplier and invoice=@invoice"

        Dim dbParams As IDbParametersBuilder = CreateDbParametersBuilder()
        With dbParams
            ' Both account and item are trimmed before binding, so they must not be Nothing, or
            ' Trim throws before the query runs.
            .Create.Name("supplier").Type(DbType.String).Value(account.Trim())
            .Create.Name("invoice").Type(DbType.String).Value(item.Trim())
        End With

        Return AdoTemplate.QueryWithResultSetExtractor(Of Dictionary(Of Integer, Financial.AnalysisCodesDTO))(CommandType.Text,
                                                                                                              sql,
                                                                                                              New PLInvoiceAnalysisCodesResultSetExtractor(),
                                                                                                              dbParams.GetParameters())
    End Function

    Public Overrides Sub SaveBatch(ByVal finBatch As FinancialBatchDTO)

        ' DirectCast throws InvalidCastException if the batch is not a PLInvoiceBatchDTO.
        Dim plInvoiceBatch As PLInvoiceBatchDTO = DirectCast(finBatch, PLInvoiceBatchDTO)
        ' The DA1173 statement and parameters are built before the base save, because
        ' SetBatchParameters and SetItemParameters write into Params1173 during that save.
        InsSQL1173 = InsertSQLDA1173()
        Params1173 = CreateParametersDA1173()
        ' Resetting here makes the last_line_key total in SetItemParameters count only the items
        ' of this save. Without it, a second save on the same instance would keep adding to the
        ' old total.
        lastLine = 0
        ' The DA0904 item extensions are inserted before any plinvm row is written.
        If ProjectConfig.DA0904 Then
            SaveDA0904(plInvoiceBatch)
        End If

        MyBase.SaveBatch(plInvoiceBatch)
    End Sub

    Protected Sub SaveDA0904(ByVal plInvoiceBatch As PLInvoiceBatchDTO)
        ' Fills the extension's account and item from the invoice and inserts one row per invoice.
        ' Generated invoices use ShortItemNumber, the same choice SetItemParameters makes for
        ' @item, so the extension row and the main row carry the same item key.
        For Each plInvoice As PLInvoiceDTO In plInvoiceBatch.PLInvoiceList
            plInvoice.InvoiceExtra.Account = plInvoice.Account
            If plInvoice.IsInvoiceGenerated Then
                plInvoice.InvoiceExtra.Item = plInvoice.ShortItemNumber
            Else
                plInvoice.InvoiceExtra.Item = plInvoice.ItemNo
            End If
            PLItemExtDAO.Insert(plInvoice.InvoiceExtra)
        Next
    End Sub

    Protected Overrides Sub ExecuteInsert(ByVal pageCnt As Integer)
        ' The slash form is used by the main, DA0370, DA0659 and DA1173 tables. For example, page
        ' 2 becomes "/002".
        Dim pageNo As String = FormatPageNo(pageCnt)

        ' The context text uses the batch, item and supplier already set in ParamsBat, so every
        ' wrapped error names the row that failed.
        Dim errorMsg As String = [String].Format("System error trying to save data batch: {0}",
                                                 ParamsBat("@batch").Value)


        errorMsg += [String].Format(" invoice:{0} supplier:{1}", ParamsBat("@item").Value, ParamsBat("@supplier").Value)

        ParamsBat("@page_no").Value = pageNo

        ' The main plinvm row is written first. A failure is rethrown as a DataException that
        ' names the table and keeps the original as the inner exception. Because the exception
        ' leaves the method, no side-table insert runs for that page.
        Try
            AdoTemplate.ExecuteScalar(CommandType.Text, InsSql, ParamsBat)
        Catch ex As Exception
            Throw New DataException([String].Format("PL Invoice table {0} {1}", errorMsg, ex.Message), ex)
        End Try

        ' The project table takes the page number without the slash and padded to three
        ' characters, matching its Size(3) parameter. For example, page 2 becomes "002".
        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            ParamsPr("@page_num").Value = pageCnt.ToString("000")

            Try
                AdoTemplate.ExecuteScalar(CommandType.Text, InsSqlPr, ParamsPr)
            Catch ex As Exception
                Throw New DataException([String].Format("PL project table {0} {1}", errorMsg, ex.Message), ex)
            End Try
        End If

        ' Each optional table is written only when its flag is on. The same flags decide, in
        ' SetBatchParameters and SetItemParameters, whether its parameters get values.
        If ProjectConfig.DA0370 Then
            Params370("@page_no").Value = pageNo

            Try
                AdoTemplate.ExecuteScalar(CommandType.Text, InsSql370, Params370)
            Catch ex As Exception
                Throw New DataException([String].Format("PL DA0370 table {0} {1}", errorMsg, ex.Message), ex)
            End Try
        End If

        If ProjectConfig.DA0659 Then
            ParamsE("@page_no").Value = pageNo

            Try
                AdoTemplate.ExecuteScalar(CommandType.Text, InsSqlE, ParamsE)
            Catch ex As Exception
                Throw New DataException([String].Format("PL DA0659 table {0} {1}", errorMsg, ex.Message), ex)
            End Try
        End If

        If ProjectConfig.DA1173 Then
            Params1173("@page_no").Value = pageNo
            Try
                AdoTemplate.ExecuteScalar(CommandType.Text, InsSQL1173, Params1173)
            Catch ex As Exception
                Throw New DataException([String].Format("PL DA1173 table {0} {1}", errorMsg, ex.Message), ex)
            End Try
        End If
    End Sub

    Protected Function FormatPageNo(ByVal pageNo As Integer) As String
        ' In the custom format the "/" is a literal and "000" pads the number to at least three
        ' digits. 7 gives "/007", which fits the four-character page_no parameters. Values above
        ' 999 give five or more characters.
        Return pageNo.ToString("/000")
    End Function

    Public Overrides Sub DeleteBatch(ByVal batchno As String)
        ' Side-table rows are deleted before the base class deletes the main rows. Only DA1173 and
        ' DA0904 rows are removed here, and each only when its flag is on.
        DeleteDA1173Table(batchno)
        DeleteDA0904Table(batchno)
        MyBase.DeleteBatch(batchno)
    End Sub

    Protected Sub DeleteDA0904Table(ByVal batchno As String)
        If ProjectConfig.DA0904 Then
            PLItemExtDAO.Delete(batchno)
        End If
    End Sub

    Protected Overridable Sub DeleteDA1173Table(ByVal batchno As String)
        If ProjectConfig.DA1173 Then
            ' BatchNoField supplies the column name, so the statement reads "delete from
            ' <plinvpsm> where batch = @batchno". Derived classes may override the whole method.
            Dim sql As String = [String].Format("delete from {0}  where {1} = @batchno",
                                                FullTableName("plinvpsm"),
                                                BatchNoField)

            Dim dbParams As IDbParametersBuilder = CreateDbParametersBuilder()
            dbParams.Create.Name("batchno").Type(DbType.String).Value(batchno)

            AdoTemplate.ExecuteScalar(CommandType.Text, sql, dbParams.GetParameters())
        End If
    End Sub

    Public Function OurReferenceExistOnUnpostedBatch(ByVal ourReference As String) As PLInvoiceDTO Implements IPLInvoiceBatchDAO.OurReferenceExistOnUnpostedBatch
        ' A blank reference returns Nothing without a query.
        If String.IsNullOrWhiteSpace(ourReference) Then
            Return Nothing
        End If
        Dim plInvoice As PLInvoiceDTO = Nothing
        Dim sql As String = "select * from " & TableName & " where our_reference = @ourReference"
        Dim dbParams As IDbParametersBuilder = CreateDbParametersBuilder()
        ' The reference is trimmed before binding. Only the first matching plinvm row is used,
        ' even when several rows share the reference.
        dbParams.Create.Name("ourReference").Type(DbType.String).Value(ourReference.Trim())
        Dim ds As DataSet = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, dbParams.GetParameters())
        If ds.Tables(0).Rows.Count > 0 Then
            Dim row As DataRow = ds.Tables(0).Rows(0)
            ' The result is a partial invoice built by BuildExistOurReferenceDTO, carrying enough
            ' to say which batch, supplier and item already use the reference.
            plInvoice = BuildExistOurReferenceDTO(row)
        End If

        Return plInvoice
    End Function

    Protected Overrides ReadOnly Property AuditTableName() As String
        Get
            ' Audit table holding batch status. The batch-list queries join it on batchno and
            ' filter on batchstat.
            Return FullTableName("plbataudm")
        End Get
    End Property

    Protected Overrides ReadOnly Property BatchNoField() As String
        Get
            ' Column name in plinvm and plinvpsm that holds the batch number. DeleteDA1173Table
            ' builds its where clause from it.
            Return "batch"
        End Get
    End Property


    ''' <summary>
    ''' Fills only batch, name, item, supplier, alpha and second reference. The batch is wrapped in
    ''' a new PLInvoiceBatchDTO that holds just its number.
    ''' </summary>
    Private Function BuildExistOurReferenceDTO(ByVal row As DataRow) As PLInvoiceDTO
        Dim retEntity As New PLInvoiceDTO()

        With retEntity
            .Batch = New PLInvoiceBatchDTO()
            ' CStr throws on a database null, so batch and refernce must be non-null. The other
            ' columns go through ToString, which turns a null into an empty string, and they are
            ' trimmed while these two are not.
            .Batch.BatchNo = CStr(row("batch"))
            .Name = row("name").ToString().TrimEnd()
            .ItemNo = row("item").ToString().TrimEnd()
            .Account = row("supplier").ToString().TrimEnd()
            .Alpha = row("alpha").ToString().TrimEnd()
            .SecondReference = CStr(row("refernce"))
        End With

        Return retEntity

    End Function

    Protected Overrides Function CreateBlankDetail() As IFinancialTransDetail
        ' The detail comes with an empty parent invoice attached, so code that reads
        ' detail.PLInvoiceDTO finds an object rather than Nothing.
        Dim transDetail As New PLInvoiceDetailDTO()
        transDetail.PLInvoiceDTO = New PLInvoiceDTO()
        Return transDetail
    End Function

    Protected Overrides Function CreateDA0370Parameters() As IDbParameters
        ' Parameter names match the @ placeholders in InsertSqlDA370. The ten-slot groups use
        ' suffixes 01 to 10, the same suffixes SetDetailParameters builds from idx.
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create().Name("batch").Type(DbType.String).Size(6)
            .Create().Name("default_ret_code").Type(DbType.String).Size(3)
            .Create().Name("item").Type(DbType.String).Size(10)
            .Create().Name("normal_register").Type(DbType.String).Size(3)
            .Create().Name("page_no").Type(DbType.String).Size(4)
            .Create().Name("ret_amt_calculated").Type(DbType.Double)
            .Create().Name("supplier").Type(DbType.String).Size(8)
            .Create().Name("vat_register").Type(DbType.String).Size(3)
            .Create().Name("vat_type").Type(DbType.String).Size(1)

            For i As Integer = 1 To 10
                ' The two-digit suffix pads single digits. For example, 3 gives "03" and 10 gives
                ' "10".
                Dim suffix As String = i.ToString("00")
                .Create().Name("non_rec_vat_loc" & suffix).Type(DbType.Double)
            Next

            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("non_rec_vat_tran" & suffix).Type(DbType.Double)
            Next

            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("retention_code" & suffix).Type(DbType.String).Size(3)
            Next

            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("retention_type" & suffix).Type(DbType.String).Size(10)
            Next
        End With

        Return builder.GetParameters()
    End Function

    Private Function CreateParametersDA1173() As IDbParameters
        ' Names match InsertSQLDA1173. SetBatchParameters sets batch and SetItemParameters sets
        ' all the rest.
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create.Name("batch").Type(DbType.String).Size(6)
            .Create().Name("supplier").Type(DbType.String).Size(8)
            .Create().Name("item").Type(DbType.String).Size(10)
            .Create().Name("page_no").Type(DbType.String).Size(4)
            .Create().Name("pay_indicator").Type(DbType.String).Size(1)
            .Create().Name("dispute_code").Type(DbType.String).Size(10)
            .Create().Name("dispute_date").Type(DbType.Date)
            .Create().Name("dispute_time").Type(DbType.String).Size(8)
            .Create().Name("dispute_comments1").Type(DbType.String).Size(30)
            .Create().Name("dispute_comments2").Type(DbType.String).Size(30)
            .Create().Name("dispute_comments3").Type(DbType.String).Size(30)
            .Create().Name("dispute_comments4").Type(DbType.String).Size(30)
            .Create().Name("dispute_comments5").Type(DbType.String).Size(30)
        End With

        Return builder.GetParameters()
    End Function

    Protected Overrides Function CreateDA0659Parameters() As IDbParameters
        ' Names match InsertSQLDA0659. SetBatchParameters sets batch and SetItemParameters sets
        ' the others.
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()

        With builder
            .Create().Name("batch").Type(DbType.String).Size(6)
            .Create().Name("exop1").Type(DbType.String).Size(1)
            .Create().Name("exop2").Type(DbType.String).Size(1)
            .Create().Name("exrate1").Type(DbType.[Double])
            .Create().Name("exrate2").Type(DbType.[Double])
            .Create().Name("item").Type(DbType.String).Size(10)
            .Create().Name("page_no").Type(DbType.String).Size(4)
            .Create().Name("supplier").Type(DbType.String).Size(8)
        End With

        Return builder.GetParameters()
    End Function

    Protected Overrides Function CreateParameters() As IDbParameters
        ' InsertSQL uses unnamed ? markers, so these parameters are bound by position. The order
        ' of creation here must stay exactly the same as the column list in InsertSQL. The names
        ' are used only to set values.
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create().Name("batch").Type(DbType.String).Size(6)
            .Create().Name("alpha").Type(DbType.String).Size(8)
            .Create().Name("analysis_codes1").Type(DbType.String).Size(10)
            .Create().Name("analysis_codes2").Type(DbType.String).Size(10)
            .Create().Name("analysis_codes3").Type(DbType.String).Size(10)
            .Create().Name("auth_date").Type(DbType.Date)
            .Create().Name("authoriser").Type(DbType.String).Size(10)
            .Create().Name("control").Type(DbType.String).Size(16)
            .Create().Name("currency").Type(DbType.String).Size(3)
            .Create().Name("currency_amount").Type(DbType.Double)
            .Create().Name("currency_operator").Type(DbType.String).Size(1)
            .Create().Name("currency_type").Type(DbType.String).Size(2)

            ' The ten per-line slots are filled by SetDetailParameters through the suffix derived
            ' from idx.
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("currency_value" & suffix).Type(DbType.Double)
            Next

            .Create().Name("dated").Type(DbType.Date)
            .Create().Name("due_date").Type(DbType.Date)
            .Create().Name("effective_date").Type(DbType.Date)
            .Create().Name("exchange_rate").Type(DbType.Double)
            .Create().Name("fixed_rate").Type(DbType.String).Size(1)

            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("goods_vat_ind" & suffix).Type(DbType.String).Size(1)
            Next

            .Create().Name("item").Type(DbType.String).Size(10)
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("job_code" & suffix).Type(DbType.String).Size(10)
            Next
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("job_expense" & suffix).Type(DbType.String).Size(10)
            Next

            .Create().Name("local_amount").Type(DbType.Double)
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("local_value" & suffix).Type(DbType.Double)
            Next

            .Create().Name("name").Type(DbType.String).Size(32)
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("nominal_code" & suffix).Type(DbType.String).Size(16)
            Next
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("nominal_desc" & suffix).Type(DbType.String).Size(30)
            Next
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("nominal_vatcode" & suffix).Type(DbType.String).Size(1)
            Next

            .Create().Name("our_reference").Type(DbType.String).Size(10)
            .Create().Name("page_no").Type(DbType.String).Size(4)

            .Create().Name("period").Type(DbType.String).Size(2)
            .Create().Name("plyear").Type(DbType.String).Size(4)
            .Create().Name("posting_ind").Type(DbType.String).Size(1)
            .Create().Name("posting_sel").Type(DbType.String).Size(1)

            .Create().Name("refernce").Type(DbType.String).Size(10)
            .Create().Name("reg_batch").Type(DbType.String).Size(1)
            .Create().Name("reg_status").Type(DbType.String).Size(1)

            .Create().Name("retention_amount").Type(DbType.Double)
            .Create().Name("sett_category").Type(DbType.String).Size(2)

            .Create().Name("sett_due_date").Type(DbType.Date)
            .Create().Name("sett_due_date2").Type(DbType.Date)
            .Create().Name("sett_due_date3").Type(DbType.Date)
            .Create().Name("sett_due_date4").Type(DbType.Date)

            .Create().Name("settlement_dis").Type(DbType.Double)
            .Create().Name("settlement_dis2").Type(DbType.Double)
            .Create().Name("settlement_dis3").Type(DbType.Double)
            .Create().Name("settlement_dis4").Type(DbType.Double)

            .Create().Name("short_name").Type(DbType.String).Size(3)
            .Create().Name("supplier").Type(DbType.String).Size(8)

            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("tax_codes" & suffix).Type(DbType.String).Size(3)
            Next
            .Create().Name("userdate").Type(DbType.Date)
            .Create().Name("username").Type(DbType.String).Size(10)
            .Create().Name("usertime").Type(DbType.String).Size(8)

            .Create().Name("vat_amount").Type(DbType.Double)
            ' The line-key columns exist only from Sage500Version 6. InsertSQL adds the matching
            ' columns and markers under the same test, and SetItemParameters and
            ' SetDetailParameters set their values under it too.
            If SageConfig.Sage500Version >= 6 Then
                .Create.Name("last_line_key").Type(DbType.Int64)
                For i As Integer = 1 To 10
                    Dim suffix As String = i.ToString("00")
                    .Create.Name("line_key" & suffix).Type(DbType.Int64)
                Next
            End If
        End With

        Return builder.GetParameters()
    End Function

    Protected Overrides Function CreatePRParameters() As IDbParameters
        ' Named parameters for the prpim project table. They are filled only when PR_INSTAL is
        ' "YES", and page_num is three characters to match the unslashed page format.
        Dim builder As IDbParametersBuilder = CreateDbParametersBuilder()
        With builder
            .Create().Name("acc_num").Type(DbType.String).Size(8)
            .Create().Name("batch_num").Type(DbType.String).Size(6)
            .Create().Name("delimiter").Type(DbType.String).Size(1)
            .Create().Name("inv_num").Type(DbType.String).Size(10)
            .Create().Name("page_num").Type(DbType.String).Size(3)

            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("expcode" & suffix).Type(DbType.String).Size(20)
            Next
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("jobcode" & suffix).Type(DbType.String).Size(20)
            Next
            For i As Integer = 1 To 10
                Dim suffix As String = i.ToString("00")
                .Create().Name("purchase_order" & suffix).Type(DbType.String).Size(10)
            Next
        End With
        Return builder.GetParameters()
    End Function

    Protected Overrides ReadOnly Property DA0370Table() As String
        Get
            ' Side table written when ProjectConfig.DA0370 is on.
            Return FullTableName("plinvgm")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0659Table() As String
        Get
            ' Side table written when ProjectConfig.DA0659 is on.
            Return FullTableName("plinvem")
        End Get
    End Property

    Public Overrides Function GetBatchesForType(ByVal batchType As String) As System.Collections.Generic.IEnumerable(Of FinancialBatchDTO)
        ' Lists the distinct batches in plinvm that have an audit row with status E or A. Each is
        ' mapped to a PLInvoiceBatchDTO on the purchase ledger.
        Dim batches As New List(Of FinancialBatchDTO)
        Dim sql As String
        If IsOracle Then
            ' On Oracle, substr(batch, 3, 4) returns four characters starting at the third. For
            ' example, "AB1234" gives "1234".
            sql = "Select distinct substr(t1.batch, 3,4)  from " & TableName & " t1, " & AuditTableName & " t2 " &
                      "where t1.batch = t2.batchno and (batchstat='E' or batchstat='A')"

        Else
            sql = "select distinct(batch) from " & TableName & " t1 " &
                      "join " & AuditTableName & " t2 on t1.batch=t2.batchno " &
                      "where batchstat='E' or batchstat='A'"

        End If

        Return AdoTemplate.QueryWithRowMapper(Of FinancialBatchDTO)(CommandType.Text, _
                                                                      sql, _
                                                                      New PLInvoiceBatchDAO.BatchDTORowMapper(Of FinancialBatchDTO))
    End Function


    ''' <summary>
    ''' Builds a minimal batch holding only the trimmed batch number and the purchase module ledger,
    ''' as needed for listing batches.
    ''' </summary>
    Private Class BatchDTORowMapper(Of T As FinancialBatchDTO) : Implements IRowMapper(Of FinancialBatchDTO)

        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) _
                               As FinancialBatchDTO Implements Spring.Data.Generic.IRowMapper(Of FinancialBatchDTO).MapRow
            Dim salesBatchDto As New PLInvoiceBatchDTO()
            salesBatchDto.BatchNo = reader("batch").ToString().TrimEnd()
            salesBatchDto.ModuleLedger = ModuleLedgerEnum.Purch

            Return CType(salesBatchDto, FinancialBatchDTO)
        End Function
    End Class

    Protected Overrides Sub InsertAuditData(ByVal financialBatch As IFinancialBatch)
        Dim plInvBatch As PLInvoiceBatchDTO = DirectCast(financialBatch, PLInvoiceBatchDTO)
        ' Writes one audit row per saved batch with status "E" and type "I". "E" is one of the two
        ' status codes the batch-list queries accept.
        Dim plInvAudit As New PLInvoiceAuditDTO()
        With plInvAudit
            .BatchNo = plInvBatch.BatchNo
            .BatchStatus = "E"
            .BatchType = "I"
            .Spare = ""
        End With
        PLInvoiceAuditDAO.Insert(plInvAudit)
    End Sub

    Protected Overrides Function InsertPrSQL() As String
        ' Uses named @ placeholders that match CreatePRParameters. The column order here does not
        ' have to follow the parameter order.
        Dim sql As String = "insert into " & FullTableName("prpim") & " (batch_num,acc_num,inv_num,delimiter,page_num," _
                            & "expcode01,expcode02,expcode03,expcode04,expcode05,expcode06,expcode07,expcode08,expcode09,expcode10," _
                            & "jobcode01,jobcode02,jobcode03,jobcode04,jobcode05,jobcode06,jobcode07,jobcode08,jobcode09,jobcode10," _
                            & "purchase_order01,purchase_order02,purchase_order03,purchase_order04,purchase_order05," _
                            & "purchase_order06,purchase_order07,purchase_order08,purchase_order09,purchase_order10) " _
                            & "values (@batch_num,@acc_num,@inv_num,@delimiter,@page_num," _
                            & "@expcode01,@expcode02,@expcode03,@expcode04,@expcode05,@expcode06,@expcode07,@expcode08,@expcode09,@expcode10," _
                            & "@jobcode01,@jobcode02,@jobcode03,@jobcode04,@jobcode05,@jobcode06,@jobcode07,@jobcode08,@jobcode09,@jobcode10," _
                            & "@purchase_order01,@purchase_order02,@purchase_order03,@purchase_order04,@purchase_order05," _
                            & "@purchase_order06,@purchase_order07,@purchase_order08,@purchase_order09,@purchase_order10)"
        Return sql
    End Function

    Protected Overrides Function InsertSQL() As String
        Dim sql As String = "insert into " & TableName & " ( batch,alpha,analysis_codes1,analysis_codes2,analysis_codes3," _
            & "auth_date,authoriser,control,currency,currency_amount,currency_operator,currency_type," _
            & "currency_value01,currency_value02,currency_value03,currency_value04,currency_value05," _
            & "currency_value06,currency_value07,currency_value08,currency_value09,currency_value10," _
            & "dated,due_date,effective_date,exchange_rate,fixed_rate," _
            & "goods_vat_ind01,goods_vat_ind02,goods_vat_ind03,goods_vat_ind04,goods_vat_ind05," _
            & "goods_vat_ind06,goods_vat_ind07,goods_vat_ind08,goods_vat_ind09,goods_vat_ind10,item," _
            & "job_code01,job_code02,job_code03,job_code04,job_code05,job_code06,job_code07,job_code08,job_code09,job_code10," _
            & "job_expense01,job_expense02,job_expense03,job_expense04,job_expense05,job_expense06,job_expense07,job_expense08,job_expense09,job_expense10," _
            & "local_amount,local_value01,local_value02,local_value03,local_value04,local_value05,local_value06,local_value07,local_value08,local_value09,local_value10," _
            & "name," _
            & "nominal_code01,nominal_code02,nominal_code03,nominal_code04,nominal_code05,nominal_code06,nominal_code07,nominal_code08,nominal_code09,nominal_code10," _
            & "nominal_desc01,nominal_desc02,nominal_desc03,nominal_desc04,nominal_desc05,nominal_desc06,nominal_desc07,nominal_desc08,nominal_desc09,nominal_desc10," _
            & "nominal_vatcode01,nominal_vatcode02,nominal_vatcode03,nominal_vatcode04,nominal_vatcode05,nominal_vatcode06,nominal_vatcode07,nominal_vatcode08,nominal_vatcode09,nominal_vatcode10," _
            & "our_reference,page_no,period,plyear,posting_ind,posting_sel,refernce,reg_batch,reg_status,retention_amount,sett_category," _
            & "sett_due_date,sett_due_date2,sett_due_date3,sett_due_date4," _
            & "settlement_dis,settlement_dis2,settlement_dis3,settlement_dis4,short_name,supplier," _
            & "tax_codes01,tax_codes02,tax_codes03,tax_codes04,tax_codes05,tax_codes06,tax_codes07,tax_codes08,tax_codes09,tax_codes10," _
            & "userdate,username,usertime,vat_amount"

        ' The closing parenthesis of the column list is placed after the version-specific columns,
        ' so both branches give a complete list.
        If SageConfig.Sage500Version >= 6 Then
            sql += ",last_line_key," _
            + "line_key01,line_key02,line_key03,line_key04,line_key05,line_key06,line_key07,line_key08,line_key09,line_key10)"
        Else
            sql += ")"
        End If

        sql += " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? ,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? ,?,?,?,?,?,?,?,?,?,?,?,?,?,?"


        ' The extra eleven markers match last_line_key plus the ten line_key columns added above,
        ' and they close the VALUES list.
        If SageConfig.Sage500Version >= 6 Then
            sql += ",?,?,?,?,?,?,?,?,?,?,?)"
        Else
            sql += ")"
        End If

        Return sql
    End Function

    Protected Overrides Function InsertSQLDA0659() As String
        ' Named placeholders match CreateDA0659Parameters, and the table comes from DA0659Table.
        Return "INSERT INTO " & DA0659Table & " (batch,exop1,exop2,exrate1,exrate2,item,page_no,supplier) VALUES (@batch,@exop1,@exop2,@exrate1,@exrate2,@item,@page_no,@supplier)"
    End Function

    Protected Overrides Function InsertSqlDA370() As String
        ' Named placeholders match CreateDA0370Parameters, and the column order does not need to
        ' follow the parameter order.
        Return "INSERT INTO " & DA0370Table & " (batch,default_ret_code,item,normal_register,page_no,supplier,vat_register,vat_type," _
                            & "ret_amt_calculated," _
                            & "non_rec_vat_loc01,non_rec_vat_loc02,non_rec_vat_loc03,non_rec_vat_loc04,non_rec_vat_loc05,non_rec_vat_loc06,non_rec_vat_loc07,non_rec_vat_loc08,non_rec_vat_loc09,non_rec_vat_loc10," _
                            & "non_rec_vat_tran01,non_rec_vat_tran02,non_rec_vat_tran03,non_rec_vat_tran04,non_rec_vat_tran05,non_rec_vat_tran06,non_rec_vat_tran07,non_rec_vat_tran08,non_rec_vat_tran09,non_rec_vat_tran10," _
                            & "retention_code01,retention_code02,retention_code03,retention_code04,retention_code05,retention_code06,retention_code07,retention_code08,retention_code09,retention_code10," _
                            & "retention_type01,retention_type02,retention_type03,retention_type04,retention_type05,retention_type06,retention_type07,retention_type08,retention_type09,retention_type10) VALUES (" _
                            & "@batch,@default_ret_code,@item,@normal_register,@page_no,@supplier,@vat_register,@vat_type," _
                            & "@ret_amt_calculated," _
                            & "@non_rec_vat_loc01,@non_rec_vat_loc02,@non_rec_vat_loc03,@non_rec_vat_loc04,@non_rec_vat_loc05,@non_rec_vat_loc06,@non_rec_vat_loc07,@non_rec_vat_loc08,@non_rec_vat_loc09,@non_rec_vat_loc10," _
                            & "@non_rec_vat_tran01,@non_rec_vat_tran02,@non_rec_vat_tran03,@non_rec_vat_tran04,@non_rec_vat_tran05,@non_rec_vat_tran06,@non_rec_vat_tran07,@non_rec_vat_tran08,@non_rec_vat_tran09,@non_rec_vat_tran10," _
                            & "@retention_code01,@retention_code02,@retention_code03,@retention_code04,@retention_code05,@retention_code06,@retention_code07,@retention_code08,@retention_code09,@retention_code10," _
                            & "@retention_type01,@retention_type02,@retention_type03,@retention_type04,@retention_type05,@retention_type06,@retention_type07,@retention_type08,@retention_type09,@retention_type10)"
    End Function

    Private Function InsertSQLDA1173() As String
        ' Named placeholders match CreateParametersDA1173, and the target table is plinvpsm.
        Return "INSERT INTO " & FullTableName("plinvpsm") & " (batch, supplier, item, page_no, pay_indicator, " _
            & " dispute_code, dispute_date, dispute_time, dispute_comments1," _
            & "dispute_comments2, dispute_comments3, dispute_comments4, dispute_comments5 ) VALUES ( @batch, @supplier, " _
            & "@item, @page_no, @pay_indicator,@dispute_code, @dispute_date, @dispute_time, @dispute_comments1," _
            & "@dispute_comments2, @dispute_comments3, @dispute_comments4, @dispute_comments5 )"
    End Function

    Public Overrides Function ItemExistsOnBatch(ByVal accountNo As String, _
                                                ByVal itemNo As String, _
                                                ByVal checkBatch As String, _
                                                ByVal excludeBatch As Boolean) As String

        'Check Batch Tables
        Dim sql As String = "select batch from " & TableName _
                            & " where supplier=@accountNo And item=@itemNo "

        ' Unlike GetAnalysisCodes, the values are bound untrimmed, so they must match the stored
        ' values exactly.
        Dim dbParams As IDbParametersBuilder = CreateDbParametersBuilder()
        With dbParams
            .Create.Name("accountNo").Type(DbType.String).Value(accountNo)
            .Create.Name("itemNo").Type(DbType.String).Value(itemNo)
        End With

        ' An empty checkBatch searches every batch. Otherwise, with excludeBatch True, the invoice
        ' is looked for on any batch other than checkBatch, and with False only on checkBatch
        ' itself. For example, excludeBatch True with checkBatch "000123" ignores the batch being
        ' edited.
        If Not String.IsNullOrEmpty(checkBatch) Then
            If excludeBatch Then
                sql = sql & " and batch <> @checkBatch"
            Else
                sql = sql & " and batch = @checkBatch"
            End If
            dbParams.Create.Name("checkBatch").Type(DbType.String).Value(checkBatch)
        End If

        Dim ds As DataSet = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, dbParams.GetParameters())
        ' When plinvm has no match, poinvhm is searched for the same supplier and invoice. That
        ' lookup ignores checkBatch and excludeBatch.
        If ds.Tables(0).Rows.Count = 0 Then
            'Look on Checked Off AP Invoices
            sql = "select batch_number" _
                  & " from " & FullTableName("poinvhm") _
                  & " where supplier=@supplier and invoice=@invoice"

            dbParams = CreateDbParametersBuilder
            With dbParams
                .Create.Name("supplier").Type(DbType.String).Value(accountNo)
                .Create.Name("invoice").Type(DbType.String).Value(itemNo)
            End With

            Dim ds2 As DataSet = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, dbParams.GetParameters())
            ' Nothing means neither table holds the invoice. Otherwise the first row's batch value
            ' is returned with its trailing spaces removed.
            If ds2.Tables(0).Rows.Count = 0 Then
                Return Nothing
            Else
                Return ds2.Tables(0).Rows(0).Field(Of String)(0).TrimEnd()
            End If
        Else
            Return ds.Tables(0).Rows(0).Field(Of String)(0).TrimEnd()
        End If
    End Function

    Public Function ItemExistInPLItemM(ByVal accountNo As String, ByVal itemNo As String) As Boolean Implements IPLInvoiceBatchDAO.ItemExistInPLItemM
        ' True when at least one plitemm row has this supplier and item. The values are bound
        ' untrimmed.
        Dim sql As String = "select item" _
                  & " from " & FullTableName("plitemm") _
                  & " where supplier=@supplier and item=@item"

        Dim dbParams As IDbParametersBuilder = CreateDbParametersBuilder()
        With dbParams
            .Create.Name("supplier").Type(DbType.String).Value(accountNo)
            .Create.Name("item").Type(DbType.String).Value(itemNo)
        End With

        Dim ds As DataSet = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, dbParams.GetParameters())

        If ds.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides ReadOnly Property ProjectTable() As String
        Get
            ' Same prpim table that InsertPrSQL writes to.
            Return FullTableName("prpim")
        End Get
    End Property

    Protected Overrides Sub SetBatchParameters(ByVal finBatch As IFinancialBatch)

        Dim batch As PLInvoiceBatchDTO = DirectCast(finBatch, PLInvoiceBatchDTO)

        ' The batch number goes into every parameter set that is active, under the same tests
        ' ExecuteInsert uses, so each table's row carries the batch.
        ParamsBat("@batch").Value = batch.BatchNo

        ParamsBat("@reg_batch").Value = batch.RegBatch

        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            ParamsPr("@batch_num").Value = batch.BatchNo
        End If

        If ProjectConfig.DA0370 Then
            Params370("@batch").Value = batch.BatchNo
        End If

        If ProjectConfig.DA0659 Then
            ParamsE("@batch").Value = batch.BatchNo
        End If

        If ProjectConfig.DA1173 Then
            Params1173("@batch").Value = batch.BatchNo
        End If
    End Sub

    Protected Overrides Sub SetDetailParameters(ByVal finDetails As IFinancialTransDetail, ByVal pageNo As Integer, ByVal idx As Integer)

        Dim detail As PLInvoiceDetailDTO = DirectCast(finDetails, PLInvoiceDetailDTO)
        ' idx must be 1 to 10, since only suffixes 01 to 10 exist in the parameter sets. A value
        ' outside that range gives a name that the lookup cannot find.
        Dim idxStr As String = idx.ToString("00")


        With detail
            ' For indicator "G" the non-recoverable VAT is added to the line values, and otherwise
            ' it is subtracted. For example, currency value 100 with non-recoverable VAT 5 gives
            ' 105 for "G" and 95 for any other indicator. A missing value counts as 0.
            If detail.GoodsVATIndicator = "G" Then
                ParamsBat("@currency_value" & idxStr).Value = (.CurrencyValue.GetValueOrDefault() + .CurrNonRecoverableVAT.GetValueOrDefault())
                ParamsBat("@local_value" & idxStr).Value = (.LocalValue.GetValueOrDefault() + .LocalNonRecoverableVAT.GetValueOrDefault())
            Else
                ParamsBat("@currency_value" & idxStr).Value = (.CurrencyValue.GetValueOrDefault() - .CurrNonRecoverableVAT.GetValueOrDefault())
                ParamsBat("@local_value" & idxStr).Value = (.LocalValue.GetValueOrDefault() - .LocalNonRecoverableVAT.GetValueOrDefault())
            End If
            ParamsBat("@goods_vat_ind" & idxStr).Value = .GoodsVATIndicator.GetValueOrDefault()
            ParamsBat("@job_code" & idxStr).Value = .JobCode.GetValueOrDefault()
            ParamsBat("@job_expense" & idxStr).Value = .ExpenseCode.GetValueOrDefault()
            ParamsBat("@nominal_code" & idxStr).Value = .NominalCode.GetValueOrDefault()
            ParamsBat("@nominal_desc" & idxStr).Value = .Description.GetValueOrDefault()
            ' The nominal VAT code is always written blank. The line's VAT code goes to tax_codes
            ' instead.
            ParamsBat("@nominal_vatcode" & idxStr).Value = ""
            ParamsBat("@tax_codes" & idxStr).Value = .VATCode.GetValueOrDefault()

            If SageConfig.Sage500Version >= 6 Then
                ' A slot with a blank nominal code gets line key 0, and any other slot gets the
                ' detail's LineNumber.
                If String.IsNullOrWhiteSpace(.NominalCode) Then
                    ParamsBat("@line_key" & idxStr).Value = 0
                Else
                    ParamsBat("@line_key" & idxStr).Value = .LineNumber
                End If
            End If

            ' Project codes and purchase orders go into the same slot suffix in prpim, so the line
            ' positions match the main row.
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                ParamsPr("@expcode" & idxStr).Value = .ExpRevCode.GetValueOrDefault()
                ParamsPr("@jobcode" & idxStr).Value = .ProjectCode.GetValueOrDefault()
                ParamsPr("@purchase_order" & idxStr).Value = .PurchaseOrder.GetValueOrDefault()
            End If

            ' Non-recoverable VAT amounts and retention settings are kept per slot in the DA0370
            ' table.
            If ProjectConfig.DA0370 Then
                Params370("@non_rec_vat_tran" & idxStr).Value = .CurrNonRecoverableVAT.GetValueOrDefault()
                Params370("@non_rec_vat_loc" & idxStr).Value = .LocalNonRecoverableVAT.GetValueOrDefault()
                Params370("@retention_code" & idxStr).Value = .RetentionCode.GetValueOrDefault()
                Params370("@retention_type" & idxStr).Value = .RetentionType.GetValueOrDefault()
            End If

        End With

        'Set analysis codes
        Dim anal As New PlAnalDTO()
        With anal
            .Analysis1 = detail.AnalysisCodes.Code1.GetValueOrDefault()
            .Analysis2 = detail.AnalysisCodes.Code2.GetValueOrDefault()
            .Analysis3 = detail.AnalysisCodes.Code3.GetValueOrDefault()

            ' A detail with no parent invoice gets a blank supplier and invoice.
            If detail.PLInvoiceDTO IsNot Nothing Then
                .Supplier = detail.PLInvoiceDTO.Account.GetValueOrDefault()
                .Invoice = detail.PLInvoiceDTO.ItemNo.GetValueOrDefault()
            Else
                .Supplier = ""
                .Invoice = ""
            End If
            ' Numbers lines from zero across pages, ten slots to a page, and left-pads to four
            ' characters. For example, page 2 slot 3 gives (2 - 1) * 10 + 3 - 1 = 12, stored as "
            ' 12". GetBatch matches this value against its zero-based index.
            .Line = ((pageNo - 1) * 10 + idx - 1).ToString().PadLeft(4)

        End With

        ' A planalm row is written only when at least one code is non-blank, and it is written
        ' here during parameter setup rather than in ExecuteInsert. Lines without codes therefore
        ' have no planalm row for GetBatch to find.
        If Not String.IsNullOrWhiteSpace(anal.Analysis1) OrElse
                Not String.IsNullOrWhiteSpace(anal.Analysis2) OrElse
                Not String.IsNullOrWhiteSpace(anal.Analysis3) Then
            PLAnalDAO.Insert(anal)
        End If
    End Sub

    Protected Overrides Sub SetItemParameters(ByVal transItem As IFinancialTransItem, ByVal pageNo As Integer)
        Dim item As PLInvoiceDTO = DirectCast(transItem, PLInvoiceDTO)

        With item
            ' Dated and EffectiveDate must both be set, or MethodInvocationException is thrown
            ' before any parameter of this item is touched.
            If Not .Dated.HasValue Then
                Throw New MethodInvocationException("Please add Dated range")
            End If
            If Not .EffectiveDate.HasValue Then
                Throw New MethodInvocationException("Please add Effective Date range")
            End If

            ParamsBat("@alpha").Value = .Alpha.GetValueOrDefault()
            ParamsBat("@analysis_codes1").Value = .AnalysisCodes.Code1.GetValueOrDefault()
            ParamsBat("@analysis_codes2").Value = .AnalysisCodes.Code2.GetValueOrDefault()
            ParamsBat("@analysis_codes3").Value = .AnalysisCodes.Code3.GetValueOrDefault()
            ' A missing authorisation date falls back to TodaysDate.FullDate, and a given date
            ' keeps only its date part.
            ParamsBat("@auth_date").Value = If(item.AuthoriserDate.HasValue = False, TodaysDate.FullDate,
                                           item.AuthoriserDate.GetValueOrDefault().Date)
            ParamsBat("@authoriser").Value = .Authoriser.GetValueOrDefault()
            ParamsBat("@control").Value = .ControlAccount.GetValueOrDefault

            ' The currency is stored blank when the account currency equals the BASECURR setting,
            ' and it holds the currency code only for foreign-currency accounts.
            ParamsBat("@currency").Value = If(.AccountCurrency.GetValueOrDefault = SageConfig.GetString("BASECURR"), _
                                              String.Empty, _
                                              .AccountCurrency.GetValueOrDefault())

            ParamsBat("@currency_amount").Value = .CurrencyGrossItemTotal
            ParamsBat("@local_amount").Value = .GrossItemTotal

            ParamsBat("@currency_operator").Value = item.CurrencyOperator.GetValueOrDefault()
            ParamsBat("@currency_type").Value = ""

            ParamsBat("@dated").Value = .Dated
            ' A missing due date falls back to the system clock's date, not to TodaysDate.
            ParamsBat("@due_date").Value = IIf(Not .DueDate.HasValue, DateTime.Now.Date, .DueDate.GetValueOrDefault.Date)
            ParamsBat("@effective_date").Value = .EffectiveDate.Value.Date

            ' With DA0659 on, the main row always gets rate 1.0, and the real rate and operator go
            ' to plinvem through ParamsE. Otherwise a non-zero rate with operator "*" is stored
            ' inverted and any other case is stored as given. For example, 2 with "*" gives 0.5
            ' and 2 with "/" gives 2. A zero rate is stored as 0, so no division by zero happens.
            If (ProjectConfig.DA0659) Then
                ParamsBat("@exchange_rate").Value = 1.0
            Else
                If (.AccountBaseCurrConv.ExchangeRate <> 0) AndAlso (.AccountBaseCurrConv.ConversionOperator = "*") Then
                    ParamsBat("@exchange_rate").Value = 1 / .AccountBaseCurrConv.ExchangeRate
                Else
                    ParamsBat("@exchange_rate").Value = .AccountBaseCurrConv.ExchangeRate
                End If
            End If
            ParamsBat("@fixed_rate").Value = ""


            ParamsBat("@name").Value = item.Name.GetValueOrDefault()
            ParamsBat("@our_reference").Value = item.OurReference.GetValueOrDefault()

            ParamsBat("@period").Value = .TransPeriod.GetValueOrDefault()
            ParamsBat("@plyear").Value = .TransYear.GetValueOrDefault()
            ' New rows always start with posting indicator "N" and posting selection "n".
            ParamsBat("@posting_ind").Value = "N"
            ParamsBat("@posting_sel").Value = "n"


            ParamsBat("@refernce").Value = .SecondReference.GetValueOrDefault()

            ' A missing retention amount is written as 0.
            ParamsBat("@retention_amount").Value = IIf(item.RetentionAmount.HasValue = False, 0, item.RetentionAmount)

            ParamsBat("@reg_status").Value = item.RegisteredStatus.GetValueOrDefault()
            ParamsBat("@sett_category").Value = .SettlementCategory.GetValueOrDefault()

            Dim sett1DueDate As Nullable(Of DateTime) = Nothing
            Dim sett2DueDate As Nullable(Of DateTime) = Nothing
            Dim sett3DueDate As Nullable(Of DateTime) = Nothing
            Dim sett4DueDate As Nullable(Of DateTime) = Nothing

            Dim sett1Discount As Double = 0
            Dim sett2Discount As Double = 0
            Dim sett3Discount As Double = 0
            Dim sett4Discount As Double = 0

            sett1DueDate = .SettlementDiscount1.SettleByDate.GetValueOrDefault()
            sett2DueDate = .SettlementDiscount1.SettleByDate.GetValueOrDefault()
            sett3DueDate = .SettlementDiscount1.SettleByDate.GetValueOrDefault()
            sett4DueDate = .SettlementDiscount1.SettleByDate.GetValueOrDefault()

            sett1Discount = .SettlementDiscount1.DiscountValue.GetValueOrDefault()
            sett2Discount = .SettlementDiscount2.DiscountValue.GetValueOrDefault()
            sett3Discount = .SettlementDiscount3.DiscountValue.GetValueOrDefault()
            sett4Discount = .SettlementDiscount4.DiscountValue.GetValueOrDefault()

            ' A settlement date is written only when it is present and its year is after 1900, and
            ' otherwise a database null is sent. For example, 1900-01-01 is stored as null.
            If (item.SettlementDiscount1.SettleByDate IsNot Nothing) AndAlso (item.SettlementDiscount1.SettleByDate.HasValue) AndAlso item.SettlementDiscount1.SettleByDate.Value.Year() > 1900 Then
                ParamsBat("@sett_due_date").Value = .SettlementDiscount1.SettleByDate
            Else
                ParamsBat("@sett_due_date").Value = SqlTypes.SqlDateTime.Null
            End If

            If (item.SettlementDiscount2.SettleByDate IsNot Nothing) AndAlso (item.SettlementDiscount2.SettleByDate.HasValue) AndAlso item.SettlementDiscount2.SettleByDate.Value.Year() > 1900 Then
                ParamsBat("@sett_due_date2").Value = .SettlementDiscount2.SettleByDate
            Else
                ParamsBat("@sett_due_date2").Value = SqlTypes.SqlDateTime.Null
            End If

            If (item.SettlementDiscount3.SettleByDate IsNot Nothing) AndAlso (item.SettlementDiscount3.SettleByDate.HasValue) AndAlso item.SettlementDiscount3.SettleByDate.Value.Year() > 1900 Then
                ParamsBat("@sett_due_date3").Value = .SettlementDiscount3.SettleByDate
            Else
                ParamsBat("@sett_due_date3").Value = SqlTypes.SqlDateTime.Null
            End If

            If (item.SettlementDiscount4.SettleByDate IsNot Nothing) AndAlso (item.SettlementDiscount4.SettleByDate.HasValue) AndAlso item.SettlementDiscount4.SettleByDate.Value.Year() > 1900 Then
                ParamsBat("@sett_due_date4").Value = .SettlementDiscount4.SettleByDate
            Else
                ParamsBat("@sett_due_date4").Value = SqlTypes.SqlDateTime.Null
            End If

            ' Each discount is taken from its own settlement entry, and a missing value gives 0.
            ParamsBat("@settlement_dis").Value = sett1Discount
            ParamsBat("@settlement_dis2").Value = sett2Discount
            ParamsBat("@settlement_dis3").Value = sett3Discount
            ParamsBat("@settlement_dis4").Value = sett4Discount

            ParamsBat("@short_name").Value = .ShortName.GetValueOrDefault()

            ' Generated invoices are keyed by ShortItemNumber and others by ItemNo. SaveDA0904
            ' makes the same choice for the extension rows.
            If item.IsInvoiceGenerated Then
                ParamsBat("@item").Value = item.ShortItemNumber
            Else
                ParamsBat("@item").Value = item.ItemNo
            End If

            ParamsBat("@page_no").Value = FormatPageNo(pageNo)
            ParamsBat("@supplier").Value = item.Account

            ' A missing user date takes the system clock's date, and a missing user name becomes
            ' an empty string.
            ParamsBat("@userdate").Value = IIf(.UserDate.HasValue = False, DateTime.Now.Date, .UserDate.GetValueOrDefault.Date)
            ParamsBat("@username").Value = IIf(.UserName Is Nothing, "", .UserName)
            ' A blank user time is filled from TodaysDate as HH:mm:ss. For example, "14:05:09"
            ' fits the eight-character parameter.
            If String.IsNullOrWhiteSpace(.UserTime) Then
                ParamsBat("@usertime").Value = TodaysDate.FullDateTime.ToString("HH:mm:ss")
            Else
                ParamsBat("@usertime").Value = .UserTime
            End If

            ParamsBat("@vat_amount").Value = 0
            If SageConfig.Sage500Version >= 6 Then
                ' The row's own value is this item's line count. The UPDATE below then replaces it
                ' across the batch with the running total.
                ParamsBat("@last_line_key").Value = item.DetailList.Count
            End If

            ' lastLine is a running total of detail lines across all items in the current
            ' save. It is then written to every plinvm row carrying this batch number. For
            ' example, two items of 3 and 4 lines leave 7.
            lastLine += item.DetailList.Count

            ' The total is a whole number concatenated into the statement, and the batch is bound
            ' as a parameter. item.PLInvoiceBatchDTO must not be Nothing. Each item repeats this
            ' UPDATE, so the rows of the batch end up holding the total reached by the last item
            ' processed.
            Dim sStatement As String = "UPDATE " & FullTableName("plinvm") & " SET last_line_key = " & lastLine &
                " WHERE batch = @batch"
            Dim updateParams As IDbParametersBuilder = CreateDbParametersBuilder()
            updateParams.Create.Name("batch").Type(DbType.String).Value(item.PLInvoiceBatchDTO.BatchNo)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, sStatement, updateParams.GetParameters())

            ' Builds the same slash form as FormatPageNo, used for the side tables below.
            Dim pg As String = "/" & pageNo.ToString("000")

            If ProjectConfig.DA1173 Then
                Dim psm As DA1173DTO = .DA1173Extension
                ' When ItemNo is Nothing, the item key is the first ten characters of the payment
                ' reference, which fits the Size(10) parameter. The DA1173Extension object must be
                ' present.
                Params1173("@item").Value =
                    If(item.ItemNo Is Nothing,
                            Mid(item.InvoiceExtra.PaymentReference, 1, 10),
                            item.ItemNo)
                Params1173("@page_no").Value = pg
                Params1173("@supplier").Value = item.Account
                Params1173("@pay_indicator").Value = psm.PayIndicator.GetValueOrDefault()
                Params1173("@dispute_code").Value = psm.DisputeCode.GetValueOrDefault()
                ' A missing dispute date is sent as a database null, and a missing dispute time as
                ' an empty string.
                Params1173("@dispute_date").Value = IIf(psm.DisputeDate.HasValue,
                                                            psm.DisputeDate, SqlTypes.SqlDateTime.Null)
                Params1173("@dispute_time").Value = IIf(psm.DisputeTime IsNot Nothing,
                                                            psm.DisputeTime, "")
                Params1173("@dispute_comments1").Value = psm.DisputeComment1.GetValueOrDefault()
                Params1173("@dispute_comments2").Value = psm.DisputeComment2.GetValueOrDefault()
                Params1173("@dispute_comments3").Value = psm.DisputeComment3.GetValueOrDefault()
                Params1173("@dispute_comments4").Value = psm.DisputeComment4.GetValueOrDefault()
                Params1173("@dispute_comments5").Value = psm.DisputeComment5.GetValueOrDefault()
            End If

            If ProjectConfig.DA0370 Then
                Params370("@default_ret_code").Value = .DefaultRetentionCode.GetValueOrDefault()
                ' When ItemNo is Nothing, ShortItemNumber is used. The DA0659 and project rows
                ' below use the same fallback.
                Params370("@item").Value =
                    If(item.ItemNo Is Nothing, item.ShortItemNumber, item.ItemNo)
                Params370("@normal_register").Value = .NormalRegister.GetValueOrDefault()
                Params370("@page_no").Value = pg
                Params370("@supplier").Value = item.Account.GetValueOrDefault()
                Params370("@vat_register").Value = .VATRegister.GetValueOrDefault()
                Params370("@vat_type").Value = .RegisterType.GetValueOrDefault()
                Params370("@ret_amt_calculated").Value = item.RetentionAmountCalculated

            End If

            If (ProjectConfig.DA0659) Then
                ' The operator and rate are recorded only when the rate differs from 1, and
                ' otherwise a space and 0 are written. For example, rate 1.25 with "/" gives "/"
                ' and 1.25, while rate 1 gives " " and 0.
                ParamsE("@exop1").Value = If((.AccountBaseCurrConv.ExchangeRate <> 1), .AccountBaseCurrConv.ConversionOperator.GetValueOrDefault(), " ")
                ParamsE("@exop2").Value = ""

                If item.AccountBaseCurrConv IsNot Nothing Then
                    ParamsE("@exrate1").Value = If((.AccountBaseCurrConv.ExchangeRate <> 1), .AccountBaseCurrConv.ExchangeRate, 0)
                Else
                    ParamsE("@exrate1").Value = 0
                End If
                ParamsE("@exrate2").Value = 0

                Dim pgE As String = "/" & pageNo.ToString("000")

                ParamsE("@page_no").Value = pgE
                ParamsE("@supplier").Value = item.Account
                ParamsE("@item").Value = If(item.ItemNo Is Nothing, item.ShortItemNumber, item.ItemNo)

            End If

            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                ParamsPr("@acc_num").Value = item.Account
                ' The project row uses a literal "/" delimiter and a three-digit page with no
                ' slash. For example, page 4 gives "/" and "004".
                ParamsPr("@inv_num").Value = If(item.ItemNo Is Nothing, item.ShortItemNumber, item.ItemNo)
                ParamsPr("@delimiter").Value = "/"
                Dim prPage As String = pageNo.ToString("000")
                ParamsPr("@page_num").Value = prPage
            End If

        End With
    End Sub

    Protected Overrides ReadOnly Property TableName() As String
        Get
            ' Main batch table. The inserts, the item and reference lookups and the list queries
            ' all read or write it.
            Return FullTableName("plinvm")
        End Get
    End Property

#Region " Data Methods"
    Protected Function InternalGetData(ByVal sqlStatement As String) As List(Of String)
        ' Returns the first column of every row as a string, or an empty list when the query
        ' returns nothing. CStr throws on a database null, so that column must be non-null.
        Dim retList As New List(Of String)
        Dim ds As DataSet = GetData(sqlStatement)
        If ds.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In ds.Tables(0).Rows
                retList.Add(CStr(row(0)))
            Next
        End If

        Return retList

    End Function

    Public Function GetBatchNumbers() As List(Of String) Implements IPLInvoiceBatchDAO.GetBatchNumbers
        Dim sql As String
        ' Same filter as GetBatchesForType, but the batch numbers come back as plain strings.
        If IsOracle Then
            sql = "Select distinct substr(t1.batch, 3,4)  from " & TableName & " t1, " & AuditTableName & " t2 " & _
                      "where t1.batch = t2.batchno and (batchstat='E' or batchstat='A')"
        Else
            sql = "select distinct(batch) from " & TableName & " t1 " & _
                      "join " & AuditTableName & " t2 on t1.batch=t2.batchno " & _
                      "where batchstat='E' or batchstat='A'"
        End If

        Return InternalGetData(sql)
    End Function

    Public Function GetOurReferenceNumbers() As List(Of String) Implements IPLInvoiceBatchDAO.GetOurReferenceNumbers
        ' Returns each distinct reference as stored, untrimmed.
        Return InternalGetData("select distinct(our_reference) from " & TableName)
    End Function

    Public Function GetSupplierInvoices() As List(Of String) Implements IPLInvoiceBatchDAO.GetSupplierInvoices
        ' Joins supplier and item with a single space in the SQL, using the + operator to
        ' concatenate the strings.
        Return InternalGetData("select supplier + ' ' + item from " & TableName)
    End Function

    Public Overloads Function GetData(ByVal supplier As String, ByVal invoice As String, ByVal ourReference As String, ByVal batch As String) As PLInvoiceDTO Implements IPLInvoiceBatchDAO.GetData
        Return Nothing
    End Function
#End Region

    Protected Overrides Function BuildBatchDTO(ByVal row As DataRow) As IFinancialBatch
        Return Nothing
    End Function

    Protected Overrides Function BuildDetailDTO(
        ByVal financialTransItem As Financial.IFinancialTransItem,
        ByVal row As DataRow,
        ByVal idx As Integer) _
        As IFinancialTransDetail

        Return Nothing
    End Function

    Protected Overrides Function BuildItemDTO(ByVal finBatch As Financial.IFinancialBatch, ByVal row As DataRow) As Financial.IFinancialTransItem
        Return Nothing
    End Function

End Class
