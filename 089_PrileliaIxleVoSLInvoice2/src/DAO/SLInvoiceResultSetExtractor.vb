' Turns a flat result set of sales-ledger invoice rows into one batch object that holds its
' invoices and their detail lines. ExtractData walks the rows in order. The first row creates the
' batch through BuildBatchDTO, each change of item number or customer starts a new invoice through
' BuildItemDTO, and every row offers ten numbered detail slots to BuildDetailDTO. ProjectConfig
' and SageConfig must be set before ExtractData runs, because the item and detail builders read
' feature flags from them. The reader passed in must be a NullMappingDataReader, since each
' builder casts it to one.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Finance.Types.SL
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Common

Namespace DAO

    Friend Class SLInvoiceResultSetExtractor
        Implements IResultSetExtractor(Of SLInvoiceBatchDTO)

#Region "Properties"

        ''' <summary>
        ''' Its DA0370, DA0659 and DA1161 flags decide which optional invoice columns BuildItemDTO
        ''' reads.
        ''' </summary>
        Public Property ProjectConfig As IProjectConfiguration
        ''' <summary>
        ''' Read only for PR_INSTAL; when that setting is "YES", each detail also takes the expcode
        ''' and jobcode columns.
        ''' </summary>
        Public Property SageConfig As ISageConfiguration

#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns Nothing for an empty reader. Rows for one invoice must come back next to each
        ''' other, because only the previous item's number and customer are compared. If invoice A,
        ''' then B, then A again arrive, A is built as two separate items.
        ''' </summary>
        Public Function ExtractData(ByVal reader As IDataReader) As SLInvoiceBatchDTO Implements IResultSetExtractor(Of SLInvoiceBatchDTO).ExtractData
            Dim isFirst As Boolean = True
            Dim itemDTO As IFinancialTransItem = Nothing
            Dim finBatch As SLInvoiceBatchDTO = Nothing

            While reader.Read
                If (isFirst) Then
                    'load the batch dto
                    finBatch = BuildBatchDTO(reader)
                End If
                isFirst = False
                ' This is an implicit narrowing cast, so any other IDataReader type throws
                ' InvalidCastException here.
                Dim nullMappingReader As NullMappingDataReader = reader
                Dim itemNo As String = nullMappingReader.GetString("item")
                Dim custCode As String = nullMappingReader.GetString("customer")
                ' A new item starts when either key differs, so the same item number under two
                ' customers gives two invoices.
                If itemDTO Is Nothing OrElse Not itemDTO.ItemNo = itemNo OrElse Not itemDTO.Account = custCode Then
                    itemDTO = BuildItemDTO(finBatch, reader)
                End If

                ' Indexes 1 to 10 select the column set for each detail slot on this row. Empty
                ' slots are skipped inside BuildDetailDTO, and the returned detail is not used
                ' here.
                For i As Integer = 1 To 10
                    'if no account code then ignore the detail
                    BuildDetailDTO(itemDTO, reader, i)
                Next

            End While
            Return finBatch


        End Function

        ''' <summary>
        ''' Only the first row reaches this method, so the batch column on later rows is never read
        ''' and the whole result set is treated as one batch.
        ''' </summary>
        Protected Function BuildBatchDTO(ByVal reader As IDataReader) As IFinancialBatch
            Dim nullMappingReader As NullMappingDataReader = reader
            Dim finBatch As SLInvoiceBatchDTO

            finBatch = New SLInvoiceBatchDTO With {.BatchNo = nullMappingReader.GetString("batch")}
            finBatch.ModuleLedger = ModuleLedgerEnum.Sales
            Return finBatch
        End Function

        ''' <summary>
        ''' Builds the detail for slot idx of the current row, or returns Nothing when that slot's
        ''' nominal code is empty or whitespace. The detail is obtained from
        ''' financialTransItem.CreateDetail, so it is tied to the item passed in.
        ''' </summary>
        Protected Function BuildDetailDTO(ByVal financialTransItem As IFinancialTransItem, ByVal reader As IDataReader, ByVal idx As Integer) As IFinancialTransDetail
            Dim nullMappingReader As NullMappingDataReader = reader
            Dim detailDTO As SLInvoiceDetailDTO
            ' Produces a two-digit suffix: idx 3 gives "03" and idx 10 gives "10", matching
            ' columns such as nominal_codes03 and nominal_codes10.
            Dim suffix As String = Format(idx, "00")

            If String.IsNullOrWhiteSpace(nullMappingReader.GetString("nominal_codes" & suffix)) Then
                Return Nothing
            Else
                detailDTO = financialTransItem.CreateDetail

                detailDTO.LocalValue = nullMappingReader.GetDouble("local_amounts" & suffix)
                detailDTO.CurrencyValue = nullMappingReader.GetDouble("currency_amounts" & suffix)
                ' The transaction value copies the currency amount instead of coming from its own
                ' column.
                detailDTO.TransactionValue = detailDTO.CurrencyValue
                detailDTO.Description = nullMappingReader.GetString("description" & suffix)
                detailDTO.GoodsVATIndicator = nullMappingReader.GetString("goods_vat_ind" & suffix)
                detailDTO.Description = nullMappingReader.GetString("description" & suffix)
                detailDTO.NominalCode = nullMappingReader.GetString("nominal_codes" & suffix)
                ' No VAT rate is read from the row; only the tax code is, and the percentage is
                ' set to zero.
                detailDTO.VATPercentage = 0
                detailDTO.VATCode = nullMappingReader.GetString("tax_codes" & suffix)
                ' Without the "YES" setting these two codes are not assigned here, and their
                ' columns need not be in the query.
                If SageConfig.GetString("PR_INSTAL") = "YES" Then
                    detailDTO.ExpRevCode = nullMappingReader.GetString("expcode" & suffix)
                    detailDTO.ProjectCode = nullMappingReader.GetString("jobcode" & suffix)
                End If
                Return detailDTO
            End If


        End Function

        ''' <summary>
        ''' Builds one invoice from the header columns of the current row through
        ''' finBatch.CreateItem, whose result must be an SLInvoiceDTO for the assignment to succeed.
        ''' </summary>
        Protected Function BuildItemDTO(ByVal finBatch As IFinancialBatch, ByVal reader As IDataReader) As IFinancialTransItem
            Dim nullMappingReader As NullMappingDataReader = reader
            Dim itemDTO As SLInvoiceDTO = finBatch.CreateItem()
            With itemDTO
                .SecondReference = nullMappingReader.GetString("refernce")
                .DueDate = nullMappingReader.GetNullableOfDate("due_date")
                .Name = nullMappingReader.GetString("name")
                ' The rate arrives as text and is converted with CDec; with DA0659 on, it is
                ' replaced below by the exchange_rate1 column.
                .ExchangeRate = CDec(nullMappingReader.GetString("exchange_rate"))
                .TransPeriod = nullMappingReader.GetString("period")
                .TransYear = nullMappingReader.GetString("slyear")
                .Dated = nullMappingReader.GetNullableOfDate("dated")
                .EffectiveDate = nullMappingReader.GetNullableOfDate("effective_date")
                .ItemNo = nullMappingReader.GetString("item")
                .Account = nullMappingReader.GetString("customer")
                .Alpha = nullMappingReader.GetString("alpha")
                .UserName = nullMappingReader.GetString("username")
                .UserDate = nullMappingReader.GetNullableOfDate("userdate")
                .CustomerOrderNumber = nullMappingReader.GetString("customer_order_num")
                .SettlementCategory = nullMappingReader.GetString("sett_category")
                .ShortName = nullMappingReader.GetString("short_name")
                .PaymentMethod = nullMappingReader.GetString("payment_method")
                .DirectDebit = nullMappingReader.GetString("direct_debit")
                .AnalysisCodes.Code1 = nullMappingReader.GetString("analysis_codes1")
                .AnalysisCodes.Code2 = nullMappingReader.GetString("analysis_codes2")
                .AnalysisCodes.Code3 = nullMappingReader.GetString("analysis_codes3")
                ' Discount values are read as text and converted with CDbl, so text that does not
                ' parse as a number throws and ends the extraction.
                .SettlementDiscount1.DiscountValue = CDbl(nullMappingReader.GetString("discount_value"))
                .SettlementDiscount1.SettleByDate = nullMappingReader.GetNullableOfDate("disc_sett_date")
                .SettlementDiscount2.DiscountValue = CDbl(nullMappingReader.GetString("discount_value2"))
                .SettlementDiscount2.SettleByDate = nullMappingReader.GetNullableOfDate("disc_sett_date2")
                .SettlementDiscount3.DiscountValue = CDbl(nullMappingReader.GetString("discount_value3"))
                .SettlementDiscount3.SettleByDate = nullMappingReader.GetNullableOfDate("disc_sett_date3")
                .SettlementDiscount4.DiscountValue = CDbl(nullMappingReader.GetString("discount_value4"))
                .SettlementDiscount4.SettleByDate = nullMappingReader.GetNullableOfDate("disc_sett_date4")
                .AccountCurrency = nullMappingReader.GetString("currency")
                .AnalysisCodes.Code1 = nullMappingReader.GetString("analysis_codes1")
                .AnalysisCodes.Code2 = nullMappingReader.GetString("analysis_codes2")
                .AnalysisCodes.Code3 = nullMappingReader.GetString("analysis_codes3")

                ' With DA0370 off, the three register fields are set to empty strings instead of
                ' being read.
                If ProjectConfig.DA0370 Then
                    .VATRegister = nullMappingReader.GetString("vat_register")
                    .NormalRegister = nullMappingReader.GetString("normal_register")
                    .VatType = nullMappingReader.GetString("vat_type")
                Else
                    itemDTO.VATRegister = ""
                    .NormalRegister = ""
                    .VatType = ""
                End If

                ' With DA0659 on, the exchange rate comes from the numeric exchange_rate1 column
                ' together with its operator, overriding the value taken from exchange_rate.
                If ProjectConfig.DA0659 Then
                    .ExchangeRate = CDec(nullMappingReader.GetDouble("exchange_rate1"))
                    .CurrencyOperator = nullMappingReader.GetString("operator_1")
                End If

                ' With DA1161 on, five numbered extra slots are read, plus the received date and
                ' payment reference. The item number and customer are also copied into
                ' InvoiceExtra, so it carries the same key as the invoice.
                If ProjectConfig.DA1161 Then

                    itemDTO.InvoiceExtra.InvoiceExtra1.ExtraAnal = nullMappingReader.GetString("extra_anal01")
                    itemDTO.InvoiceExtra.InvoiceExtra1.ExtraDesc = nullMappingReader.GetString("extra_desc01")
                    itemDTO.InvoiceExtra.InvoiceExtra1.ExtraFlag = nullMappingReader.GetString("extra_flag01")
                    itemDTO.InvoiceExtra.InvoiceExtra1.ExtraDate = nullMappingReader.GetNullableOfDate("extra_date01")
                    itemDTO.InvoiceExtra.InvoiceExtra1.ExtraNumber = nullMappingReader.GetDouble("extra_num01")

                    itemDTO.InvoiceExtra.InvoiceExtra2.ExtraAnal = nullMappingReader.GetString("extra_anal02")
                    itemDTO.InvoiceExtra.InvoiceExtra2.ExtraDesc = nullMappingReader.GetString("extra_desc02")
                    itemDTO.InvoiceExtra.InvoiceExtra2.ExtraFlag = nullMappingReader.GetString("extra_flag02")
                    itemDTO.InvoiceExtra.InvoiceExtra2.ExtraDate = nullMappingReader.GetNullableOfDate("extra_date02")
                    itemDTO.InvoiceExtra.InvoiceExtra2.ExtraNumber = nullMappingReader.GetDouble("extra_num02")

                    itemDTO.InvoiceExtra.InvoiceExtra3.ExtraAnal = nullMappingReader.GetString("extra_anal03")
                    itemDTO.InvoiceExtra.InvoiceExtra3.ExtraDesc = nullMappingReader.GetString("extra_desc03")
                    itemDTO.InvoiceExtra.InvoiceExtra3.ExtraFlag = nullMappingReader.GetString("extra_flag03")
                    itemDTO.InvoiceExtra.InvoiceExtra3.ExtraDate = nullMappingReader.GetNullableOfDate("extra_date03")
                    itemDTO.InvoiceExtra.InvoiceExtra3.ExtraNumber = nullMappingReader.GetDouble("extra_num03")

                    itemDTO.InvoiceExtra.InvoiceExtra4.ExtraAnal = nullMappingReader.GetString("extra_anal04")
                    itemDTO.InvoiceExtra.InvoiceExtra4.ExtraDesc = nullMappingReader.GetString("extra_desc04")
                    itemDTO.InvoiceExtra.InvoiceExtra4.ExtraFlag = nullMappingReader.GetString("extra_flag04")
                    itemDTO.InvoiceExtra.InvoiceExtra4.ExtraDate = nullMappingReader.GetNullableOfDate("extra_date04")
                    itemDTO.InvoiceExtra.InvoiceExtra4.ExtraNumber = nullMappingReader.GetDouble("extra_num04")


                    itemDTO.InvoiceExtra.InvoiceExtra5.ExtraAnal = nullMappingReader.GetString("extra_anal05")
                    itemDTO.InvoiceExtra.InvoiceExtra5.ExtraDesc = nullMappingReader.GetString("extra_desc05")
                    itemDTO.InvoiceExtra.InvoiceExtra5.ExtraFlag = nullMappingReader.GetString("extra_flag05")
                    itemDTO.InvoiceExtra.InvoiceExtra5.ExtraDate = nullMappingReader.GetNullableOfDate("extra_date05")
                    itemDTO.InvoiceExtra.InvoiceExtra5.ExtraNumber = nullMappingReader.GetDouble("extra_num05")

                    itemDTO.InvoiceExtra.InvoiceReceivedDate = nullMappingReader.GetNullableOfDate("invoice_rec_date")
                    itemDTO.InvoiceExtra.PaymentReference = nullMappingReader.GetString("payment_reference")
                    itemDTO.InvoiceExtra.Item = nullMappingReader.GetString("item")
                    itemDTO.InvoiceExtra.Account = nullMappingReader.GetString("customer")

                End If

            End With
            Return itemDTO

        End Function

#End Region

    End Class
End Namespace
