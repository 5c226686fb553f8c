' Turns a joined purchase ledger batch result set into one PLInvoiceBatchDTO. The first row
' supplies the batch header, and each change of item or supplier starts a new invoice item created
' through the batch. Every row's ten numbered nominal slots become detail lines created through
' the current item. Rows must arrive grouped by item and supplier, and the reader must be a
' NullMappingDataReader. ProjectConfig and SageConfig must be set first, because their flags
' decide which optional columns are read and how non-recoverable VAT adjusts detail values.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.API.Framework.Data
Imports System.Data
Imports Prilelia.IxleVo.Common

Class PLInvoiceResultSetExtractor
    Implements Spring.Data.Generic.IResultSetExtractor(Of PLInvoiceBatchDTO)

    ''' <summary>
    ''' The DA0370, DA0659, DA0904 and DA1173 flags on this object switch whole groups of optional
    ''' columns on or off.
    ''' </summary>
    Public Property ProjectConfig As IProjectConfiguration
    ''' <summary>
    ''' Only PR_INSTAL is read from here, and it is compared exactly with "YES".
    ''' </summary>
    Public Property SageConfig As ISageConfiguration

    Public Function ExtractData(reader As System.Data.IDataReader) As PLInvoiceBatchDTO Implements Spring.Data.Generic.IResultSetExtractor(Of PLInvoiceBatchDTO).ExtractData

        Dim first As Boolean = True
        Dim batchDTO As Financial.IFinancialBatch = Nothing
        Dim plInvoice As Financial.IFinancialTransItem = Nothing
        Dim plInvoiceDetail As Financial.IFinancialTransDetail

        While reader.Read
            ' Header columns are taken only from the first row; batch values on later rows are
            ' ignored.
            If first Then
                batchDTO = Me.BuildBatchDTO(reader)
            End If
            first = False

            ' The cast throws InvalidCastException unless the caller passed a
            ' NullMappingDataReader.
            Dim nreader = DirectCast(reader, NullMappingDataReader)
            Dim item = nreader.GetString("item")
            Dim supplier = nreader.GetString("supplier")

            ' Only consecutive rows are compared, so an item and supplier pair that reappears
            ' after another pair produces a second item DTO.
            If plInvoice Is Nothing OrElse plInvoice.ItemNo <> item OrElse plInvoice.Account <> supplier Then
                plInvoice = Me.BuildItemDTO(batchDTO, reader)
            End If

            ' Each row holds ten detail slots suffixed 01 to 10; a blank slot returns Nothing and
            ' creates no detail.
            For i = 1 To 10 Step 1
                plInvoiceDetail = BuildDetailDTO(plInvoice, reader, i)
            Next


        End While


        ' An empty reader leaves batchDTO as Nothing, which the cast passes through. Otherwise it
        ' is the PLInvoiceBatchDTO that BuildBatchDTO made, so the cast holds.
        Return DirectCast(batchDTO, PLInvoiceBatchDTO)
    End Function

    Protected Function BuildBatchDTO(reader As IDataReader) As IFinancialBatch

        Dim nreader = DirectCast(reader, NullMappingDataReader)

        ' CDbl converts the local_amount text and throws InvalidCastException if it is not
        ' numeric.
        Dim dto = New PLInvoiceBatchDTO With {
            .BatchNo = nreader.GetString("batch"),
            .RegBatch = nreader.GetString("reg_batch"),
            .ItemsTotal = CDbl(nreader.GetString("local_amount"))
        }

        dto.ModuleLedger = ModuleLedgerEnum.PL

        Return dto

    End Function

    Protected Function BuildDetailDTO(financialTransItem As IFinancialTransItem, ByVal reader As System.Data.IDataReader, ByVal idx As Integer) As IFinancialTransDetail

        Dim nreader = DirectCast(reader, NullMappingDataReader)
        Dim detailDTO As PLInvoiceDetailDTO

        ' Format pads the slot number to two digits, e.g. 3 gives "03" and column nominal_code03,
        ' while 10 gives "10".
        Dim ind = Format(idx, "00")

        Dim value = nreader.GetString("nominal_code" + ind)
        ' IsNullOrWhiteSpace also treats a missing nominal code as blank, so the slot is skipped
        ' before any detail is created.
        If String.IsNullOrWhiteSpace(value) Then
            Return Nothing
        End If
        ' The cast throws if the item's CreateDetail does not produce a PLInvoiceDetailDTO.
        detailDTO = DirectCast(financialTransItem.CreateDetail(), PLInvoiceDetailDTO)

        With detailDTO
            .LocalValue = nreader.GetDouble("local_value" + ind)
            .CurrencyValue = nreader.GetDouble("currency_value" + ind)
            ' TransactionValue tracks CurrencyValue here and again after each VAT adjustment
            ' below.
            .TransactionValue = .CurrencyValue
            .GoodsVATIndicator = nreader.GetString("goods_vat_ind" + ind)
            .NominalCode = value
            .Description = nreader.GetString("nominal_desc" + ind)
            ' vat_amount carries no slot suffix, so every detail built from one row gets the same
            ' value.
            .VATAmount = nreader.GetDouble("vat_amount")
            .VATCode = nreader.GetString("tax_codes" + ind)

            ' When PR_INSTAL is anything but "YES", the expense/revenue and project codes are set
            ' to empty strings rather than left unset.
            If SageConfig.GetString("PR_INSTAL") = "YES" Then
                .ExpRevCode = nreader.GetString("expcode" + ind)
                .ProjectCode = nreader.GetString("jobcode" + ind)
            Else
                .ExpRevCode = ""
                .ProjectCode = ""
            End If

            If (Me.ProjectConfig.DA0370) Then
                ' Retention type and code come from the 01 columns whatever the slot index.
                .RetentionType = nreader.GetString("retention_type01")
                .RetentionCode = nreader.GetString("retention_code01")

                .CurrNonRecoverableVAT = nreader.GetDouble("non_rec_vat_tran" + ind)

                .LocalNonRecoverableVAT = nreader.GetDouble("non_rec_vat_loc" + ind)

                ' Non-recoverable VAT is added when the indicator is "V" and subtracted otherwise.
                ' With currency value 100 and non-recoverable 20, "V" gives 120 and any other
                ' indicator gives 80; the local value moves the same way.
                If .GoodsVATIndicator = "V" Then
                    .CurrencyValue = .CurrencyValue + .CurrNonRecoverableVAT
                    .TransactionValue = .CurrencyValue
                    .LocalValue = .LocalValue + .LocalNonRecoverableVAT
                Else
                    .CurrencyValue = .CurrencyValue - .CurrNonRecoverableVAT
                    .TransactionValue = .CurrencyValue
                    .LocalValue = .LocalValue - .LocalNonRecoverableVAT
                End If

            End If

        End With

        Return detailDTO

    End Function

    Protected Function BuildItemDTO(finBatch As IFinancialBatch, reader As IDataReader) As IFinancialTransItem
        ' The cast throws if the batch's CreateItem does not produce a PLInvoiceDTO.
        Dim itemDTO As PLInvoiceDTO = DirectCast(finBatch.CreateItem(), PLInvoiceDTO)
        Dim nreader = DirectCast(reader, NullMappingDataReader)

        With itemDTO

            .TransPeriod = nreader.GetString("period")
            .TransYear = nreader.GetString("plyear")
            .Dated = nreader.GetDate("dated")
            .EffectiveDate = nreader.GetDate("effective_date")
            .Name = nreader.GetString("name")
            .ItemNo = nreader.GetString("item")
            ' ItemNo and ShortItemNumber both take the full item column.
            .ShortItemNumber = nreader.GetString("item")
            .Account = nreader.GetString("supplier")
            .Alpha = nreader.GetString("alpha")
            .DueDate = nreader.GetDate("due_date")
            .SecondReference = nreader.GetString("refernce")
            .CurrencyRate = nreader.GetDouble("exchange_rate")
            .ShortName = nreader.GetString("short_name")
            .AuthoriserDate = nreader.GetDate("auth_date")
            .OurReference = nreader.GetString("our_reference")
            .AnalysisCodes.Code1 = nreader.GetString("analysis_codes1")
            .AnalysisCodes.Code2 = nreader.GetString("analysis_codes2")
            .AnalysisCodes.Code3 = nreader.GetString("analysis_codes3")
            .Authoriser = nreader.GetString("authoriser")
            .SettlementCategory = nreader.GetString("sett_category")
            .AccountCurrency = nreader.GetString("currency")
            .SettlementDiscount1.DiscountValue = nreader.GetDouble("settlement_dis")
            ' Settle-by dates are read with GetNullableOfDate, while Dated, EffectiveDate, DueDate
            ' and AuthoriserDate use GetDate.
            .SettlementDiscount1.SettleByDate = nreader.GetNullableOfDate("sett_due_date")
            .SettlementDiscount2.DiscountValue = nreader.GetDouble("settlement_dis2")
            .SettlementDiscount2.SettleByDate = nreader.GetNullableOfDate("sett_due_date2")
            .SettlementDiscount3.DiscountValue = nreader.GetDouble("settlement_dis3")
            .SettlementDiscount3.SettleByDate = nreader.GetNullableOfDate("sett_due_date3")
            .SettlementDiscount4.DiscountValue = nreader.GetDouble("settlement_dis4")
            .SettlementDiscount4.SettleByDate = nreader.GetNullableOfDate("sett_due_date4")

            If Me.ProjectConfig.DA0659 Then
                ' When DA0659 is on, exrate1 replaces the exchange_rate value set above, so this
                ' line must stay after that assignment.
                .CurrencyRate = nreader.GetDouble("exrate1")
            End If

            If (Me.ProjectConfig.DA1173) Then

                ' Dispute fields are read only when DA1173 is on; otherwise the extension is left
                ' as the item was created.
                .DA1173Extension.DisputeCode = nreader.GetString("dispute_code")
                .DA1173Extension.DisputeTime = nreader.GetString("dispute_time")
                .DA1173Extension.DisputeDate = nreader.GetNullableOfDate("dispute_date")
                .DA1173Extension.DisputeComment1 = nreader.GetString("dispute_comments1")
                .DA1173Extension.DisputeComment2 = nreader.GetString("dispute_comments2")
                .DA1173Extension.DisputeComment3 = nreader.GetString("dispute_comments3")
                .DA1173Extension.DisputeComment4 = nreader.GetString("dispute_comments4")
                .DA1173Extension.DisputeComment5 = nreader.GetString("dispute_comments5")
            End If


            If (Me.ProjectConfig.DA0370) Then

                .VATRegister = nreader.GetString("vat_register")
                .DefaultRetentionCode = nreader.GetString("default_ret_code")
                .RegisterType = nreader.GetString("vat_type")
                .NormalRegister = nreader.GetString("normal_register")

            Else
                ' With DA0370 off, only VATRegister and DefaultRetentionCode are cleared;
                ' RegisterType and NormalRegister keep whatever the new item holds.
                .VATRegister = ""
                .DefaultRetentionCode = ""
            End If

            If Me.ProjectConfig.DA0904 Then

                ' Five extra groups read columns suffixed 01 to 05 into InvoiceExtra1 to
                ' InvoiceExtra5.
                .InvoiceExtra.InvoiceExtra1.ExtraAnal = nreader.GetString("extra_anal01")
                .InvoiceExtra.InvoiceExtra1.ExtraDesc = nreader.GetString("extra_desc01")
                .InvoiceExtra.InvoiceExtra1.ExtraFlag = nreader.GetString("extra_flag01")
                .InvoiceExtra.InvoiceExtra1.ExtraDate = nreader.GetNullableOfDate("extra_date01")
                .InvoiceExtra.InvoiceExtra1.ExtraNumber = nreader.GetDouble("extra_num01")

                .InvoiceExtra.InvoiceExtra2.ExtraAnal = nreader.GetString("extra_anal02")
                .InvoiceExtra.InvoiceExtra2.ExtraDesc = nreader.GetString("extra_desc02")
                .InvoiceExtra.InvoiceExtra2.ExtraFlag = nreader.GetString("extra_flag02")
                .InvoiceExtra.InvoiceExtra2.ExtraDate = nreader.GetNullableOfDate("extra_date02")
                .InvoiceExtra.InvoiceExtra2.ExtraNumber = nreader.GetDouble("extra_num02")

                .InvoiceExtra.InvoiceExtra3.ExtraAnal = nreader.GetString("extra_anal03")
                .InvoiceExtra.InvoiceExtra3.ExtraDesc = nreader.GetString("extra_desc03")
                .InvoiceExtra.InvoiceExtra3.ExtraFlag = nreader.GetString("extra_flag03")
                .InvoiceExtra.InvoiceExtra3.ExtraDate = nreader.GetNullableOfDate("extra_date03")
                .InvoiceExtra.InvoiceExtra3.ExtraNumber = nreader.GetDouble("extra_num03")

                .InvoiceExtra.InvoiceExtra4.ExtraAnal = nreader.GetString("extra_anal04")
                .InvoiceExtra.InvoiceExtra4.ExtraDesc = nreader.GetString("extra_desc04")
                .InvoiceExtra.InvoiceExtra4.ExtraFlag = nreader.GetString("extra_flag04")
                .InvoiceExtra.InvoiceExtra4.ExtraDate = nreader.GetNullableOfDate("extra_date04")
                .InvoiceExtra.InvoiceExtra4.ExtraNumber = nreader.GetDouble("extra_num04")

                .InvoiceExtra.InvoiceExtra5.ExtraAnal = nreader.GetString("extra_anal05")
                .InvoiceExtra.InvoiceExtra5.ExtraDesc = nreader.GetString("extra_desc05")
                .InvoiceExtra.InvoiceExtra5.ExtraFlag = nreader.GetString("extra_flag05")
                .InvoiceExtra.InvoiceExtra5.ExtraDate = nreader.GetNullableOfDate("extra_date05")
                .InvoiceExtra.InvoiceExtra5.ExtraNumber = nreader.GetDouble("extra_num05")

                .InvoiceExtra.InvoiceReceivedDate = nreader.GetNullableOfDate("invoice_received_d")
                .InvoiceExtra.PaymentReference = nreader.GetString("payment_reference")
                ' The extra block also records the item and supplier, read from the same columns
                ' as ItemNo and Account.
                .InvoiceExtra.Item = nreader.GetString("item")
                .InvoiceExtra.Account = nreader.GetString("supplier")

            End If

        End With

        Return itemDTO

    End Function

End Class
