' Builds the spreadsheet layout metadata for a price-list workbook. It covers display groups, main
' product fields, and two repeating blocks, one for purchase price lists and one for sales price
' lists. Callers should set the browse properties and the two counts before calling GetMetaData.
' Each browse object is copied onto its field as the property stands during that call, so a later
' change to a property does not reach metadata already returned. Each call builds and returns a
' new ExcelBasicMetaData.
Option Strict On
Option Explicit On
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.Types.Browse
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.PriceList
Imports Prilelia.Excelerator.PriceList.Browse

Public Class PriceListExcelMetaDataSource : Implements IExcelMetaDataSource

#Region " Constructors "
    ''' <summary>
    ''' Both block counts start at 5; GetMetaData also falls back to 5 when a count is zero or
    ''' negative.
    ''' </summary>
    Public Sub New()
        NumberOfPOPPriceList = 5
        NumberOfSOPPriceList = 5
    End Sub

#End Region

    ''' <summary>
    ''' These browse objects are attached to fields as they are; any left as Nothing gives those
    ''' fields a Nothing BrowseObject.
    ''' </summary>
    Public Property CurrencyBrowse As IBrowse
    Public Property SupplierBrowse As SupplierBrowse
    Public Property CustomerBrowse As CustomerBrowse
    Public Property ProductBrowse As ProductBrowse
    Public Property UnitBrowse As UnitBrowse
    Public Property PriceListBrowse As PriceListBrowse
    Public Property DateBrowse As IBrowse

    ''' <summary>
    ''' These counts set both how many display groups are made for each side and the ArrayLength of
    ''' the matching repeating block, so the two always agree.
    ''' </summary>
    Public Property NumberOfPOPPriceList As Integer
    Public Property NumberOfSOPPriceList As Integer
    ''' <summary>
    ''' Returns the Excel metadata for the purchase and sales price lists.
    ''' </summary>
    Public Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
        Dim viewModel = New ExcelBasicMetaData()
        viewModel.HasDownloadOnlyRanges = False
        ' The fallback writes back to the property itself, so a caller that set 0 will read 5
        ' afterwards.
        If Me.NumberOfPOPPriceList <= 0 Then Me.NumberOfPOPPriceList = 5
        If Me.NumberOfSOPPriceList <= 0 Then Me.NumberOfSOPPriceList = 5
        ' Clearing first means the group list holds only what is added below, whatever the new
        ' instance started with.
        With viewModel.GroupHeadingsList
            .Clear()
            .Add(New ExcelDisplayGroup("SOPGroup", "Sales Order Processing"))
            .Add(New ExcelDisplayGroup("POPGroup", "Purchase Order Processing"))
            ' With a count of 3, this adds groups PriceListPOP1 to PriceListPOP3, captioned "Price
            ' List_1" to "Price List_3", each under POPGroup. The ID prefix matches the SubGroup
            ' value set on the purchase block.
            For i = 1 To Me.NumberOfPOPPriceList
                .Add(New ExcelDisplayGroup("PriceListPOP" & i.ToString, String.Format("{0}_{1}", "Price List", i.ToString), "POPGroup"))
            Next

            For i = 1 To Me.NumberOfSOPPriceList
                .Add(New ExcelDisplayGroup("PriceListSOP" & i.ToString, String.Format("{0}_{1}", "Price List", i.ToString), "SOPGroup"))
            Next
        End With
        With viewModel.MetaDataFields
            ' Main fields are marked Both, so they apply to head and detail rows alike. bc is
            ' reused below for each field that needs more than one setting.
            .Add(Of PriceListArrayMainDTO)(Function(x) x.PriceListPOP.PriceListPOPList, HeadDetailInd.Both, "POPGroup")
            Dim bc = .Add(Of PriceListArrayMainDTO)(Function(x) x.ProductServiceCode, HeadDetailInd.Both, String.Empty)
            bc.BrowseObject = ProductBrowse
            bc.SpecialProperties = ExcelSpecialProperties.Browse
            ' PreviousVersionRangeName pairs each field with a fixed range name, such as "product"
            ' here.
            bc.PreviousVersionRangeName = "product"
            .Add(Of PriceListArrayMainDTO)(Function(x) x.ProductDescription, HeadDetailInd.Both, String.Empty).SpecialProperties = ExcelSpecialProperties.None
            bc = .Add(Of PriceListArrayMainDTO)(Function(x) x.StandardPrice, HeadDetailInd.Both, String.Empty)
            bc.PreviousVersionRangeName = "standard_price"
            bc.SpecialProperties = ExcelSpecialProperties.None

            ' The purchase block repeats ArrayLength times, once for each PriceListPOP group made
            ' above.
            With viewModel.ExcelArrayMetaDataList.Add(Of PriceListArrayMainDTO)(Function(x) x.PriceListPOP.PriceListPOPList)
                .ArrayLength = Me.NumberOfPOPPriceList
                .SubGroup = "PriceListPOP"
                ' "{0:D2}" is a composite-format placeholder for a two-digit zero-padded number;
                ' formatted with 3, this gives "pop_supplier03".
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDTO)(Function(x) x.Account, HeadDetailInd.Head, "POPGroup").PreviousVersionRangeName = "pop_supplier{0:D2}"
                ' The chained assignment above discards the new field. Last() reaches it
                ' again, so this line must stay directly after its Add.
                .ExcelBasicMetaDataList.Last().BrowseObject = SupplierBrowse
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDTO)(Function(x) x.AccountName, HeadDetailInd.Head, "POPGroup")
                ' The same Add-then-Last pairing as above, so the price list browse lands on the
                ' PriceList field.
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDTO)(Function(x) x.PriceList, HeadDetailInd.Head, "POPGroup").PreviousVersionRangeName = "pop_price_list{0:D2}"
                .ExcelBasicMetaDataList.Last().BrowseObject = PriceListBrowse
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDTO)(Function(x) x.PriceListDescription, HeadDetailInd.Head, "POPGroup").PreviousVersionRangeName = "pop_description{0:D2}"
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDTO)(Function(x) x.CurrencyCode, HeadDetailInd.Head, "POPGroup").PreviousVersionRangeName = "pop_currency_code{0:D2}"
                .ExcelBasicMetaDataList.Last().BrowseObject = CurrencyBrowse

                ' From here the fields come from the detail DTO and are marked Detail, where the
                ' lines above were Head fields from the block's header DTO.
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDetailDTO)(Function(x) x.Price, HeadDetailInd.Detail, "POPGroup").PreviousVersionRangeName = "pop_price{0:D2}"
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDetailDTO)(Function(x) x.NewPrice, HeadDetailInd.Detail, "POPGroup").PreviousVersionRangeName = "pop_new_price{0:D2}"
                .ExcelBasicMetaDataList.Add(Of PriceListPOPDetailDTO)(Function(x) x.VAT, HeadDetailInd.Detail, "POPGroup").PreviousVersionRangeName = "pop_VAT{0:D2}"
                ' When a field needs two settings, it is held in bc rather than reached through
                ' Last(), so the order of the two assignments does not matter.
                bc = .ExcelBasicMetaDataList.Add(Of PriceListPOPDetailDTO)(Function(x) x.Unit, HeadDetailInd.Detail, "POPGroup")
                bc.BrowseObject = UnitBrowse
                bc.PreviousVersionRangeName = "pop_unit_code{0:D2}"
                bc = .ExcelBasicMetaDataList.Add(Of PriceListPOPDetailDTO)(Function(x) x.StartDate, HeadDetailInd.Detail, "POPGroup")
                bc.PreviousVersionRangeName = "pop_start_date{0:D2}"
                bc.BrowseObject = DateBrowse
                bc = .ExcelBasicMetaDataList.Add(Of PriceListPOPDetailDTO)(Function(x) x.EndDate, HeadDetailInd.Detail, "POPGroup")
                bc.PreviousVersionRangeName = "pop_end_date{0:D2}"
                bc.BrowseObject = DateBrowse

                ' Within the purchase block, the price list code is added as an extra key range.
                .ExtraKeyRanges.Add(ExUtils.GetFullPropertyName(Of PriceListPOPDTO)(Function(x) x.PriceList))
            End With

            ' On the sales side, the customer account and name are main fields, set once per
            ' sheet. On the purchase side, Account is repeated inside each block.
            .Add(Of PriceListArrayMainDTO)(Function(x) x.PriceListSOP.PriceListSOPList, HeadDetailInd.Both, "SOPGroup")
            bc = .Add(Of PriceListArrayMainDTO)(Function(x) x.PriceListSOP.Account, HeadDetailInd.Both, "SOPGroup")
            bc.PreviousVersionRangeName = "customer"
            bc.BrowseObject = CustomerBrowse
            .Add(Of PriceListArrayMainDTO)(Function(x) x.PriceListSOP.AccountName, HeadDetailInd.Both, "SOPGroup").PreviousVersionRangeName = "customer_name"
            With viewModel.ExcelArrayMetaDataList.Add(Of PriceListArrayMainDTO)(Function(x) x.PriceListSOP.PriceListSOPList)
                .ArrayLength = Me.NumberOfSOPPriceList
                .SubGroup = "PriceListSOP"
                ' The sales block starts at the price list because its account sits at the main
                ' level.
                .ExcelBasicMetaDataList.Add(Of PriceListSOPDTO)(Function(x) x.PriceList, HeadDetailInd.Head, "SOPGroup").PreviousVersionRangeName = "sop_price_list{0:D2}"
                .ExcelBasicMetaDataList.Last().BrowseObject = PriceListBrowse
                .ExcelBasicMetaDataList.Add(Of PriceListSOPDTO)(Function(x) x.PriceListDescription, HeadDetailInd.Head, "SOPGroup").PreviousVersionRangeName = "sop_description{0:D2}"

                .ExcelBasicMetaDataList.Add(Of PriceListSOPDTO)(Function(x) x.CurrencyCode, HeadDetailInd.Head, "SOPGroup").PreviousVersionRangeName = "sop_currency_code{0:D2}"
                .ExcelBasicMetaDataList.Last().BrowseObject = CurrencyBrowse

                .ExcelBasicMetaDataList.Add(Of PriceListSOPDetailDTO)(Function(x) x.Price, HeadDetailInd.Detail, "SOPGroup").PreviousVersionRangeName = "sop_price{0:D2}"
                .ExcelBasicMetaDataList.Add(Of PriceListSOPDetailDTO)(Function(x) x.NewPrice, HeadDetailInd.Detail, "SOPGroup").PreviousVersionRangeName = "sop_new_price{0:D2}"
                .ExcelBasicMetaDataList.Add(Of PriceListSOPDetailDTO)(Function(x) x.VAT, HeadDetailInd.Detail, "SOPGroup").PreviousVersionRangeName = "sop_VAT{0:D2}"
                bc = .ExcelBasicMetaDataList.Add(Of PriceListSOPDetailDTO)(Function(x) x.Unit, HeadDetailInd.Detail, "SOPGroup")
                bc.BrowseObject = UnitBrowse
                bc.PreviousVersionRangeName = "sop_unit_code{0:D2}"
                bc = .ExcelBasicMetaDataList.Add(Of PriceListSOPDetailDTO)(Function(x) x.StartDate, HeadDetailInd.Detail, "SOPGroup")
                bc.BrowseObject = DateBrowse
                bc.PreviousVersionRangeName = "sop_start_date{0:D2}"
                bc = .ExcelBasicMetaDataList.Add(Of PriceListSOPDetailDTO)(Function(x) x.EndDate, HeadDetailInd.Detail, "SOPGroup")
                bc.BrowseObject = DateBrowse
                bc.PreviousVersionRangeName = "sop_end_date{0:D2}"
                ' The sales block adds two extra keys: the product code from the detail DTO, then
                ' the price list code.
                .ExtraKeyRanges.Add(ExUtils.GetFullPropertyName(Of PriceListSOPDetailDTO)(Function(x) x.ProductServiceCode))
                .ExtraKeyRanges.Add(ExUtils.GetFullPropertyName(Of PriceListSOPDTO)(Function(x) x.PriceList))
            End With

            ' The product code is the sheet-wide key range, set apart from the per-block extra
            ' keys.
            viewModel.KeyRange = ExUtils.GetFullPropertyName(Of PriceListArrayMainDTO)(Function(x) x.ProductServiceCode)
        End With

        Return viewModel
    End Function
End Class
