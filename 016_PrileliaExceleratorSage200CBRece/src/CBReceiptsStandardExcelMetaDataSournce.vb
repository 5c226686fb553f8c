' Builds the Excel layout description for a cash book receipt or payment: display groups, plus
' field definitions that bind spreadsheet ranges to properties of the receipt header and detail
' DTOs. The caller sets IsReceipt and the browse properties, then calls GetMetaData, which reads
' them to label groups and attach lookup lists to fields. GetMetaData adds the header fields
' itself and calls AddNonStandardCurrencyRanges and then AddDetailRanges. It then adds the company
' field and sets the key ranges. The list defaults are switched between those calls, so the order
' of the calls affects which settings each field starts with.
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts

Namespace Prilelia.Excelerator.Sage200.CBReceipts
Public Class CBReceiptsStandardExcelMetaDataSournce
    Implements IExcelMetaDataSource

    ''' <summary>
    ''' Read only by GetMetaData, where it picks between receipt and payment wording for the header
    ''' and detail group captions.
    ''' </summary>
    Public Property IsReceipt As Boolean
    ''' <summary>
    ''' The browse properties are read when GetMetaData runs, so assign them first. A property left
    ''' as Nothing gives its field no browse object.
    ''' </summary>
    Public Property ReceiptPaymentTypesBrowse As IBrowse
    Public Property ProjectCodesBrowse As IBrowse
    Public Property ProjectItemsBrowse As IBrowse
    Public Property BanksBrowse As IBrowse
    Public Property NominalAccountsBrowse As IBrowse
    Public Property TaxCodesBrowse As IBrowse
    Public Property TaxCodesDetailsBrowse As IBrowse
    Public Property DepartmentsBrowse As IBrowse
    Public Property CostCentresBrowse As IBrowse
    Public Property DateBrowse As IBrowse
    Public Property TransactionAnalysisesBrowse As IBrowse
    Public Property CurrenciesBrowse As IBrowse
    Public Property VatableBrowse As IBrowse


    ''' <summary>
    ''' Each call builds a new ExcelBasicMetaData from the current property values, so changing a
    ''' browse or IsReceipt afterwards does not affect a result already returned.
    ''' </summary>
    Public Overridable Function GetMetaData() As MetaData.ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
        Dim retVal As New ExcelBasicMetaData

        ' A third argument names a parent group. For example, NonStandardCurrency and
        ' ProjectAnalysisHeader nest under CBReceiptHeader, and the three other detail groups nest
        ' under CBReceiptDetail.
        With retVal.GroupHeadingsList
            .Clear()
            .Add(New ExcelDisplayGroup(RangeNames.CBReceiptHeader, If(IsReceipt, "CB Receipt", "CB Payment")))
            .Add(New ExcelDisplayGroup(RangeNames.NonStandardCurrency, "Non-standard Currency", RangeNames.CBReceiptHeader))
            .Add(New ExcelDisplayGroup(RangeNames.CBReceiptDetail, If(IsReceipt, "CB Receipt Detail", "CB Payment Detail")))
            .Add(New ExcelDisplayGroup(RangeNames.StandardDetailCurrency, "Standard Currency Detail", RangeNames.CBReceiptDetail))
            .Add(New ExcelDisplayGroup(RangeNames.NonStandardDetailCurrency, "Non-standard Currency Detail", RangeNames.CBReceiptDetail))
            .Add(New ExcelDisplayGroup(RangeNames.ProjectAnalysisDetails, "Project Analysis Details", RangeNames.CBReceiptDetail))
            .Add(New ExcelDisplayGroup(RangeNames.ProjectAnalysisHeader, "Project Analysis", RangeNames.CBReceiptHeader))
        End With

        With retVal.MetaDataFields
            ' Set before any header field is added, so header fields appear to start with a blank
            ' range and MandatoryText. TransactionDate, ChequeAmount and some currency fields
            ' override this by setting BlankRangeExists to False.
            .DefaultBlankRangeExists = True
            .DefaultSpecialProperties = ExcelSpecialProperties.MandatoryText

            ' BankReference and IsNonVatable are the only header fields marked CanBeHeader. This
            ' one uses the banks browse.
            With .Add(Of CBReceiptDTO)(Function(x) x.BankReference, HeadDetailInd.Head, RangeNames.CBReceiptHeader)
                .BrowseObject = BanksBrowse
                .CanBeHeader = True
            End With
            ' These three bank details are marked Heading rather than keeping the MandatoryText
            ' default.
            .Add(Of CBReceiptDTO)(Function(x) x.AccountDescription, HeadDetailInd.Head, RangeNames.CBReceiptHeader).SpecialProperties = ExcelSpecialProperties.Heading
            .Add(Of CBReceiptDTO)(Function(x) x.SortCode, HeadDetailInd.Head, RangeNames.CBReceiptHeader).SpecialProperties = ExcelSpecialProperties.Heading
            .Add(Of CBReceiptDTO)(Function(x) x.AccountNumber, HeadDetailInd.Head, RangeNames.CBReceiptHeader).SpecialProperties = ExcelSpecialProperties.Heading
            .Add(Of CBReceiptDTO)(Function(x) x.ChequeNo, HeadDetailInd.Head, RangeNames.CBReceiptHeader)
            .Add(Of CBReceiptDTO)(Function(x) x.SecondReference, HeadDetailInd.Head, RangeNames.CBReceiptHeader)
            ' Exchange rates use six decimal places, while money amounts in this class use two.
            .Add(Of CBReceiptDTO)(Function(x) x.ExchangeRateBankToBaseCurrency, HeadDetailInd.Head, RangeNames.NonStandardCurrency).DecimalPlaces = 6
            With .Add(Of CBReceiptDTO)(Function(x) x.TransactionDate, HeadDetailInd.Head, RangeNames.CBReceiptHeader)
                .BrowseObject = DateBrowse
                .BlankRangeExists = False
            End With
            .Add(Of CBReceiptDTO)(Function(x) x.Narrative, HeadDetailInd.Head, RangeNames.CBReceiptHeader)

            With .Add(Of CBReceiptDTO)(Function(x) x.ChequeAmount, HeadDetailInd.Head, RangeNames.CBReceiptHeader)
                .DecimalPlaces = 2
                .BlankRangeExists = False
            End With

            ' AsCostElseRevenue is placed in the project analysis header group, not the main
            ' header group, and uses the receipt/payment types browse.
            .Add(Of CBReceiptDTO)(Function(x) x.AsCostElseRevenue, HeadDetailInd.Head, RangeNames.ProjectAnalysisHeader).BrowseObject = ReceiptPaymentTypesBrowse
            With .Add(Of CBReceiptDTO)(Function(x) x.IsNonVatable, HeadDetailInd.Head, RangeNames.CBReceiptHeader)
                .CanBeHeader = True
                .BrowseObject = VatableBrowse
                .Tooltip = "Enter Y to produce a non-vatable receipt or payment"
            End With

            ' Called before the defaults are reset, so the non-standard currency header fields are
            ' added under the same defaults as the other header fields.
            AddNonStandardCurrencyRanges(retVal.MetaDataFields)
            ' Reset before the detail fields are added, so detail ranges do not inherit the blank
            ' range and MandatoryText settings used for the header.
            .DefaultBlankRangeExists = False
            .DefaultSpecialProperties = ExcelSpecialProperties.None
            AddDetailRanges(retVal.MetaDataFields)
        End With

        ' The company field is added after all detail fields, with HeadDetailInd.None, no group
        ' and the caption "Sage Company". It names a browse column instead of taking a browse
        ' object.
        With retVal.MetaDataFields
            With .Add(Of CBReceiptBaseDTO)(Function(x) x.Company, HeadDetailInd.None, Nothing, "Sage Company")
                .BrowseColumn = "sage_company"
                .AddDownloadOnly = False
            End With
        End With

        ' Key ranges are stored as full property paths built from the same lambdas used in
        ' AddDetailRanges, so renaming a DTO property changes both places together.
        retVal.KeyRange = Utils.GetFullPropertyName(Of CBReceiptDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference)
        retVal.ExtraKeyRanges.Add(Utils.GetFullPropertyName(Of CBReceiptDetailDTO)(Function(x) x.GoodsAmount))
        retVal.ExtraKeyRanges.Add(Utils.GetFullPropertyName(Of CBReceiptDetailDTO)(Function(x) x.ProjectAccountingDTO.ProjectCode))
        retVal.HasDownloadOnlyRanges = False

        Return retVal
    End Function

    ''' <summary>
    ''' Adds header-level fields to the NonStandardCurrency group while the header defaults are
    ''' still active. GoodsAmount and TaxAmount turn off the blank range the defaults would give
    ''' them.
    ''' </summary>
    Private Sub AddNonStandardCurrencyRanges(ByVal excelBasicMetaDataList As ExcelBasicMetaDataList)
        With excelBasicMetaDataList
            With .Add(Of CBReceiptDTO)(Function(x) x.GoodsAmount, HeadDetailInd.Head, RangeNames.NonStandardCurrency)
                .DecimalPlaces = 2
                .BlankRangeExists = False
            End With
            .Add(Of CBReceiptDTO)(Function(x) x.ChequeCurrency, HeadDetailInd.Head, RangeNames.NonStandardCurrency).BrowseObject = CurrenciesBrowse
            ' TaxCodeShort and TaxCode share TaxCodesBrowse.
            .Add(Of CBReceiptDTO)(Function(x) x.TaxCodeShort, HeadDetailInd.Head, RangeNames.NonStandardCurrency).BrowseObject = TaxCodesBrowse
            .Add(Of CBReceiptDTO)(Function(x) x.TaxCode, HeadDetailInd.Head, RangeNames.NonStandardCurrency).BrowseObject = TaxCodesBrowse
            .Add(Of CBReceiptDTO)(Function(x) x.TaxRate, HeadDetailInd.Head, RangeNames.NonStandardCurrency).DecimalPlaces = 2
            With .Add(Of CBReceiptDTO)(Function(x) x.TaxAmount, HeadDetailInd.Head, RangeNames.NonStandardCurrency)
                .DecimalPlaces = 2
                .BlankRangeExists = False
            End With
            .Add(Of CBReceiptDTO)(Function(x) x.ExchangeRate, HeadDetailInd.Head, RangeNames.NonStandardCurrency).DecimalPlaces = 6
        End With
    End Sub

    ''' <summary>
    ''' Adds fields from CBReceiptDetailDTO across the detail, standard-currency detail,
    ''' non-standard-currency detail and project analysis detail groups. It runs after the defaults
    ''' have been reset to no blank range and no special properties.
    ''' </summary>
    Private Sub AddDetailRanges(ByVal excelBasicMetaDataList As ExcelBasicMetaDataList)
        With excelBasicMetaDataList
            .Add(Of CBReceiptDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).BrowseObject = NominalAccountsBrowse
            ' Item finds the field just added by the same property path and marks it NoDownload.
            ' It must come after the Add on the previous line.
            .Item(Of CBReceiptDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference).SpecialProperties = ExcelSpecialProperties.NoDownload
            .Add(Of CBReceiptDetailDTO)(Function(x) x.NominalAccountDTO.CostCentre, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).BrowseObject = CostCentresBrowse
            .Add(Of CBReceiptDetailDTO)(Function(x) x.NominalAccountDTO.Department, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).BrowseObject = DepartmentsBrowse
            .Add(Of CBReceiptDetailDTO)(Function(x) x.NominalAccountDTO.Name, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).SpecialProperties = ExcelSpecialProperties.Heading
            .Add(Of CBReceiptDetailDTO)(Function(x) x.Reference, HeadDetailInd.Detail, RangeNames.CBReceiptDetail)
            ' A fourth argument sets the caption, so Description appears as "Narrative" here and
            ' GoodsAmount as "Goods Value" below.
            .Add(Of CBReceiptDetailDTO)(Function(x) x.Description, HeadDetailInd.Detail, RangeNames.CBReceiptDetail, "Narrative")
            .Add(Of CBReceiptDetailDTO)(Function(x) x.TransactionDate, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).BrowseObject = DateBrowse
            With .Add(Of CBReceiptDetailDTO)(Function(x) x.GoodsAmount, HeadDetailInd.Detail, RangeNames.CBReceiptDetail, "Goods Value")
                .DecimalPlaces = 2
                .SpecialProperties = ExcelSpecialProperties.NoDownload
            End With
            ' Detail tax code fields use TaxCodesDetailsBrowse, which is separate from the
            ' TaxCodesBrowse used on the header.
            .Add(Of CBReceiptDetailDTO)(Function(x) x.TaxCodeShort, HeadDetailInd.Detail, RangeNames.StandardDetailCurrency).BrowseObject = TaxCodesDetailsBrowse
            .Add(Of CBReceiptDetailDTO)(Function(x) x.TaxCode, HeadDetailInd.Detail, RangeNames.StandardDetailCurrency).BrowseObject = TaxCodesDetailsBrowse
            .Add(Of CBReceiptDetailDTO)(Function(x) x.TaxRate, HeadDetailInd.Detail, RangeNames.StandardDetailCurrency).SpecialProperties = ExcelSpecialProperties.Heading
            .Add(Of CBReceiptDetailDTO)(Function(x) x.TaxAmount, HeadDetailInd.Detail, RangeNames.StandardDetailCurrency, "Tax Value").DecimalPlaces = 2
            .Add(Of CBReceiptDetailDTO)(Function(x) x.ValueToBill, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).DecimalPlaces = 2
            .Add(Of CBReceiptDetailDTO)(Function(x) x.TransactionAnalysisCode, HeadDetailInd.Detail, RangeNames.CBReceiptDetail).BrowseObject = TransactionAnalysisesBrowse
            .Add(Of CBReceiptDetailDTO)(Function(x) x.GrossAmount, HeadDetailInd.Detail, RangeNames.CBReceiptDetail, "Gross Value").DecimalPlaces = 2
            ' BankCharges is the only field in the non-standard currency detail group.
            .Add(Of CBReceiptDetailDTO)(Function(x) x.BankCharges, HeadDetailInd.Detail, RangeNames.NonStandardDetailCurrency).DecimalPlaces = 2

            ' The project fields go into the project analysis detail group. ProjectCode is also
            ' one of the extra key ranges set in GetMetaData.
            .Add(Of CBReceiptDetailDTO)(Function(x) x.ProjectAccountingDTO.ProjectCode, HeadDetailInd.Detail, RangeNames.ProjectAnalysisDetails).BrowseObject = ProjectCodesBrowse
            .Add(Of CBReceiptDetailDTO)(Function(x) x.ProjectAccountingDTO.ProjectCodeTitle, HeadDetailInd.Detail, RangeNames.ProjectAnalysisDetails)
            .Add(Of CBReceiptDetailDTO)(Function(x) x.ProjectAccountingDTO.ProjectItem, HeadDetailInd.Detail, RangeNames.ProjectAnalysisDetails).BrowseObject = ProjectItemsBrowse
        End With
    End Sub
End Class
End Namespace
