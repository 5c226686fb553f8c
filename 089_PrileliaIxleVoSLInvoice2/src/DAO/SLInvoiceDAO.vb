' Reads, saves and deletes sales ledger invoice batches by filling in the SQL text, parameter sets
' and per-item and per-detail values that the FinanceBatchDAO base class asks for. GetBatch loads
' a whole batch through SLInvoiceResultSetExtractor and then adds each detail's analysis codes
' from slanalm. The Set*Parameters overrides write values into the shared collections paramsBat,
' paramsPr, params370 and paramsE, which hold them until ExecuteInsert sends one page row. Some
' writes go straight to the database as they happen: slinvdem detail rows, slanalm analysis
' records, slinvhem headers and extension rows. The optional tables are switched on by
' ProjectConfig.DA0370, DA0659, DA1161 and the PR_INSTAL setting, and the SQL, the parameter
' definitions and the writes for each table are guarded by the same switch.
Imports System.Data.SqlTypes
Imports Spring.Data
Imports Spring.Data.Common
Imports Spring.Data.Core
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.SL
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.SLInvoice2.DAO.SL
Imports Prilelia.API.Common
Imports Prilelia.API.Framework
Imports Prilelia.API.Types


Namespace DAO
''' <summary>
''' Sales ledger invoice version of the finance batch DAO. The base class's table-name and SQL hooks
''' are overridden below with the slinvm family of tables, and the interface's SetTranKey and
''' ExistsOnSLItemM are implemented here.
''' </summary>
Public Class SLInvoiceDAO
    Inherits FinanceBatchDAO
    Implements ISLInvoiceDAO


#Region " Constructor "
    Public Sub New()
        MyBase.New(CStr(4))
    End Sub
#End Region

    ''' <summary>
    ''' Collaborators are assigned from outside and never created here, so each must be set before
    ''' the methods that use it run. SLAnalDAO is used by every detail save and every delete,
    ''' SLItemExtDAO only when DA1161 is on, and TodaysDate only when an item has no user date or
    ''' time of its own.
    ''' </summary>
    Public Property SLItemExtDAO() As ISLItemExtDAO
    Public Property SLAnalDAO() As ISLAnalDAO
    Public Property CustomerDAO() As ICustomerDAO
    Public Property ControlAccountDAO() As IControlAccountDAO
    Public Property SLInvoiceBatchAuditDAO() As ISLInvoiceBatchAuditDAO
    Public Property TodaysDate() As ITodaysDate
    ''' <summary>
    ''' Lists the batches of one type that have an audit row with status E or A. The slinvm rows are
    ''' joined to slbataudm on the batch number, and grouping by batch collapses the many page rows
    ''' of a batch into one result row. Each row becomes an SLInvoiceBatchDTO through
    ''' BatchDTORowMapper, which fills in only the batch number and the ledger.
    ''' </summary>
    Public Overrides Function GetBatchesForType(batchType As String) As IEnumerable(Of FinancialBatchDTO)
        Dim batches = New List(Of FinancialBatchDTO)()

        Dim sql As String = "select batch from " & FullTableName("slinvm") + _
        " t1 join " & FullTableName("slbataudm") + " t2 on t1.batch = t2.batchno " + _
        "where (batchstat = 'E'  or batchstat = 'A') and batchtype=@batchType group by batch"

        Dim dbpBuilder = CreateDbParametersBuilder()
        ' A null batchType is sent as an empty string, so it matches only audit rows whose
        ' batchtype is empty and never every type.
        dbpBuilder.Create().Name("batchType").Type(DbType.String).Value(If(batchType, ""))

        Return AdoTemplate.QueryWithRowMapper(Of FinancialBatchDTO)(CommandType.Text, _
                                                           sql, _
                                                           New BatchDTORowMapper(Of FinancialBatchDTO)(), _
                                                           dbpBuilder.GetParameters())
    End Function

    ''' <summary>
    ''' A blank or whitespace batch number returns Nothing before any query runs. Otherwise the
    ''' extractor builds the complete batch, with its invoices and their detail lists, from the
    ''' query that the SLInvoiceBatchQueryBuilder produces for that batch number.
    ''' </summary>
    Public Overrides Function GetBatch(batchno As String) As FinancialBatchDTO
        Dim queryBuilder As FinanceBatchQueryBuilder = CreateGetDataQueryBuilder()
        If String.IsNullOrWhiteSpace(batchno) Then
            Return Nothing
        End If
        queryBuilder.BatchNo = batchno
        Dim getDataSql As String = queryBuilder.BuildGetQuery()

        Dim resultsSetExtractor As New SLInvoiceResultSetExtractor()

        ' The extractor gets the same configuration objects as this DAO, so it reads the data in
        ' the same way that the save path writes it.
        resultsSetExtractor.SageConfig = SageConfig
        resultsSetExtractor.ProjectConfig = ProjectConfig
        Dim slInvoiceBatch As SLInvoiceBatchDTO = AdoTemplate.QueryWithResultSetExtractor(Of SLInvoiceBatchDTO)(CommandType.Text, getDataSql, resultsSetExtractor)
        ' No matching rows gives Nothing from the extractor, and the loop below is skipped.
        If slInvoiceBatch Is Nothing Then
            Return slInvoiceBatch
        End If
        For Each slinv In slInvoiceBatch.SLInvoiceList
            Dim analcodes = GetAnalysisCodes(slinv.Account, slinv.ItemNo)
            Dim linecount = 0
            For Each detail In slinv.DetailList
                If analcodes.ContainsKey(linecount) Then
                    detail.AnalysisCodes.Code1 = analcodes(linecount).Code1.GetValueOrDefault().TrimEnd()
                    detail.AnalysisCodes.Code2 = analcodes(linecount).Code2.GetValueOrDefault().TrimEnd()
                    detail.AnalysisCodes.Code3 = analcodes(linecount).Code3.GetValueOrDefault().TrimEnd()
                End If
                linecount += 1
            Next
        Next
        Return slInvoiceBatch
    End Function

    ''' <summary>
    ''' Reads every slanalm row for one customer and invoice and returns them as a dictionary built
    ''' by SLInvoiceAnalysisCodesResultSetExtractor. Both arguments are trimmed before binding, so a
    ''' Nothing account or item raises NullReferenceException.
    ''' </summary>
    Public Function GetAnalysisCodes(account As String, item As String) As Dictionary(Of Integer, AnalysisCodesDTO)
        Dim sql As String = "select line, analysis1, analysis2, analysis3 from " + FullTableName("slanalm") + " where customer=@customer and invoice=@invoice"

        Dim dbpBuilder = CreateDbParametersBuilder()
        dbpBuilder.Create().Name("customer").Type(DbType.String).Value(account.Trim)
        dbpBuilder.Create().Name("invoice").Type(DbType.String).Value(item.Trim)

        Return AdoTemplate.QueryWithResultSetExtractor(Of Dictionary(Of Integer, AnalysisCodesDTO))(CommandType.Text, sql, New SLInvoiceAnalysisCodesResultSetExtractor(), dbpBuilder.GetParameters())
    End Function

    ''' <summary>
    ''' GetBatch and the base class get the sales-invoice query builder through this hook, and it
    ''' sets the tables and columns the batch query reads.
    ''' </summary>
    Protected Overrides Function CreateGetDataQueryBuilder() As FinanceBatchQueryBuilder
        Return CreateQueryBuilder(Of SLInvoiceBatchQueryBuilder)()
    End Function

    Protected Overrides Function BuildBatchDTO(ByVal row As System.Data.DataRow) As IFinancialBatch
        ' do nothing batch dto is built in extractor/builder
        Return Nothing
    End Function


    ''' <summary>
    ''' The data row is not read. The item is created empty by the batch itself, and the DirectCast
    ''' throws InvalidCastException if the batch creates anything other than an SLInvoiceDTO.
    ''' </summary>
    Protected Overrides Function BuildItemDTO(ByVal finBatch As IFinancialBatch, ByVal row As System.Data.DataRow) As IFinancialTransItem
        ' do nothing item dto is built in extractor/builder
        Return DirectCast(finBatch.CreateItem(), SLInvoiceDTO)
    End Function

    ''' <summary>
    ''' As with items, the row and idx give no values here, and the new detail comes from the item's
    ''' own CreateDetail.
    ''' </summary>
    Protected Overrides Function BuildDetailDTO(ByVal financialTransItem As IFinancialTransItem, ByVal row As System.Data.DataRow, ByVal idx As Integer) As IFinancialTransDetail

        Dim ls = Format(idx, "00")
        ' do nothing detail dto is built in extractor/builder
        Return DirectCast(financialTransItem.CreateDetail(), SLInvoiceDetailDTO)
    End Function

#Region " Save Functions "

    ''' <summary>
    ''' Does nothing for a batch number that Exist does not find. DeleteSLAnal and DeleteDA1161Table
    ''' both reload the batch through GetBatch to learn its accounts and items, so both run before
    ''' MyBase.DeleteBatch.
    ''' </summary>
    Public Overrides Sub DeleteBatch(batchno As String)
        If Not Exist(batchno) Then
            Exit Sub
        End If

        DeleteSLAnal(batchno)

        DeleteSLInvde(batchno)
        DeleteSLInvhe(batchno)

        DeleteDA1161Table(batchno)

        DeleteDA0370Table(batchno)

        DeleteDA0659Table(batchno)

        DeletePrSi(batchno)

        MyBase.DeleteBatch(batchno)
    End Sub

    ''' <summary>
    ''' Removes the prsim rows for the batch, matched on batch_num with trailing spaces trimmed from
    ''' the number. It runs even when PR_INSTAL is not YES.
    ''' </summary>
    Protected Sub DeletePrSi(batchno As String)
        Dim batchesSql = "delete " & FullTableName("prsim") & " where batch_num =@batch_num"
        Dim dbpBuilder = CreateDbParametersBuilder()
        dbpBuilder.Create().Name("batch_num").Type(DbType.String).Value(batchno.TrimEnd)
        AdoTemplate.ExecuteNonQuery(CommandType.Text, batchesSql, dbpBuilder.GetParameters())
    End Sub

    ''' <summary>
    ''' The key column follows SageConfig.Sage500Version. Version 6 and later stores the batch in
    ''' batch, and older versions store it in batch_no, matching the column names SaveSLInvhe
    ''' writes.
    ''' </summary>
    Protected Sub DeleteSLInvhe(batchno As String)
        Try
            Dim batchesSql As String
            Dim dbpBuilder = CreateDbParametersBuilder()
            If SageConfig.Sage500Version >= 6 Then
                batchesSql = "delete " & FullTableName("slinvhem") & " where batch =@batch"
            Else
                batchesSql = "delete " & FullTableName("slinvhem") & " where batch_no =@batch"
            End If
            dbpBuilder.Create().Name("batch").Type(DbType.String).Value(batchno.TrimEnd)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, batchesSql, dbpBuilder.GetParameters())
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' BuildTranKey starts every trankey with the batch number padded to six characters, so the
    ''' first six characters of trankey pick out all of the batch's slinvdem rows.
    ''' </summary>
    Protected Sub DeleteSLInvde(batchno As String)
        Try
            Dim batchesSql As String
            batchesSql = "delete " & FullTableName("slinvdem") & " where SUBSTRING(trankey,1,6) = @batch"
            Dim dbpBuilder = CreateDbParametersBuilder()
            dbpBuilder.Create().Name("batch").Type(DbType.String).Value(batchno.TrimEnd)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, batchesSql, dbpBuilder.GetParameters())
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Relies on DeleteBatch having already checked Exist, because GetBatch returns Nothing for an
    ''' unknown batch and the loop would then fail. Each invoice's analysis rows are removed through
    ''' SLAnalDAO using the account alone.
    ''' </summary>
    Protected Sub DeleteSLAnal(batchno As String)
        Dim slInvoiceBatch = CType(GetBatch(batchno), SLInvoiceBatchDTO)
        For Each item In slInvoiceBatch.SLInvoiceList
            SLAnalDAO.Delete(item.Account)
        Next
    End Sub

    ''' <summary>
    ''' Runs only when DA1161 is on. It removes one extension row per invoice, keyed by account and
    ''' item number.
    ''' </summary>
    Protected Sub DeleteDA1161Table(batchno As String)
        If Not ProjectConfig.DA1161 Then Return
        Dim slInvoiceBatch = CType(GetBatch(batchno), SLInvoiceBatchDTO)
        For Each item In slInvoiceBatch.SLInvoiceList
            SLItemExtDAO.Delete(item.Account, item.ItemNo)
        Next
    End Sub

    ''' <summary>
    ''' Extension rows are saved first when DA1161 is on, then the slinvhem header rows, and last
    ''' the main page rows through MyBase.SaveBatch.
    ''' </summary>
    Public Overrides Sub SaveBatch(finBatch As FinancialBatchDTO)
        Dim slInvoiceBatch = CType(finBatch, SLInvoiceBatchDTO)

        If ProjectConfig.DA1161 Then
            SaveDA1161(slInvoiceBatch)
        End If

        ' With SageConfig.Sage500Version 6 or later each invoice gets its own header row. Older
        ' versions write a single row built from the first invoice, because their header is keyed
        ' by batch_no alone.
        If SageConfig.Sage500Version >= 6 Then
            For Each item In slInvoiceBatch.SLInvoiceList
                SaveSLInvhe(item)
            Next
        Else
            SaveSLInvhe(slInvoiceBatch.SLInvoiceList(0))
        End If

        MyBase.SaveBatch(slInvoiceBatch)
    End Sub

    ''' <summary>
    ''' Sends one page row from the values already set in the shared parameter collections, so the
    ''' batch, item and detail parameters must be filled before this is called for the page. The
    ''' main, DA0370 and DA0659 rows all take the slash form of the page number, so pageCnt 3 gives
    ''' "/003" in each, while the project row gets "003".
    ''' </summary>
    Protected Overrides Sub ExecuteInsert(pageCnt As Integer)
        Dim pageNo = FormatPageNo(pageCnt)
        paramsBat("@page_no").Value = pageNo

        AdoTemplate.ExecuteScalar(CommandType.Text, InsSql, paramsBat)

        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            paramsPr("@page_num").Value = (pageCnt).ToString("000") ' PageNo
            AdoTemplate.ExecuteScalar(CommandType.Text, InsSqlPr, paramsPr)
        End If

        If ProjectConfig.DA0370 Then
            params370("@page_no").Value = pageNo

            AdoTemplate.ExecuteScalar(CommandType.Text, InsSql370, params370)
        End If

        If ProjectConfig.DA0659 Then
            paramsE("@page_no").Value = pageNo
            AdoTemplate.ExecuteScalar(CommandType.Text, InsSqlE, paramsE)
        End If
    End Sub

    ''' <summary>
    ''' Builds one slinvhem header from an invoice. CType throws InvalidCastException if AccountDTO
    ''' is set to something other than a CustomerDTO, and a Nothing AccountDTO just leaves customer
    ''' empty.
    ''' </summary>
    Protected Sub SaveSLInvhe(slInvoice As SLInvoiceDTO)
        Dim customer = CType(slInvoice.AccountDTO, CustomerDTO)

        Dim slInvhe = New SLInvheDTO()

        With slInvoice
            slInvhe.BatchNo = .Batch.BatchNo
            slInvhe.customer = .Account
            slInvhe.Item = .ItemNo
            slInvhe.CVatState = .CVatState
            slInvhe.ECVatReg = .ECVatReg
            ' CVatState and ECVatReg were copied above and are replaced here only when the invoice
            ' has none. In that case they fall back to the customer's values, or to "" when there
            ' is no customer.
            If .CVatState Is Nothing Then
                slInvhe.CVatState = If(customer IsNot Nothing, customer.VatState, "")
            End If
            If .ECVatReg Is Nothing Then
                slInvhe.ECVatReg = If(customer IsNot Nothing, customer.ECVatReg, "")
            End If
            ' A missing OVatState falls back to the ECSTATE configuration string, while a missing
            ' SSDState or Spare becomes "".
            If .OVatState IsNot Nothing Then
                slInvhe.OVatState = .OVatState
            Else
                slInvhe.OVatState = SageConfig.GetString("ECSTATE")
            End If

            If .HSSDState IsNot Nothing Then
                slInvhe.SSDState = .HSSDState
            Else
                slInvhe.SSDState = ""
            End If
            If .Spare IsNot Nothing Then
                slInvhe.Spare = .Spare
            Else
                slInvhe.Spare = ""
            End If
        End With

        Dim dbpBuilder = CreateDbParametersBuilder()

        ' Version 6 and later, or IsSage1000, keys each header by batch, customer and item. Older
        ' versions key it by batch_no only. The sizes 6, 8 and 10 match the batch, customer and
        ' item parameters used elsewhere in this class.
        If SageConfig.Sage500Version >= 6 OrElse SageConfig.IsSage1000 Then
            dbpBuilder.Create().Name("batch").Type(DbType.String).Size(6).Value(slInvhe.BatchNo)
            dbpBuilder.Create().Name("customer").Type(DbType.String).Size(8).Value(slInvhe.customer)
            dbpBuilder.Create().Name("item").Type(DbType.String).Size(10).Value(slInvhe.Item)
        Else
            dbpBuilder.Create().Name("batch_no").Type(DbType.String).Size(6).Value(slInvhe.BatchNo)
        End If

        With dbpBuilder
            .Create().Name("ovatstate").Type(DbType.String).Size(3).Value(slInvhe.OVatState)
            .Create().Name("cvatstate").Type(DbType.String).Size(3).Value(slInvhe.CVatState)
            .Create().Name("ecvatreg").Type(DbType.String).Size(15).Value(slInvhe.ECVatReg)
            .Create().Name("ssdstate").Type(DbType.String).Size(3).Value(slInvhe.SSDState)
            .Create().Name("spare").Type(DbType.String).Size(5).Value(slInvhe.Spare)
        End With

        ' The column list and the VALUES list are built with the same condition as the parameters
        ' above, so the named placeholders always match the parameters that were created.
        Dim sql As String = "INSERT INTO " & FullTableName("slinvhem") & _
            "(" & If(SageConfig.Sage500Version >= 6 OrElse SageConfig.IsSage1000, "batch,customer,item,", "batch_no,") & _
            "ovatstate,cvatstate,ecvatreg,ssdstate,spare) VALUES (" & _
                     If(SageConfig.Sage500Version >= 6 OrElse SageConfig.IsSage1000, "@batch,@customer,@item,", "@batch_no,") & _
            "@ovatstate,@cvatstate,@ecvatreg,@ssdstate,@spare)"

        AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbpBuilder.GetParameters())
    End Sub

    ''' <summary>
    ''' Writes one extension row per invoice through SLItemExtDAO, copying the payment reference,
    ''' the five extra fields and the received date. Every invoice must have a non-null
    ''' InvoiceExtra, because its members are read directly.
    ''' </summary>
    Protected Sub SaveDA1161(slInvoiceBatch As SLInvoiceBatchDTO)

        For Each slInvoice In slInvoiceBatch.SLInvoiceList
            Dim itemExtra = New InvoiceExtraDTO()
            itemExtra.Account = slInvoice.Account
            itemExtra.Item = slInvoice.ItemNo
            itemExtra.PaymentReference = slInvoice.InvoiceExtra.PaymentReference.GetValueOrDefault
            itemExtra.InvoiceExtra1 = slInvoice.InvoiceExtra.InvoiceExtra1
            itemExtra.InvoiceExtra2 = slInvoice.InvoiceExtra.InvoiceExtra2
            itemExtra.InvoiceExtra3 = slInvoice.InvoiceExtra.InvoiceExtra3
            itemExtra.InvoiceExtra4 = slInvoice.InvoiceExtra.InvoiceExtra4
            itemExtra.InvoiceExtra5 = slInvoice.InvoiceExtra.InvoiceExtra5
            itemExtra.InvoiceReceivedDate = slInvoice.InvoiceExtra.InvoiceReceivedDate.GetValueOrDefault
            SLItemExtDAO.Save(itemExtra)
        Next
    End Sub

    ''' <summary>
    ''' Adds one audit row per batch with status E and type I. That makes a newly saved batch
    ''' visible to GetBatchesForType("I"), which selects statuses E and A. Spare takes the user name
    ''' of the first item, and First throws InvalidOperationException for a batch with no items.
    ''' </summary>
    Protected Overrides Sub InsertAuditData(finBatch As IFinancialBatch)
        Dim slInvoiceBatch = CType(finBatch, SLInvoiceBatchDTO)

        Dim slInvBatAudit = New BatchAuditDTO() With {.BatchNo = slInvoiceBatch.BatchNo,
                              .Batchstat = "E",
                              .Batchtype = "I",
                               .Spare = CType(slInvoiceBatch.Items.Select(Function(slitems) slitems).First(), SLInvoiceDTO).UserName.GetValueOrDefault()}

        SLInvoiceBatchAuditDAO.Insert(slInvBatAudit)
    End Sub

    ''' <summary>
    ''' Puts the batch number into every active parameter set. params370, paramsE and paramsPr are
    ''' Nothing when their switch is off, because the Create*Parameters methods return Nothing then,
    ''' so each write sits behind the same switch.
    ''' </summary>
    Protected Overrides Sub SetBatchParameters(finBatch As IFinancialBatch)
        Dim slInvoiceBatch = CType(finBatch, SLInvoiceBatchDTO)

        With slInvoiceBatch
            paramsBat("@batch").Value = .BatchNo
            If ProjectConfig.DA0370 Then
                params370("@batch").Value = slInvoiceBatch.BatchNo
            End If

            If ProjectConfig.DA0659 Then
                paramsE("@batch").Value = slInvoiceBatch.BatchNo
            End If

            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                paramsPr("@batch_num").Value = slInvoiceBatch.BatchNo
            End If

        End With
    End Sub

    ''' <summary>
    ''' Fills the page-row header fields of paramsBat, plus the project, DA0370 and DA0659 sets when
    ''' they are active.
    ''' </summary>
    Protected Overrides Sub SetItemParameters(transItem As IFinancialTransItem, ByVal pageNo As Integer)

        Dim slInvoice = CType(transItem, SLInvoiceDTO)
        Dim transDated As Object = DBNull.Value
        With slInvoice
            paramsBat("@page_no").Value = FormatPageNo(pageNo)
            ' Currency total plus VAT, so 100 plus 20 gives 120. The local total comes from
            ' GrossItemTotal, and total_vat is always 0.
            paramsBat("@total_amount").Value = .CurrencyItemTotal + .VATTotal
            paramsBat("@total_local_amt").Value = .GrossItemTotal
            paramsBat("@total_vat").Value = 0
            paramsBat("@customer").Value = .Account.GetValueOrDefault()
            paramsBat("@name").Value = .Name.GetValueOrDefault()
            paramsBat("@alpha").Value = .Alpha.GetValueOrDefault()
            paramsBat("@analysis_codes1").Value = .AnalysisCodes.Code1.GetValueOrDefault()
            paramsBat("@analysis_codes2").Value = .AnalysisCodes.Code2.GetValueOrDefault()
            paramsBat("@analysis_codes3").Value = .AnalysisCodes.Code3.GetValueOrDefault()
            paramsBat("@control").Value = .Control.GetValueOrDefault()

            paramsBat("@fixed_rate").Value = .FixedRate.GetValueOrDefault()
            paramsBat("@refernce").Value = .SecondReference.GetValueOrDefault()
            paramsBat("@due_date").Value = .DueDate.GetValueOrDefault().Date

            ' The currency is stored blank when the account currency equals the BASECURR setting.
            ' An account in the base currency therefore gets "", and any other currency code is
            ' kept.
            paramsBat("@currency").Value = If(.AccountCurrency.GetValueOrDefault() = SageConfig.GetString("BASECURR"), String.Empty,
                                              .AccountCurrency.GetValueOrDefault())

            ' A settlement date is sent as DBNull.Value when it has no value or equals the default
            ' DateTime, and as the date otherwise.
            paramsBat("@disc_sett_date").Value = If(Not .SettlementDiscount1.SettleByDate.Equals(New DateTime()) AndAlso .SettlementDiscount1.SettleByDate.HasValue, .SettlementDiscount1.SettleByDate, DBNull.Value)
            paramsBat("@disc_sett_date2").Value = If(Not .SettlementDiscount2.SettleByDate.Equals(New DateTime()) AndAlso .SettlementDiscount2.SettleByDate.HasValue, .SettlementDiscount2.SettleByDate, DBNull.Value)
            paramsBat("@disc_sett_date3").Value = If(Not .SettlementDiscount3.SettleByDate.Equals(New DateTime()) AndAlso .SettlementDiscount3.SettleByDate.HasValue, .SettlementDiscount3.SettleByDate, DBNull.Value)
            paramsBat("@disc_sett_date4").Value = If(Not .SettlementDiscount4.SettleByDate.Equals(New DateTime()) AndAlso .SettlementDiscount4.SettleByDate.HasValue, .SettlementDiscount4.SettleByDate, DBNull.Value)

            ' Discount values with no value become 0.0.
            paramsBat("@discount_value").Value = If(.SettlementDiscount1.DiscountValue.HasValue, .SettlementDiscount1.DiscountValue.Value, 0.0)
            paramsBat("@discount_value2").Value = If(.SettlementDiscount2.DiscountValue.HasValue, .SettlementDiscount2.DiscountValue.Value, 0.0)
            paramsBat("@discount_value3").Value = If(.SettlementDiscount3.DiscountValue.HasValue, .SettlementDiscount3.DiscountValue.Value, 0.0)
            paramsBat("@discount_value4").Value = If(.SettlementDiscount4.DiscountValue.HasValue, .SettlementDiscount4.DiscountValue.Value, 0.0)

            ' With DA0659 on, exchange_rate here holds 0 when the rate is exactly 1.0 and 1 for
            ' any other rate, with a blank operator, and the rate itself goes to slinvem through
            ' SetItemDA0659Parameters. Without DA0659, a nonzero rate with operator "*" is stored
            ' as its reciprocal with "*", so 4.0 becomes 0.25. Every other case is stored
            ' unchanged.
            If ProjectConfig.DA0659 AndAlso (.AccountBaseCurrConv.ExchangeRate <> 1.0 OrElse .AccountBaseCurrConv.ExchangeRate = 1.0) Then
                paramsBat("@exchange_rate").Value = If(.AccountBaseCurrConv.ExchangeRate = 1.0, 0, 1)
                paramsBat("@currency_operator").Value = " "
            ElseIf Not ProjectConfig.DA0659 AndAlso .AccountBaseCurrConv.ExchangeRate <> 0.0 AndAlso .AccountBaseCurrConv.ConversionOperator = "*" Then
                paramsBat("@exchange_rate").Value = 1 / (.AccountBaseCurrConv.ExchangeRate)
                paramsBat("@currency_operator").Value = .AccountBaseCurrConv.ConversionOperator
            Else
                paramsBat("@exchange_rate").Value = .AccountBaseCurrConv.ExchangeRate
                paramsBat("@currency_operator").Value = .AccountBaseCurrConv.ConversionOperator
            End If

            paramsBat("@item").Value = .ItemNo.GetValueOrDefault()
            paramsBat("@username").Value = .UserName.GetValueOrDefault()

            ' With no user date the current date from TodaysDate is used. A blank user time takes
            ' the current time in 24-hour form, for example "14:05:09".
            If .UserDate.HasValue Then
                paramsBat("@userdate").Value = .UserDate.Value
            Else
                paramsBat("@userdate").Value = TodaysDate.FullDate()
            End If

            If String.IsNullOrWhiteSpace(.UserTime) Then
                paramsBat("@usertime").Value = TodaysDate.FullDateTime.ToString("HH:mm:ss")
            Else
                paramsBat("@usertime").Value = .UserTime
            End If
            paramsBat("@customer").Value = .Account.GetValueOrDefault()

            paramsBat("@currency_type").Value = .CustomerType.GetValueOrDefault()
            paramsBat("@customer_order_num").Value = .CustomerOrderNumber.GetValueOrDefault()
            paramsBat("@sett_category").Value = .SettlementCategory.GetValueOrDefault()
            paramsBat("@short_name").Value = .ShortName.GetValueOrDefault()
            paramsBat("@payment_method").Value = .PaymentMethod.GetValueOrDefault()
            paramsBat("@direct_debit").Value = .DirectDebit.GetValueOrDefault()

            paramsBat("@period").Value = .TransPeriod.GetValueOrDefault()
            paramsBat("@posting_ind").Value = .PostingIndicator.GetValueOrDefault()
            paramsBat("@sales_type").Value = .SalesType.GetValueOrDefault()
            paramsBat("@slyear").Value = .TransYear.GetValueOrDefault()
            ' A missing Dated or EffectiveDate is sent as DBNull.Value through transDated.
            If .Dated IsNot Nothing Then
                paramsBat("@dated").Value = .Dated.GetValueOrDefault()
            Else
                paramsBat("@dated").Value = transDated
            End If

            If .EffectiveDate IsNot Nothing Then
                paramsBat("@effective_date").Value = .EffectiveDate.GetValueOrDefault()
            Else
                paramsBat("@effective_date").Value = transDated
            End If

            ' last_line_key holds the detail count of the whole invoice and is repeated on every
            ' page row. The parameter exists only under this same version test in
            ' CreateParameters.
            If SageConfig.Version >= 6 OrElse SageConfig.IsSage1000 Then
                paramsBat("@last_line_key").Value = .DetailList.Count()
            End If

            ' The project row gets its page number without the slash ("002") and a literal "/" in
            ' the delimiter column.
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                paramsPr("@inv_num").Value = .ItemNo.GetValueOrDefault()
                paramsPr("@acc_num").Value = .Account.GetValueOrDefault()
                paramsPr("@delimiter").Value = "/"
                Dim ls_pageno = (pageNo).ToString("000")
                paramsPr("@page_num").Value = ls_pageno
            End If

            If ProjectConfig.DA0370 Then
                SetItemDA0370Parameters(slInvoice, pageNo)
            End If

            If ProjectConfig.DA0659 Then
                SetItemDA0659Parameters(slInvoice, pageNo)
            End If
        End With

    End Sub


    ''' <summary>
    ''' Sets the DA0370 values for one item. A Nothing VAT register is sent as "", and page_no uses
    ''' the same slash form as the main row.
    ''' </summary>
    Private Sub SetItemDA0370Parameters(slInvoice As SLInvoiceDTO, pageno As Integer)
        params370("@item").Value = slInvoice.ItemNo.GetValueOrDefault()
        params370("@customer").Value = slInvoice.Account.GetValueOrDefault()
        If slInvoice.VATRegister IsNot Nothing Then
            params370("@vat_register").Value = slInvoice.VATRegister.GetValueOrDefault()
        Else
            params370("@vat_register").Value = ""
        End If
        params370("@normal_register").Value = slInvoice.NormalRegister.GetValueOrDefault()
        params370("@vat_type").Value = slInvoice.RegisterType.GetValueOrDefault()
        params370("@page_no").Value = FormatPageNo(pageno)
    End Sub

    ''' <summary>
    ''' Sets the DA0659 values for one item. The second rate is always 0 and the second operator is
    ''' always empty.
    ''' </summary>
    Private Sub SetItemDA0659Parameters(slInvoice As SLInvoiceDTO, pageno As Integer)
        paramsE("@item").Value = slInvoice.ItemNo.GetValueOrDefault()
        paramsE("@customer").Value = slInvoice.Account.GetValueOrDefault()
        With slInvoice
            If .AccountBaseCurrConv.ExchangeRate = 0.0 AndAlso Not ProjectConfig.DA0659 AndAlso .AccountBaseCurrConv.ConversionOperator = "*" Then
                paramsE("@exchange_rate1").Value = 1 / (.AccountBaseCurrConv.ExchangeRate)
            Else
                ' A rate of exactly 1.0 is stored as 0.0 and any other rate as it is, so 1.0 gives
                ' 0.0 and 1.25 gives 1.25.
                paramsE("@exchange_rate1").Value = If(.AccountBaseCurrConv.ExchangeRate <> 1.0, .AccountBaseCurrConv.ExchangeRate, 0.0)
            End If
            paramsE("@exchange_rate2").Value = 0
            ' The operator is blanked for a rate of 1.0 and kept for any other rate, to go with
            ' exchange_rate1.
            paramsE("@operator_1").Value = If(.AccountBaseCurrConv.ExchangeRate <> 1.0, .AccountBaseCurrConv.ConversionOperator.GetValueOrDefault(), " ")
            paramsE("@operator_2").Value = ""
            paramsE("@page_no").Value = FormatPageNo(pageno)
        End With
    End Sub

    ''' <summary>
    ''' In a custom numeric format the "/" is a literal, so 7 gives "/007" and 12 gives "/012".
    ''' Pages 1 to 999 fit the four-character page_no parameters, while 1000 would give "/1000".
    ''' </summary>
    Protected Overrides Function FormatPageNo(pageNo As Integer) As String
        Return pageNo.ToString("/000")
    End Function

    ''' <summary>
    ''' idx is the 1-based slot on the page, and ToString("00") turns it into the suffix "01" to
    ''' "10" that names the matching slot in CreateParameters. Values go into paramsBat and paramsPr
    ''' for the page insert, while the slinvdem row and the analysis record are written at once.
    ''' </summary>
    Protected Overrides Sub SetDetailParameters(finDetails As IFinancialTransDetail, pageNo As Integer, idx As Integer)

        Dim slInvoiceDetail = CType(finDetails, SLInvoiceDetailDTO)


        Dim ls_n = (idx).ToString("00")

        With slInvoiceDetail

            ' A detail without a currency value fills its slot with 0.00. vat_codes is always sent
            ' empty, and the detail's VAT code goes into tax_codes.
            If .CurrencyValue.HasValue Then
                paramsBat("@currency_amounts" + ls_n).Value = .CurrencyValue.GetValueOrDefault()
            Else
                paramsBat("@currency_amounts" + ls_n).Value = 0.00
            End If
            paramsBat("@description" + ls_n).Value = .Description.GetValueOrDefault()
            paramsBat("@vat_codes" + ls_n).Value = String.Empty
            paramsBat("@tax_codes" + ls_n).Value = .VATCode.GetValueOrDefault()

            paramsBat("@nominal_codes" + ls_n).Value = .NominalCode.GetValueOrDefault()

            ' The local amount is passed through Utils.NewRound with SageConfig.LocDp() before it
            ' is bound.
            paramsBat("@local_amounts" + ls_n).Value = Utils.NewRound(.LocalValue.GetValueOrDefault(), SageConfig.LocDp())

            ' The job code is written to both job columns, and both are empty when there is no job
            ' code.
            If .JobCode IsNot Nothing Then
                paramsBat("@job_exp_codes" + ls_n).Value = .JobCode.ToString()
                paramsBat("@job_codes" + ls_n).Value = .JobCode.ToString()
            Else
                paramsBat("@job_exp_codes" + ls_n).Value = String.Empty
                paramsBat("@job_codes" + ls_n).Value = String.Empty
            End If
            paramsBat("@goods_vat_ind" + ls_n).Value = .GoodsVATIndicator.GetValueOrDefault()

            ' line_key slots exist only under this version test, the same one used in
            ' CreateParameters and InsertSQL.
            If SageConfig.Version >= 6 OrElse SageConfig.IsSage1000 Then
                paramsBat("@line_key" + ls_n).Value = .LineNumber()
            End If

            If SageConfig.GetBool("PR_INSTAL") Then
                paramsPr("@expcode" + ls_n).Value = .ExpRevCode.GetValueOrDefault()
                paramsPr("@jobcode" + ls_n).Value = .ProjectCode.GetValueOrDefault()
            End If

            ' The slinvdem row is written only when the parent invoice has a batch with a number,
            ' because the trankey is built from it. Page 2, slot 3 of batch B00012, customer ACME,
            ' invoice INV1 gives "B00012ACME    INV1      /0022", which is 29 characters long and
            ' fits the trankey parameter.
            If slInvoiceDetail.SLInvoiceDTO.Batch IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(slInvoiceDetail.SLInvoiceDTO.Batch.BatchNo) Then
                .TranKey = SetTranKey(slInvoiceDetail.SLInvoiceDTO.Batch.BatchNo, slInvoiceDetail.SLInvoiceDTO.Account, slInvoiceDetail.SLInvoiceDTO.ItemNo, pageNo, idx - 1)
                .Commodity = slInvoiceDetail.Commodity.GetValueOrDefault()
                .CountryOrigin = slInvoiceDetail.CountryOrigin.GetValueOrDefault()
                .CSSDState = slInvoiceDetail.CSSDState.GetValueOrDefault()
                .DeliveryTerms = slInvoiceDetail.DeliveryTerms.GetValueOrDefault()
                .HeldHere = slInvoiceDetail.HeldHere.GetValueOrDefault()
                .LocalValueProcess = slInvoiceDetail.LocalValueProcess.GetValueOrDefault()
                .Nature = slInvoiceDetail.Nature.GetValueOrDefault()
                .ProcessIndicator = slInvoiceDetail.ProcessIndicator.GetValueOrDefault()
                .ProductGfp = slInvoiceDetail.ProductGfp.GetValueOrDefault()
                .SSdstate = slInvoiceDetail.SSdstate.GetValueOrDefault()
                .SuppUnitQty = slInvoiceDetail.SuppUnitQty.GetValueOrDefault()
                .TransportMode = slInvoiceDetail.TransportMode.GetValueOrDefault()
                .TranValProcess = slInvoiceDetail.TranValProcess.GetValueOrDefault()
                .WarehouseGfp = slInvoiceDetail.WarehouseGfp.GetValueOrDefault()
                .Spare = slInvoiceDetail.Spare.GetValueOrDefault()
                ' A detail without a StatInd is saved with "Y".
                If slInvoiceDetail.StatInd IsNot Nothing Then
                    .StatInd = slInvoiceDetail.StatInd
                Else
                    .StatInd = "Y"
                End If

                Dim dbpBuilder = CreateDbParametersBuilder()

                With dbpBuilder
                    ' Each string is trimmed of trailing spaces, and Nothing becomes String.Empty.
                    ' Numeric fields without a value are sent as 0.
                    .Create().Name("commodity").Type(DbType.String).Size(12).Value(If(slInvoiceDetail.Commodity IsNot Nothing, slInvoiceDetail.Commodity.TrimEnd(), String.Empty))
                    .Create().Name("country_orig").Type(DbType.String).Size(3).Value(If(slInvoiceDetail.CountryOrigin IsNot Nothing, slInvoiceDetail.CountryOrigin.TrimEnd(), String.Empty))
                    .Create().Name("cssdstate").Type(DbType.String).Size(3).Value(If(slInvoiceDetail.CSSDState IsNot Nothing, slInvoiceDetail.CSSDState.TrimEnd(), String.Empty))
                    .Create().Name("delterms").Type(DbType.String).Size(3).Value(If(slInvoiceDetail.DeliveryTerms IsNot Nothing, slInvoiceDetail.DeliveryTerms.TrimEnd(), String.Empty))
                    .Create().Name("heldhere").Type(DbType.String).Size(1).Value(If(slInvoiceDetail.HeldHere IsNot Nothing, slInvoiceDetail.HeldHere.TrimEnd(), String.Empty))
                    .Create().Name("locvalprocess").Type(DbType.Double).Value(If(slInvoiceDetail.LocalValueProcess.HasValue, slInvoiceDetail.LocalValueProcess, 0D))
                    .Create().Name("nature").Type(DbType.String).Size(2).Value(If(slInvoiceDetail.Nature IsNot Nothing, slInvoiceDetail.Nature.TrimEnd(), String.Empty))
                    .Create().Name("procind").Type(DbType.String).Size(1).Value(If(slInvoiceDetail.ProcessIndicator IsNot Nothing, slInvoiceDetail.ProcessIndicator.TrimEnd(), String.Empty))
                    .Create().Name("product_gfp").Type(DbType.String).Size(20).Value(If(slInvoiceDetail.ProductGfp IsNot Nothing, slInvoiceDetail.ProductGfp.TrimEnd(), String.Empty))
                    .Create().Name("statind").Type(DbType.String).Size(1).Value(If(slInvoiceDetail.StatInd IsNot Nothing, slInvoiceDetail.StatInd.TrimEnd(), String.Empty))
                    .Create().Name("suppunitqty").Type(DbType.Double).Value(If(slInvoiceDetail.SuppUnitQty.HasValue, slInvoiceDetail.SuppUnitQty, 0D))

                    .Create().Name("trankey").Type(DbType.String).Size(29).Value(If(slInvoiceDetail.TranKey IsNot Nothing, slInvoiceDetail.TranKey.TrimEnd(), String.Empty))

                    .Create().Name("transportmode").Type(DbType.String).Size(1).Value(If(slInvoiceDetail.TransportMode IsNot Nothing, slInvoiceDetail.TransportMode.TrimEnd(), String.Empty))
                    .Create().Name("trnvalprocess").Type(DbType.Double).Value(If(slInvoiceDetail.TranValProcess.HasValue, slInvoiceDetail.TranValProcess, 0D))

                    .Create().Name("weightkg").Type(DbType.Double).Value(If(slInvoiceDetail.WeightKg.HasValue, slInvoiceDetail.WeightKg, 0D))

                    .Create().Name("wh_gfp").Type(DbType.String).Size(2).Value(If(slInvoiceDetail.WarehouseGfp IsNot Nothing, slInvoiceDetail.WarehouseGfp.TrimEnd(), String.Empty))

                    .Create().Name("ssdstate").Type(DbType.String).Size(3).Value(If(slInvoiceDetail.SSdstate IsNot Nothing, slInvoiceDetail.SSdstate.TrimEnd(), String.Empty))

                    .Create().Name("spare").Type(DbType.String).Size(4).Value(If(slInvoiceDetail.Spare IsNot Nothing, slInvoiceDetail.Spare.TrimEnd(), String.Empty))
                End With

                Dim sql As String = "INSERT INTO " & FullTableName("slinvdem") & _
                    "(commodity,country_orig,cssdstate,delterms,heldhere,locvalprocess,nature,procind,product_gfp,statind,suppunitqty," & _
                    "trankey,transportmode,trnvalprocess,weightkg,wh_gfp,ssdstate,spare) VALUES (@commodity,@country_orig,@cssdstate,@delterms,@heldhere,@locvalprocess,@nature,@procind,@product_gfp,@statind,@suppunitqty," & _
                           "@trankey,@transportmode,@trnvalprocess,@weightkg,@wh_gfp,@ssdstate,@spare)"

                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, dbpBuilder.GetParameters())
            End If

            ' An analysis record is saved for every detail, whether or not a slinvdem row was
            ' written. Line is (pageNo - 1) * 10 + idx - 1, left-padded with spaces to four
            ' characters, so page 2, slot 3 gives "  12", the number GetBatch uses to find these
            ' codes again.
            Dim analrecord = New SLAnalDTO()
            analrecord.AnalysisCode1 = slInvoiceDetail.AnalysisCodes.Code1
            analrecord.AnalysisCode2 = slInvoiceDetail.AnalysisCodes.Code2
            analrecord.AnalysisCode3 = slInvoiceDetail.AnalysisCodes.Code3
            analrecord.Customer = slInvoiceDetail.SLInvoiceDTO.Account
            analrecord.Item = slInvoiceDetail.SLInvoiceDTO.ItemNo
            analrecord.Line = ((pageNo - 1) * 10 + idx - 1).ToString().PadLeft(4)
            SLAnalDAO.Save(analrecord)

        End With
    End Sub

    Protected Function BuildTranKey(ByVal batch As String, ByVal customer As String, ByVal invoice As String, ByVal pageNo As Integer, ByVal line As Integer) As String
        Dim tmpBatch As String = LSet(batch, 6)
        Dim tmpCustomer As String = LSet(customer, 8)
        Dim tmpInvoice As String = LSet(invoice, 10)
        Return tmpBatch + tmpCustomer + tmpInvoice + "/" + Format(pageNo, "000") + Format(line, "0")
    End Function

    ''' <summary>
    ''' Public entry point through the interface. It returns exactly what BuildTranKey builds.
    ''' </summary>
    Public Function SetTranKey(ByVal batch As String, ByVal customer As String, ByVal invoice As String, ByVal pageNo As Integer, ByVal line As Integer) As String Implements ISLInvoiceDAO.SetTranKey
        Return BuildTranKey(batch, customer, invoice, pageNo, line)
    End Function

    ''' <summary>
    ''' The blank detail gets a new parent invoice, so code that reads slInvoiceDetail.SLInvoiceDTO,
    ''' such as SetDetailParameters, has an invoice object to read.
    ''' </summary>
    Protected Overrides Function CreateBlankDetail() As IFinancialTransDetail
        Return DirectCast(New SLInvoiceDetailDTO() With {.SLInvoiceDTO = New SLInvoiceDTO()}, SLInvoiceDetailDTO)

    End Function

    ''' <summary>
    ''' Names the batch-number column and the tables that each optional feature writes to. All of
    ''' them go through FullTableName, like the SQL built elsewhere in this class.
    ''' </summary>
    Protected Overrides ReadOnly Property BatchNoField() As String
        Get
            Return "batch"
        End Get
    End Property

    Protected Overrides ReadOnly Property TableName() As String
        Get
            Return FullTableName("slinvm")
        End Get
    End Property

    Protected Overrides ReadOnly Property AuditTableName As String
        Get
            Return FullTableName("slbataudm")
        End Get
    End Property

    Protected Overrides ReadOnly Property ProjectTable() As String
        Get
            Return FullTableName("prsim")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0370Table As String
        Get
            Return FullTableName("slinvgm")
        End Get
    End Property

    Protected Overrides ReadOnly Property DA0659Table As String
        Get
            Return FullTableName("slinvem")
        End Get
    End Property

    ''' <summary>
    ''' Defines every parameter of the main page insert. InsertSQL uses positional "?" placeholders,
    ''' so the order of definition here is the binding order and must match InsertSQL's column list
    ''' item for item. Each repeating group has ten slots, with suffixes "01" to "10", which is the
    ''' range idx can take in SetDetailParameters.
    ''' </summary>
    Protected Overrides Function CreateParameters() As IDbParameters
        Dim dbParamBuilder = CreateDbParametersBuilder()

        With dbParamBuilder
            .Create().Name("batch").Type(DbType.String).Size(6)
            .Create().Name("alpha").Type(DbType.String).Size(8)
            .Create().Name("analysis_codes1").Type(DbType.String).Size(10)
            .Create().Name("analysis_codes2").Type(DbType.String).Size(10)
            .Create().Name("analysis_codes3").Type(DbType.String).Size(10)
            .Create().Name("control").Type(DbType.String).Size(16)
            .Create().Name("currency").Type(DbType.String).Size(3)

            For i = 1 To 10
                .Create().Name("currency_amounts" + i.ToString("00")).Type(DbType.Double).Size(10)
            Next

            .Create().Name("currency_operator").Type(DbType.String).Size(1)
            .Create().Name("currency_type").Type(DbType.String).Size(2)
            .Create().Name("customer").Type(DbType.String).Size(8)
            .Create().Name("customer_order_num").Type(DbType.String).Size(20)
            .Create().Name("dated").Type(DbType.Date).Size(8)

            For i = 1 To 10
                .Create().Name("description" + i.ToString("00")).Type(DbType.String).Size(30)
            Next

            .Create().Name("direct_debit").Type(DbType.String).Size(1)
            .Create().Name("disc_sett_date").Type(DbType.Date).Size(8)
            .Create().Name("disc_sett_date2").Type(DbType.Date).Size(8)
            .Create().Name("disc_sett_date3").Type(DbType.Date).Size(8)
            .Create().Name("disc_sett_date4").Type(DbType.Date).Size(8)

            .Create().Name("discount_value").Type(DbType.Double).Size(10)
            .Create().Name("discount_value2").Type(DbType.Double).Size(10)
            .Create().Name("discount_value3").Type(DbType.Double).Size(10)
            .Create().Name("discount_value4").Type(DbType.Double).Size(10)

            .Create().Name("due_date").Type(DbType.Date).Size(8)
            .Create().Name("effective_date").Type(DbType.Date).Size(8)
            .Create().Name("exchange_rate").Type(DbType.Double).Size(10)
            .Create().Name("fixed_rate").Type(DbType.String).Size(1)
            For i = 1 To 10
                .Create().Name("goods_vat_ind" + i.ToString("00")).Type(DbType.String).Size(1)
            Next
            .Create().Name("item").Type(DbType.String).Size(10)

            For i = 1 To 10
                .Create().Name("job_codes" + i.ToString("00")).Type(DbType.String).Size(10)
            Next

            For i = 1 To 10
                .Create().Name("job_exp_codes" + i.ToString("00")).Type(DbType.String).Size(10)
            Next

            For i = 1 To 10
                .Create().Name("local_amounts" + i.ToString("00")).Type(DbType.Double).Size(10)
            Next

            .Create().Name("name").Type(DbType.String).Size(32)

            For i = 1 To 10
                .Create().Name("nominal_codes" + i.ToString("00")).Type(DbType.String).Size(16)
            Next

            .Create().Name("page_no").Type(DbType.String).Size(4)
            .Create().Name("payment_method").Type(DbType.String).Size(2)
            .Create().Name("period").Type(DbType.String).Size(2)
            .Create().Name("posting_ind").Type(DbType.String).Size(1)
            .Create().Name("refernce").Type(DbType.String).Size(10)
            .Create().Name("sales_type").Type(DbType.String).Size(2)
            .Create().Name("sett_category").Type(DbType.String).Size(2)

            .Create().Name("short_name").Type(DbType.String).Size(3)

            .Create().Name("slyear").Type(DbType.String).Size(4)

            For i = 1 To 10
                .Create().Name("tax_codes" + i.ToString("00")).Type(DbType.String).Size(3)
            Next


            .Create().Name("total_amount").Type(DbType.Double).Size(10)
            .Create().Name("total_local_amt").Type(DbType.Double).Size(10)
            .Create().Name("total_vat").Type(DbType.Double).Size(10)
            .Create().Name("userdate").Type(DbType.Date).Size(10)
            .Create().Name("username").Type(DbType.String).Size(10)
            .Create().Name("usertime").Type(DbType.String).Size(8)
            For i = 1 To 10
                .Create().Name("vat_codes" + i.ToString("00")).Type(DbType.String).Size(1)
            Next

            ' The line key parameters are added under the same version test that adds their
            ' columns and placeholders in InsertSQL, so the column list, the placeholders and the
            ' parameters stay the same length.
            If SageConfig.Version >= 6 OrElse SageConfig.IsSage1000 Then
                .Create().Name("last_line_key").Type(DbType.Int64).Size(4)
                For i = 1 To 10
                    .Create().Name("line_key" + i.ToString("00")).Type(DbType.Int64).Size(4)
                Next
            End If

        End With

        Return dbParamBuilder.GetParameters()
    End Function

    ''' <summary>
    ''' Returns Nothing when DA0659 is off, and that leaves paramsE unset. These names match the
    ''' named placeholders in InsertSQLDA0659.
    ''' </summary>
    Protected Overrides Function CreateDA0659Parameters() As IDbParameters
        If Not ProjectConfig.DA0659 Then Return Nothing
        Dim dbParamBuilder = CreateDbParametersBuilder()

        With dbParamBuilder
            .Create().Name("batch").Type(DbType.String).Size(6)
            .Create().Name("customer").Type(DbType.String).Size(8)
            .Create().Name("exchange_rate1").Type(DbType.Double).Size(10)
            .Create().Name("exchange_rate2").Type(DbType.Double).Size(10)
            .Create().Name("item").Type(DbType.String).Size(10)
            .Create().Name("operator_1").Type(DbType.String).Size(1)
            .Create().Name("operator_2").Type(DbType.String).Size(1)
            .Create().Name("page_no").Type(DbType.String).Size(4)

        End With

        Return dbParamBuilder.GetParameters()
    End Function

    ''' <summary>
    ''' Returns Nothing when DA0370 is off. These names match the named placeholders in
    ''' InsertSqlDA370.
    ''' </summary>
    Protected Overrides Function CreateDA0370Parameters() As IDbParameters
        If Not ProjectConfig.DA0370 Then Return Nothing
        Dim dbParamBuilder = CreateDbParametersBuilder()

        With dbParamBuilder
            .Create().Name("batch").Type(DbType.String).Size(6)
            .Create().Name("customer").Type(DbType.String).Size(8)
            .Create().Name("item").Type(DbType.String).Size(10)
            .Create().Name("page_no").Type(DbType.String).Size(4)
            .Create().Name("vat_register").Type(DbType.String).Size(3)
            .Create().Name("normal_register").Type(DbType.String).Size(3)
            .Create().Name("vat_type").Type(DbType.String).Size(1)


        End With

        Return dbParamBuilder.GetParameters()
    End Function

#End Region

    ''' <summary>
    ''' Returns Nothing unless PR_INSTAL is exactly "YES". The expcode and jobcode slots use the
    ''' same "01" to "10" suffixes as the detail slots, and page_num holds the three-digit page
    ''' without the slash.
    ''' </summary>
    Protected Overrides Function CreatePRParameters() As IDbParameters
        If Not SageConfig.GetString("PR_INSTAL") = "YES" Then Return Nothing

        Dim dbParamBuilder = CreateDbParametersBuilder()


        With dbParamBuilder
            .Create().Name("acc_num").Type(DbType.String).Size(8)
            .Create().Name("batch_num").Type(DbType.String).Size(6)
            .Create().Name("delimiter").Type(DbType.String).Size(1)
            For i = 1 To 10
                .Create().Name("expcode" + i.ToString("00")).Type(DbType.String).Size(20)
            Next

            .Create().Name("inv_num").Type(DbType.String).Size(10)
            For i = 1 To 10
                .Create().Name("jobcode" + i.ToString("00")).Type(DbType.String).Size(20)
            Next
            .Create().Name("page_num").Type(DbType.String).Size(3)


        End With

        Return dbParamBuilder.GetParameters()
    End Function

    ''' <summary>
    ''' Project insert with named parameters, one for each column of prsim that is filled from
    ''' CreateParameters, SetItemParameters and SetDetailParameters.
    ''' </summary>
    Protected Overrides Function InsertPrSQL() As String
        Return "INSERT INTO " & FullTableName("prsim") & "(" & _
                "acc_num,batch_num,delimiter,expcode01,expcode02," & _
                "expcode03,expcode04,expcode05,expcode06,expcode07,expcode08,expcode09,expcode10,inv_num,jobcode01,jobcode02,jobcode03,jobcode04,jobcode05,jobcode06,jobcode07,jobcode08,jobcode09,jobcode10,page_num" & _
                ") VALUES (@acc_num,@batch_num,@delimiter,@expcode01,@expcode02,@expcode03,@expcode04,@expcode05,@expcode06,@expcode07,@expcode08,@expcode09,@expcode10,@inv_num,@jobcode01,@jobcode02,@jobcode03,@jobcode04,@jobcode05,@jobcode06,@jobcode07,@jobcode08,@jobcode09,@jobcode10,@page_num)"

    End Function

    Protected Overrides Function InsertSqlDA370() As String

        Return "INSERT INTO " & FullTableName("slinvgm") & _
               " ( " & _
               "batch,customer,item,page_no, vat_register, normal_register, vat_type" & _
               ") VALUES ( @batch,@customer,@item,@page_no, @vat_register, @normal_register, @vat_type)"
    End Function


    Protected Overrides Function InsertSQLDA0659() As String
        Return "INSERT INTO " & FullTableName("slinvem") & _
               " ( " & _
               "batch,customer,exchange_rate1,exchange_rate2,item,operator_1,operator_2,page_no" & _
               ") VALUES ( @batch,@customer,@exchange_rate1,@exchange_rate2,@item,@operator_1,@operator_2,@page_no)"

    End Function

    ''' <summary>
    ''' Unlike the other inserts this one binds by position. The placeholder list holds one "?" per
    ''' column, and when the version test adds the line key columns it also adds the same number of
    ''' placeholders.
    ''' </summary>
    Protected Overrides Function InsertSQL() As String

        Dim sql = "INSERT INTO " & FullTableName("slinvm") & _
              "( " & _
                "batch,alpha,analysis_codes1,analysis_codes2,analysis_codes3,control,currency," & _
                "currency_amounts01,currency_amounts02,currency_amounts03,currency_amounts04,currency_amounts05,currency_amounts06,currency_amounts07,currency_amounts08,currency_amounts09,currency_amounts10," & _
                "currency_operator,currency_type,customer,customer_order_num,dated," & _
                "description01,description02,description03,description04,description05,description06,description07,description08,description09,description10," & _
                "direct_debit,disc_sett_date,disc_sett_date2,disc_sett_date3,disc_sett_date4,discount_value,discount_value2,discount_value3,discount_value4,due_date," & _
                "effective_date,exchange_rate,fixed_rate," & _
                "goods_vat_ind01,goods_vat_ind02,goods_vat_ind03,goods_vat_ind04,goods_vat_ind05,goods_vat_ind06,goods_vat_ind07,goods_vat_ind08,goods_vat_ind09,goods_vat_ind10," & _
                  "item," & _
                  "job_codes01,job_codes02,job_codes03,job_codes04,job_codes05,job_codes06,job_codes07,job_codes08,job_codes09,job_codes10," & _
                   "job_exp_codes01,job_exp_codes02,job_exp_codes03,job_exp_codes04,job_exp_codes05,job_exp_codes06,job_exp_codes07,job_exp_codes08,job_exp_codes09,job_exp_codes10," & _
                    "local_amounts01,local_amounts02,local_amounts03,local_amounts04,local_amounts05,local_amounts06,local_amounts07,local_amounts08,local_amounts09,local_amounts10," & _
                    "name," & _
                      "nominal_codes01,nominal_codes02,nominal_codes03,nominal_codes04,nominal_codes05,nominal_codes06,nominal_codes07,nominal_codes08,nominal_codes09,nominal_codes10," & _
                      "page_no,payment_method,period,posting_ind,refernce,sales_type,sett_category,short_name,slyear," & _
                      "tax_codes01,tax_codes02,tax_codes03,tax_codes04,tax_codes05,tax_codes06,tax_codes07,tax_codes08,tax_codes09,tax_codes10," & _
                      "total_amount,total_local_amt,total_vat,userdate,username,usertime," & _
                        "vat_codes01,vat_codes02,vat_codes03,vat_codes04,vat_codes05,vat_codes06,vat_codes07,vat_codes08,vat_codes09,vat_codes10"

        If SageConfig.Version >= 6 OrElse SageConfig.IsSage1000 Then
            sql += ",last_line_key,line_key01,line_key02,line_key03,line_key04,line_key05,line_key06,line_key07,line_key08,line_key09,line_key10)"
        Else
            sql += ")"
        End If

        Dim values = " VALUES ( ?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? " +
                                   ",?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? " +
                                   ",?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,? " +
                                   ",?,?,?,?,?,?,?,?,?,?,?"

        If SageConfig.Version >= 6 OrElse SageConfig.IsSage1000 Then
            values += ",?,?,?,?,?,?,?,?,?,?,?)"
        Else
            values += ")"
        End If
        Return sql + values

    End Function


    ''' <summary>
    ''' Returns the batch that already holds this account and item, if there is one, as worked out
    ''' by GetSLInvM.
    ''' </summary>
    Public Overrides Function ItemExistsOnBatch(accountNo As String, itemNo As String, checkBatch As String, excludeBatch As Boolean) As String
        Return GetSLInvM(accountNo, itemNo, checkBatch, excludeBatch)

    End Function

    ''' <summary>
    ''' Returns the trimmed batch of the first slinvm row for the account and item, using the values
    ''' as given with no trimming. A non-empty checkBatch narrows the search to that batch or, with
    ''' excludeBatch, to every other batch. With "B00012" and excludeBatch True, the result is any
    ''' other batch that holds the item.
    ''' </summary>
    Protected Function GetSLInvM(
        accountNo As String,
        itemNo As String,
        checkBatch As String,
        excludeBatch As Boolean) As String

        Dim Batch = ""
        Dim extra = ""

        Dim sql As String = "select batch from " & FullTableName("slinvm") &
            " where customer=@accountNo and item=@itemNo "

        Dim dbpBuilder = CreateDbParametersBuilder()

        With dbpBuilder
            .Create().Name("batch").Type(DbType.String).Value(checkBatch)
            .Create().Name("accountNo").Type(DbType.String).Value(accountNo)
            .Create().Name("itemNo").Type(DbType.String).Value(itemNo)
        End With

        If Not String.IsNullOrEmpty(checkBatch) Then
            If excludeBatch Then
                extra = " and batch <> @batch"
            Else
                extra = " and batch = @batch"
            End If
            sql += extra
        End If

        Dim inv_batch = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql, dbpBuilder.GetParameters())

        ' With no slinvm match and DA0659 on, slinvem is searched with the same filter, and
        ' Nothing is returned when it also has no row. With DA0659 off and no match, the empty
        ' string from the start is returned.
        If inv_batch.Tables(0).Rows.Count = 0 Then
            If ProjectConfig.DA0659 Then
                Dim sql659 As String = "select batch from " & FullTableName("slinvem") &
                    " where customer=@accountNo and item=@itemNo" + extra

                Dim inv_batch659 = AdoTemplate.ClassicAdoTemplate.DataSetCreateWithParams(CommandType.Text, sql659, dbpBuilder.GetParameters())
                If inv_batch659 Is Nothing OrElse
                    inv_batch659.Tables(0).Rows.Count = 0 Then
                    Return Nothing
                End If
                Batch = inv_batch659.Tables(0).Rows(0).Field(Of String)(0).TrimEnd()

            End If
        Else
            Batch = inv_batch.Tables(0).Rows(0).Field(Of String)(0).TrimEnd()
        End If
        Return Batch

    End Function

    ''' <summary>
    ''' Counts slitemm rows for the account and item, and returns that count when it is above zero.
    ''' Otherwise, with DA0659 on, it counts slitemem as well, and 0 means the item was found in
    ''' neither table. The account is trimmed and a Nothing item is sent as "".
    ''' </summary>
    Public Function ExistsOnSLItemM(accountNo As String, itemNo As String) As Integer Implements ISLInvoiceDAO.ExistsOnSLItemM
        Dim itemsql As String = "select count(*) from " & FullTableName("slitemm") & " where customer=@customer and item_no=@item_no"
        Dim dbpBuilder = CreateDbParametersBuilder()
        dbpBuilder.Create().Name("customer").Type(DbType.String).Value(accountNo.TrimEnd)
        dbpBuilder.Create().Name("item_no").Type(DbType.String).Value(If(itemNo, ""))
        Dim itemcount As Integer = AdoTemplate.ExecuteScalar(CommandType.Text, itemsql, dbpBuilder.GetParameters())
        If itemcount > 0 Then
            Return itemcount
        End If
        If ProjectConfig.DA0659 Then
            Dim item659sql As String = "select count(*) from " & FullTableName("slitemem") & " where customer=@customer and item_no=@item_no"
            Dim dbpBuilder659 = CreateDbParametersBuilder()
            dbpBuilder659.Create().Name("customer").Type(DbType.String).Value(accountNo.TrimEnd)
            dbpBuilder659.Create().Name("item_no").Type(DbType.String).Value(If(itemNo, "").TrimEnd)
            itemcount = AdoTemplate.ExecuteScalar(CommandType.Text, item659sql, dbpBuilder659.GetParameters())

        End If

        Return itemcount
    End Function

    ''' <summary>
    ''' Maps each result row of GetBatchesForType to a new SLInvoiceBatchDTO with only the batch
    ''' number, trimmed of trailing spaces, and the SL ledger set. rowNum is not used.
    ''' </summary>
    Private Class BatchDTORowMapper(Of T As FinancialBatchDTO)

        Implements IRowMapper(Of FinancialBatchDTO)

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As FinancialBatchDTO Implements IRowMapper(Of FinancialBatchDTO).MapRow

            Dim invoicebatch = New SLInvoiceBatchDTO()
            invoicebatch.BatchNo = CType(reader("batch").ToString(), String).TrimEnd()
            invoicebatch.ModuleLedger = ModuleLedgerEnum.SL

            Return invoicebatch


        End Function

    End Class

End Class
End Namespace
