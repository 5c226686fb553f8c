' Turns the rows of a data reader into one cash book batch with its items and details, and serves
' as a Spring result set extractor. The first row alone supplies the batch header. Each run of
' adjacent rows sharing a cheque number and supplier becomes one item, and every row can add up to
' ten detail lines held in columns suffixed 01 to 10. Items and details are created through the
' batch's CreateItem and the item's CreateDetail, not constructed directly. The reader must be a
' NullMappingDataReader, and SageConfig and ProjectConfig must be set before ExtractData runs,
' because building details and items reads both.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Spring.Data.Generic
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports System.Data

''' <summary>
''' Builds cash books and batches
''' </summary>
Class CBBatchResultSetExtractor
    Implements IResultSetExtractor(Of CBBatchDTO)

    ''' <summary>
    ''' Sage version fixed at construction; BuildItemDTO reads address5 and address6 only when it is
    ''' 8 or higher.
    ''' </summary>
    Private _sageVersion As Int16
    Public Property ProjectConfig As IProjectConfiguration

    Public Property SageConfig As ISageConfiguration

    ''' <summary>
    ''' Copied onto every item's AccountCurrency; the currency is never read from the reader.
    ''' </summary>
    Public Property nlBaseCurr As String

    Public Sub New(sageVersion As Int16)
        _sageVersion = sageVersion
    End Sub


    ''' <summary>
    ''' Returns Nothing when the reader has no rows. Grouping depends on row order: two rows for the
    ''' same cheque and supplier with another row between them produce two separate items.
    ''' </summary>
    Public Function ExtractData(ByVal reader As System.Data.IDataReader) As Finance.Types.CB.DTO.CBBatchDTO Implements IResultSetExtractor(Of CBBatchDTO).ExtractData
        Dim firstRow As Boolean = True
        Dim itemDTO As IFinancialTransItem = Nothing
        Dim cbBatchDTO As CBBatchDTO = Nothing

        While reader.Read()
            If firstRow Then
                cbBatchDTO = BuildBatchDTO(reader)
            End If

            firstRow = False

            ' The cast throws InvalidCastException unless the caller passes a
            ' NullMappingDataReader.
            Dim mappingReader = DirectCast(reader, NullMappingDataReader)
            ' Create a new item only when cheque_no or supplier changes, otherwise append new details to the current item
            Dim chequeNo As String = mappingReader.GetString("cheque_no")
            Dim supplier As String = mappingReader.GetString("supplier")
            ' The comparison works because BuildItemDTO copies cheque_no into ItemNo and supplier
            ' into Account; for example, rows 101/S1, 101/S1, 102/S1 give two items, and the first
            ' holds the details of two rows.
            If itemDTO Is Nothing OrElse itemDTO.ItemNo <> chequeNo _
                            OrElse itemDTO.Account <> supplier Then
                itemDTO = BuildItemDTO(cbBatchDTO, reader)
            End If

            ' Then feed into details up to 10 detail records due to the same cheque no
            For idx As Integer = 1 To 10
                ' The returned detail is discarded here; slots whose nl_codes column is blank are
                ' skipped inside BuildDetailDTO before any detail is created.
                BuildDetailDTO(itemDTO, reader, idx)
            Next
        End While

        Return cbBatchDTO
    End Function

    Protected Function BuildBatchDTO(reader As IDataReader) As IFinancialBatch
        Dim mappingReader As NullMappingDataReader = DirectCast(reader, NullMappingDataReader)
        ' Only kind "P" maps to the purchase ledger; any other value maps to the sales ledger.
        Return New CBBatchDTO() With {
            .Account = mappingReader.GetString("account"), .BatchNo = mappingReader.GetString("batch_no"),
                .PaymentType = mappingReader.GetString("pay_type"),
                .ItemsTotal = mappingReader.GetDouble("total_amount"),
                .ModuleLedger = If(mappingReader.GetString("kind") = "P",
                               ModuleLedgerEnum.PL, ModuleLedgerEnum.SL)}
    End Function

    Protected Function BuildDetailDTO(financialTransItem As IFinancialTransItem, reader As IDataReader, idx As Integer) As IFinancialTransDetail
        Dim mappingReader = DirectCast(reader, NullMappingDataReader)
        ' The index is zero-padded to two digits, so idx 3 reads nl_codes03, amount03 and so on,
        ' and idx 10 reads nl_codes10.
        Dim idxString As String = Format(idx, "00")
        Dim nominalCode As String = mappingReader.GetString("nl_codes" & idxString)
        ' A blank nominal code marks an unused slot, and returning here means no detail object is
        ' created for it.
        If String.IsNullOrWhiteSpace(nominalCode) Then
            Return Nothing
        End If

        Dim detailDTO As CBDetailDTO = DirectCast(financialTransItem.CreateDetail(), CBDetailDTO)

        detailDTO.LocalValue = mappingReader.GetDouble("amount" & idxString)
        ' One amount fills the local, currency and transaction values, and VAT amount is zeroed
        ' below, so all three values are equal on every detail.
        detailDTO.CurrencyValue = detailDTO.LocalValue
        detailDTO.TransactionValue = detailDTO.LocalValue
        detailDTO.GoodsVATIndicator = mappingReader.GetString("gorv" & idxString)
        detailDTO.Description = mappingReader.GetString("narrative" & idxString)
        detailDTO.NominalCode = nominalCode
        detailDTO.VATPercentage = mappingReader.GetDouble("vat_age" & idxString)
        detailDTO.VATAmount = 0
        detailDTO.VATCode = mappingReader.GetString("vatcode" & idxString)
        ' Expense and project codes are read only when PR_INSTAL is exactly "YES"; otherwise both
        ' are forced to empty strings.
        If SageConfig.GetString("PR_INSTAL") = "YES" Then
            detailDTO.ExpRevCode = mappingReader.GetString("expcode" & idxString)
            detailDTO.ProjectCode = mappingReader.GetString("jobcode" & idxString)
        Else
            detailDTO.ExpRevCode = ""
            detailDTO.ProjectCode = ""
        End If
        ' Non-recoverable VAT is read only when DA0370 is set, and its currency value mirrors the
        ' local value.
        If ProjectConfig.DA0370 Then
            detailDTO.LocalNonRecoverableVAT = mappingReader.GetDouble("non_recov_vat" & idxString)
            detailDTO.CurrNonRecoverableVAT = detailDTO.LocalNonRecoverableVAT
        Else
            detailDTO.LocalNonRecoverableVAT = 0
            detailDTO.CurrNonRecoverableVAT = 0
        End If

        Return detailDTO
    End Function

    Protected Function BuildItemDTO(finBatch As IFinancialBatch, reader As IDataReader) As IFinancialTransItem
        Dim mappingReader = DirectCast(reader, NullMappingDataReader)

        ' The cast throws unless the batch's CreateItem returns a CBItemDTO.
        Dim transitem As CBItemDTO = DirectCast(finBatch.CreateItem(), CBItemDTO)

        transitem.Address1 = mappingReader.GetString("address1")
        transitem.Address2 = mappingReader.GetString("address2")
        transitem.Address3 = mappingReader.GetString("address3")
        transitem.Address4 = mappingReader.GetString("address4")

        transitem.TransPeriod = mappingReader.GetString("period")
        transitem.TransYear = mappingReader.GetString("cbyear")

        transitem.Dated = mappingReader.GetNullableOfDate("dated")
        transitem.EffectiveDate = mappingReader.GetNullableOfDate("effective_date")

        transitem.Name = mappingReader.GetString("name")
        transitem.ItemNo = mappingReader.GetString("cheque_no")
        transitem.Account = mappingReader.GetString("supplier")

        With transitem
            ' Every ledger other than purchase gets a CustomerDTO and the purchase ledger gets a
            ' SupplierDTO; the row's bank details go onto whichever one was chosen.
            .AccountDTO = If(finBatch.ModuleLedger <> ModuleLedgerEnum.PL, New CustomerDTO(), New SupplierDTO())
            .AccountCurrency = nlBaseCurr
            With .AccountDTO
                .BankAccountNo = mappingReader.GetString("account_no")
                .BankBranch = mappingReader.GetString("bank_branch")
                .BankName = mappingReader.GetString("bank_name")
                .SortCode = mappingReader.GetString("sort_code")
            End With
        End With

        ' v8, with business type
        If _sageVersion >= 8 Then
            transitem.Address5 = mappingReader.GetString("address5")
            transitem.Address6 = mappingReader.GetString("address6")
        End If

        ' The VAT register is read only under DA0370, the same switch that controls
        ' non-recoverable VAT in BuildDetailDTO.
        If ProjectConfig.DA0370 Then
            transitem.VATRegister = mappingReader.GetString("vat_register")
        Else
            transitem.VATRegister = ""
        End If

        With transitem.AnalysisCodes
            .Code1 = mappingReader.GetString("analysis1")
            .Code2 = mappingReader.GetString("analysis2")
            .Code3 = mappingReader.GetString("analysis3")
        End With

        Return transitem
    End Function

End Class
