' Extends the trader metadata source for customer records with customer-specific groups and
' fields. Inherited trader metadata is built first. Then groups are registered, then detail fields
' are added to them. Each browse property below is read once while the fields are built and
' becomes one field's lookup. A browse assigned after that point does not reach a field that
' already exists, and one left as Nothing leaves its field without a lookup.
Namespace Prilelia.Excelerator.Sage200.Customers
Public Class StandardExcelMetadataSource
    Inherits Prilelia.Excelerator.Sage200.Finance.TraderExcelMetadataSource(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)

    ''' <summary>
    ''' Lookup for the discount group field. It is copied into the field's BrowseObject when
    ''' DefineModuleMetadata runs, so it must be set before then.
    ''' </summary>
    Public Property DiscountGroupsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property HeadOfficeStatusesBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property PriceBandsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property OrderValueDiscountsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property StatementLayoutsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property SaleInvoiceLayoutsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property CreditNoteLayoutsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property FinanceChargesBrowse As Prilelia.Excelerator.Browses.IBrowse

    Public Property CustomersBrowse As Prilelia.Excelerator.Browses.IBrowse

    ''' <summary>
    ''' Lookup for the associated head office field, which sits in the Head Office group.
    ''' </summary>
    Public Property HeadOfficeAccountsBrowse As Prilelia.Excelerator.Browses.IBrowse

    Protected Overrides Sub DefineModuleMetadata(ByVal metaData As Prilelia.Excelerator.MetaData.ExcelBasicMetaData)
        ' The base runs first, so trader-level fields and groups exist before customer fields are
        ' added or looked up by accessor.
        MyBase.DefineModuleMetadata(metaData)

        ' Documents is added before Stationery and Head Office because both pass it as their third
        ' argument. The Head Office group uses "HeadOffice", without the space, as its second
        ' argument instead of repeating its name.
        With metaData.GroupHeadingsList
            .Add(New Prilelia.Excelerator.MetaData.ExcelDisplayGroup(GroupNames.Documents, GroupNames.Documents))
            .Add(New Prilelia.Excelerator.MetaData.ExcelDisplayGroup(GroupNames.Stationery, GroupNames.Stationery, GroupNames.Documents))
            .Add(New Prilelia.Excelerator.MetaData.ExcelDisplayGroup(GroupNames.Pricing, GroupNames.Pricing))
            .Add(New Prilelia.Excelerator.MetaData.ExcelDisplayGroup(GroupNames.HeadOffice, "HeadOffice", GroupNames.Documents))
        End With

        With metaData.MetaDataFields
            .Item(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.AccountReference)
            ' "Trading Details" and "Credit Terms" are literal group names rather than GroupNames
            ' constants and are not registered in this method.
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.DUNSCode, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, "Trading Details")
            ' The blank-range setting follows the inherited BlankRangesExist value, so it matches
            ' the trader fields instead of being fixed here.
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.UsetaxcodeasSOPdefault, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, "Trading Details").BlankRangeExists = BlankRangesExist
            ' A With block is used because this field needs three settings, while the
            ' single-setting fields below assign straight onto the Add result.
            With .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.FinanceCharges, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, "Credit Terms")
                .BrowseObject = FinanceChargesBrowse
                .DecimalPlaces = 2
                .BlankRangeExists = BlankRangesExist
            End With
            ' The three stationery layouts each get their own lookup, so the statement, invoice
            ' and credit note layouts are chosen independently.
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.StatementProduction, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Stationery).BrowseObject = StatementLayoutsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.SalesInvoiceLayout, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Stationery).BrowseObject = SaleInvoiceLayoutsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.SalesCreditNoteLayout, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Stationery).BrowseObject = CreditNoteLayoutsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.UseConsolidatingBilling, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Stationery)
            ' Both discount percentages are shown to two decimal places, the same precision as
            ' finance charges.
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.InvoiceDiscount, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Pricing).DecimalPlaces = 2
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.LineDiscount, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Pricing).DecimalPlaces = 2
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.PriceBand, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Pricing).BrowseObject = PriceBandsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.DiscountGroup, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Pricing).BrowseObject = DiscountGroupsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.OrderValueDiscount, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.Pricing).BrowseObject = OrderValueDiscountsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.HeadOfficeStatus, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.HeadOffice).BrowseObject = HeadOfficeStatusesBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.AssociatedHeadOffice, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.HeadOffice).BrowseObject = HeadOfficeAccountsBrowse
            .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO)(Function(x) x.ProductedStatmentForCustomers, Prilelia.Excelerator.MetaData.HeadDetailInd.Detail, GroupNames.HeadOffice)
        End With

        With metaData.MetaDataFields
            ' The company field is typed against CustomerBaseDTO rather than CustomerDTO. It is
            ' marked Calculated, has no group (Nothing), and uses "Sage Company" as its final
            ' argument.
            Dim omdf = .Add(Of Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerBaseDTO)(Function(x) x.Company, Prilelia.Excelerator.MetaData.HeadDetailInd.Calculated, Nothing, "Sage Company")
            ' This points the field at a named column of its browse rather than a browse object.
            omdf.BrowseColumn = "sage_company"
            ' With AddDownloadOnly set to False, this field is not limited to the download-only
            ' case.
            omdf.AddDownloadOnly = False
        End With
    End Sub
End Class
End Namespace
