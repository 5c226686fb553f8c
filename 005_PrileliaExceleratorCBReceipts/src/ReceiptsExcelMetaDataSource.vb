' Defines the Excel layout metadata for cash-book receipts on top of the shared
' financial-transaction metadata for batch, item and detail records. GetMetaData takes the base
' list, then adds receipt fields, attaches browse look-ups and sets the range names used by
' previous sheet versions. The overridden Create methods only re-describe the item number, account
' and value ranges the base builds, and the account range gets the customer browse. Each browse
' object is copied into its field when the field is built, so the browse properties need to be set
' before then.
Imports Prilelia.Excelerator.CBReceipts.Browse
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.IxleVo.Finance
Imports Prilelia.Excelerator.IxleVo.Finance.Browse
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.DTO.Base

Public Class ReceiptsExcelMetaDataSource
    Inherits FinancialTransMetaDataSource(Of CBBatchDTO, CBItemDTO, CBDetailDTO)

    Private _CBBankBrowse As CBBank

    ''' <summary>
    ''' Injected under the name "CBBankBrowse"; GetMetaData copies its current value onto the bank
    ''' account field.
    ''' </summary>
    <Dependency("CBBankBrowse")> Public Property CBBankBrowse As Browse.CBBank
        Set(value As CBBank)
            _CBBankBrowse = value
        End Set
        Get
            Return _CBBankBrowse
        End Get
    End Property

    Private _CustomersBrowse As Customers(Of CBItemDTO)

    ''' <summary>
    ''' Injected under the name "CustomersBrowse"; CreateAccountRange copies it onto the customer
    ''' account field.
    ''' </summary>
    <Dependency("CustomersBrowse")> Public Property CustomersBrowse As Customers(Of CBItemDTO)
        Set(value As Customers(Of CBItemDTO))
            _CustomersBrowse = value
        End Set
        Get
            Return _CustomersBrowse
        End Get
    End Property

    ''' <summary>The multi-company references, the look-up of the reference range that the download opens.</summary>
    Public Property ReferencesBrowse As CBReferences

    ''' <summary>
    ''' Receipts add no detail-level analysis fields, so the list is left as the base built it.
    ''' </summary>
    Protected Overrides Sub AddDetailAnalysis(metaDataList As ExcelBasicMetaDataList)

    End Sub
    ''' <summary>
    ''' The group keys here are the DisplayGroup strings the fields below use, so renaming one means
    ''' changing both places. Address and Analysis pass "ItemGroup", the key added above them, as a
    ''' third argument.
    ''' </summary>
    Protected Overrides Sub AddGroupHeadings(groupList As ExcelDisplayGroupList)
        groupList.Add(New ExcelDisplayGroup("BatchGroup", "Batch"))
        groupList.Add(New ExcelDisplayGroup("ItemGroup", ItemGroupName))
        groupList.Add(New ExcelDisplayGroup("DetailGroup", "Detail"))
        groupList.Add(New ExcelDisplayGroup("AddressGroup", "Address", "ItemGroup"))
        groupList.Add(New ExcelDisplayGroup("AnalysisGroup", "Analysis", "ItemGroup"))
    End Sub

    Public Overrides Function GetMetaData() As ExcelBasicMetaData
        Dim metaData = MyBase.GetMetaData

        ' Set after the base call, so it replaces whatever value the base put in.
        metaData.HasDownloadOnlyRanges = False

        With metaData.MetaDataFields

            ' The bank account is a batch header field. Its browse is whatever CBBankBrowse holds
            ' right now.
            Dim accountRange = .Add(Of CBBatchDTO)(Function(x) x.Account, HeadDetailInd.Header, "BatchGroup", "Bank", "Bank Account Number")
            accountRange.PreviousVersionRangeName = "account"
            accountRange.BrowseObject = CBBankBrowse

            ' All six address lines are added, but only the first four get previous-version range
            ' names below.
            .Add(Of CBItemDTO)(Function(x) x.Address1, HeadDetailInd.Detail, "AddressGroup")
            .Add(Of CBItemDTO)(Function(x) x.Address2, HeadDetailInd.Detail, "AddressGroup")
            .Add(Of CBItemDTO)(Function(x) x.Address3, HeadDetailInd.Detail, "AddressGroup")
            .Add(Of CBItemDTO)(Function(x) x.Address4, HeadDetailInd.Detail, "AddressGroup")
            .Add(Of CBItemDTO)(Function(x) x.Address5, HeadDetailInd.Detail, "AddressGroup")
            .Add(Of CBItemDTO)(Function(x) x.Address6, HeadDetailInd.Detail, "AddressGroup")

            ' The company each receipt is posted to (the module reads it while it loads the sheet), and
            ' the multi-company reference that a save writes back and a download asks for.
            .Add(Of CBItemDTO)(Function(x) x.Company, HeadDetailInd.Header, "ItemGroup", "Company")
            ' ReferencesBrowse has no Dependency attribute, so a caller has to assign it before
            ' GetMetaData runs. If it is still unset, the field gets no browse.
            .Add(Of CBReceiptsBaseDTO)(Function(x) x.Reference, HeadDetailInd.HeaderOnly, "BatchGroup", "Reference").BrowseObject = ReferencesBrowse

            ' PayerDesc is overridable, so a subclass can swap in its own payer field here.
            .Add(PayerDesc)

            ' Add previous references
            .Item(Of CBBatchDTO)(Function(x) x.BatchNo).PreviousVersionRangeName = "batchno"
            ' Each Item lookup expects that field to be in the list already, either from the base
            ' or from an Add above, so these lines must stay after the additions.
            .Item(Of CBBatchDTO)(Function(x) x.Account).PreviousVersionRangeName = "account"

            .Item(Of CBItemDTO)(Function(x) x.Address1).PreviousVersionRangeName = "address1"
            .Item(Of CBItemDTO)(Function(x) x.Address2).PreviousVersionRangeName = "address2"
            .Item(Of CBItemDTO)(Function(x) x.Address3).PreviousVersionRangeName = "address3"
            .Item(Of CBItemDTO)(Function(x) x.Address4).PreviousVersionRangeName = "address4"

            .Item(Of CBItemDTO)(Function(x) x.AnalysisCodes.Code1).PreviousVersionRangeName = "analysis1"
            .Item(Of CBItemDTO)(Function(x) x.AnalysisCodes.Code2).PreviousVersionRangeName = "analysis2"
            .Item(Of CBItemDTO)(Function(x) x.AnalysisCodes.Code3).PreviousVersionRangeName = "analysis3"
            .Item(Of CBItemDTO)(Function(x) x.EffectiveDate).PreviousVersionRangeName = "effective_date"
            .Item(Of CBItemDTO)(Function(x) x.VATRegister).PreviousVersionRangeName = "vat_register"
            ' Marks the VAT register range as able to be blank.
            .Item(Of CBItemDTO)(Function(x) x.VATRegister).BlankRangeExists = True
            .Item(Of CBItemDTO)(Function(x) x.TransPeriod).PreviousVersionRangeName = "period"
            .Item(Of CBItemDTO)(Function(x) x.TransYear).PreviousVersionRangeName = "year"

            .Item(Of CBItemDTO)(Function(x) x.ItemNo).PreviousVersionRangeName = "cheque_number"
            ' Same Name property as the payer field added through PayerDesc, so it gives that
            ' field its old range name.
            .Item(Of CBItemDTO)(Function(x) x.Name).PreviousVersionRangeName = "payer_description"

            .Item(Of CBItemDTO)(Function(x) x.Dated).PreviousVersionRangeName = "dated"
            .Item(Of CBItemDTO)(Function(x) x.UserItemTotal).PreviousVersionRangeName = "receipt_total"

            .Item(Of CBDetailDTO)(Function(x) x.NominalCode).PreviousVersionRangeName = "nominal_code"
            .Item(Of CBDetailDTO)(Function(x) x.TransactionValue).PreviousVersionRangeName = "value"
            .Item(Of CBDetailDTO)(Function(x) x.Description).PreviousVersionRangeName = "line_description"
            .Item(Of CBDetailDTO)(Function(x) x.ProjectCode).PreviousVersionRangeName = "project_code"
            .Item(Of CBDetailDTO)(Function(x) x.ExpRevCode).PreviousVersionRangeName = "exp_rev_code"
            .Item(Of CBDetailDTO)(Function(x) x.GoodsVATIndicator).PreviousVersionRangeName = "goods_vat_ind"
            .Item(Of CBDetailDTO)(Function(x) x.CurrNonRecoverableVAT).PreviousVersionRangeName = "nrv_non_rec_vat"
            .Item(Of CBDetailDTO)(Function(x) x.VATAmount).PreviousVersionRangeName = "vatamount"
            .Item(Of CBDetailDTO)(Function(x) x.VATCode).PreviousVersionRangeName = "vatcode"

            ' Add returns the new field, so the With block sets its old range name and heading
            ' without a second lookup.
            With .Add(Of CBItemDTO)(Function(x) x.UserItemVATTotal, HeadDetailInd.Detail, "ItemGroup")
                .PreviousVersionRangeName = "receipt_total_vat"
                .RangeHeading = "Total VAT"
            End With


        End With

        Return metaData

    End Function

    ''' <summary>
    ''' Built with Factory rather than Add, so the field only joins the list when GetMetaData passes
    ''' it to Add. It is a detail field that CanBeHeader allows to sit in the header, and its range
    ''' follows the batch number.
    ''' </summary>
    Protected Overridable Function PayerDesc() As ExcelBasicMetaDataField
        Dim payer = ExcelBasicMetaDataField.Factory(Of CBItemDTO)(Function(x) x.Name)
        payer.SpecialProperties = ExcelSpecialProperties.RangeBasedOnBatchNo
        payer.RangeHeading = "Payer"
        payer.Description = "Payer description"
        payer.DisplayGroup = "ItemGroup"
        payer.CanBeHeader = True
        payer.HeaderDetailIndicator = HeadDetailInd.Detail
        Return payer
    End Function


    ''' <summary>
    ''' Keeps the base item number range and changes only its description.
    ''' </summary>
    Protected Overrides Function CreateItemNoRange() As ExcelBasicMetaDataField
        Dim itemNo = MyBase.CreateItemNoRange
        itemNo.Description = "Cheque reference for receipt batch"
        Return itemNo
    End Function

    ''' <summary>
    ''' CustomersBrowse is read when this method runs, not when the property is set later. The old
    ''' range name "payer" carries over from earlier sheets.
    ''' </summary>
    Protected Overrides Function CreateAccountRange() As ExcelBasicMetaDataField
        Dim customerRange = MyBase.CreateAccountRange
        customerRange.BrowseObject = CustomersBrowse
        customerRange.PreviousVersionRangeName = "payer"
        customerRange.Description = "Customer"
        customerRange.CanBeHeader = True
        Return customerRange
    End Function

    ''' <summary>
    ''' Only the description changes; the rest of the range is the base's.
    ''' </summary>
    Protected Overrides Function CreateTransactionValue() As ExcelBasicMetaDataField
        Dim netValue = MyBase.CreateTransactionValue
        netValue.Description = "Net Value"
        Return netValue
    End Function
End Class
