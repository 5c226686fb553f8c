' Builds the Excel metadata for purchase order receipt entry. GetMetaData defines three display
' groups (batch, receipt and receipt detail). It binds each worksheet field by lambda to a
' property of the batch, receipt or detail DTO, and links fields to older range names. The browse
' properties must be set before GetMetaData is called, because each field copies the browse
' reference it sees when it is added. Every call builds fresh metadata and makes the detail's
' received quantity the key range.
Imports Prilelia.Excelerator.Types.Interfaces
Imports Prilelia.Excelerator.Types.MetaData
Imports Prilelia.Excelerator.Types.Browse
Imports Prilelia.IxleVo.Distribution.Types.Receipts

Public Class POReceiptExcelMetaDataSource
    Implements IExcelMetaDataSource


    ''' <summary>
    ''' Read only while GetMetaData runs; a browse set afterwards does not reach fields already
    ''' built. DateBrowse is shared by the receipt, best before, expiry and inspected date fields.
    ''' </summary>
    Public Property DateBrowse As IBrowse

    Public Property SuppliersBrowse As IBrowse

    Public Property StockCodesBrowse As IBrowse

    Public Property StockBinBrowse As IBrowse

    Public Property PONumberBrowse As IBrowse

    Public Property POLineBrowse As IBrowse


    Public Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
        Dim metadata As New ExcelBasicMetaData()

        With metadata.GroupHeadingsList 'sets of metadata for the different groups
            ' Cleared first so the list holds only these three groups.
            .Clear()
            .Add(New ExcelDisplayGroup(GroupNames.Transaction, "Receipt batch"))
            .Add(New ExcelDisplayGroup(GroupNames.Receipt, "Receipt")) 'there are many receipts in the batch
            .Add(New ExcelDisplayGroup(GroupNames.Detailline, "Receipt details"))
        End With

        With metadata.MetaDataFields
            ' Set before any field is added; the later CanBeHeader = True lines restate this value
            ' for single fields.
            .DefaultAddDownloadOnly = False
            .DefaultCanBeHeader = True

            ' Each Add binds a column to a DTO property by lambda and gives its head/detail role,
            ' its group key and its heading. It returns the new field so settings can be chained
            ' or set in a With block.
            .Add(Of POReceiptBatchDTO)(Function(x) x.TransactionNo, HeadDetailInd.Detail, GroupNames.Transaction, "Trans No").SpecialProperties = ExcelSpecialProperties.Browse
            With .Add(Of POReceiptBatchDTO)(Function(x) x.Supplier, HeadDetailInd.Detail, GroupNames.Transaction, "Supplier")
                .SpecialProperties = ExcelSpecialProperties.Browse
                ' Supplier and PO Number are the only fields here given a BrowseColumn as well as
                ' a browse object.
                .BrowseColumn = "Suppliers"
                .BrowseObject = Me.SuppliersBrowse
            End With

            .Add(Of POReceiptBatchDTO)(Function(x) x.SuppliersDeliveryNumber, HeadDetailInd.Detail, GroupNames.Transaction, "Delivery Number")
            ' The receipt date gets the shared date browse without being marked as a Browse field.
            .Add(Of POReceiptbatchDTO)(Function(x) x.ReceiptDate, HeadDetailInd.Detail, GroupNames.Transaction, "Recp Date").BrowseObject = DateBrowse
            ' PO Number sits in the receipt group rather than the batch group, since one batch
            ' holds many receipts.
            With .Add(Of POReceiptDTO)(Function(x) x.PONumber, HeadDetailInd.Detail, GroupNames.Receipt, "PO Number")
                .SpecialProperties = ExcelSpecialProperties.Browse
                .CanBeHeader = True
                .BrowseColumn ="PurchaseOrders"
                .BrowseObject = PONumberBrowse
            End With


            .Add(Of POReceiptBatchDTO)(Function(x) x.ShippingReference, HeadDetailInd.Detail, GroupNames.Transaction, "Shipping Reference")
            .Add(Of POReceiptBatchDTO)(Function(x) x.Comments, HeadDetailInd.Detail, GroupNames.Transaction, "Comment")
            .Add(Of POReceiptBatchDTO)(Function(x) x.DefaultLotNo, HeadDetailInd.Detail, GroupNames.Transaction, "Def Lot Number")
            ' User is the only field with HeadDetailInd.None, yet it may still be a header.
            With .Add(Of POReceiptBatchDTO)(Function(x) x.Username, HeadDetailInd.None, GroupNames.Transaction, "User")
                .CanBeHeader = True
            End With

            'now the lines
            .Add(Of POReceiptDTO)(Function(x) x.MoreToCome, HeadDetailInd.Detail, GroupNames.Detailline, "MTC")
            ' Line No is bound on the receipt DTO but shown in the receipt group, with its values
            ' offered through POLineBrowse.
            With .Add(Of POReceiptDTO)(Function(x) x.POLineNumber, HeadDetailInd.Detail, GroupNames.Receipt, "Line No")
                .SpecialProperties = ExcelSpecialProperties.Browse
                .BrowseObject = POLineBrowse
            End With

            ' Warehouse and product are read through the receipt's nested PODetail and shown read
            ' only.
            .Add(OF POReceiptDTO)(Function(x)x.PODetail.Warehouse, HeadDetailInd.Detail, GroupNames.Receipt, "W/H").SpecialProperties = ExcelSpecialProperties.ReadOnly
            .Add(Of POReceiptDTO)(Function(x) x.PODetail.Product, HeadDetailInd.Detail, GroupNames.Receipt, "Product Code").SpecialProperties = ExcelSpecialProperties.ReadOnly
            ' Received quantity is marked Browse with no browse object, and it is also the key
            ' range set at the end.
            .Add(Of POReceiptDetailDTO)(Function(x) x.ReceivedQty, HeadDetailInd.Detail, GroupNames.detailLine, "Rec'd Qty").SpecialProperties = ExcelSpecialProperties.Browse
            .Add(Of POReceiptDTO)(Function(x) x.Price, HeadDetailInd.Detail, GroupNames.detailLine, "Cost")
            .Add(of POReceiptDTO)(Function(x)x.PODetail.Description, HeadDetailInd.Detail, GroupNames.detailLine, "Product Description")
            .Add(of POReceiptDTO)(Function(x)x.PODetail.LongDescription, HeadDetailInd.Detail, GroupNames.detailLine, "Product Long Description")
            .Add(Of POReceiptDetailDTO)(Function(x) x.BinNo, HeadDetailInd.Detail, GroupNames.Detailline, "Bin").BrowseObject = StockBinBrowse
            ' Outstanding Quantity is bound on the detail DTO and shown read only.
            .Add(Of POReceiptDetailDTO)(Function(x) x.OutStandingQty, HeadDetailInd.Detail, GroupNames.Detailline, "Outstanding Quantity").SpecialProperties = ExcelSpecialProperties.ReadOnly
            .Add(Of POReceiptDetailDTO)(Function(x) x.LotNo, HeadDetailInd.Detail, GroupNames.Detailline, "Lot Number")
            ' The unit comes from PODetail although it is shown in the detail line group.
            .Add(Of POReceiptDTO)(Function(x) x.PODetail.UnitCode, HeadDetailInd.Detail, GroupNames.Detailline, "Unit")
            .Add(Of POReceiptDetailDTO)(Function(x) x.BestBeforeDate, HeadDetailInd.Detail, GroupNames.Detailline, "Best Before").BrowseObject = DateBrowse
            .Add(Of POReceiptDetailDTO)(Function(x) x.ExpiryDate, HeadDetailInd.Detail, GroupNames.Detailline, "Expiry").BrowseObject = DateBrowse
            .Add(Of POReceiptDetailDTO)(Function(x) x.InspectedDate, HeadDetailInd.Detail, GroupNames.Detailline, "Inspected Date").BrowseObject = DateBrowse
            .Add(Of POReceiptDetailDTO)(Function(x) x.SellByDate, HeadDetailInd.Detail, GroupNames.Detailline, "Sell By")
            .Add(Of POReceiptDetailDTO)(Function(x) x.Inspector, HeadDetailInd.Detail, GroupNames.Detailline, "Inspector")
            .Add(Of POReceiptDetailDTO)(Function(x) x.Passed, HeadDetailInd.Detail, GroupNames.Detailline, "P/Ind")

            'back compatibility items... (do not remove)
            .Item(Of POReceiptBatchDTO)(Function(x) x.TransactionNo).PreviousVersionRangeName = RangeNames.TransNo
            ' VB is case-insensitive, so x.supplier is the same Supplier property added above.
            .Item(Of POReceiptBatchDTO)(Function(x) x.supplier).PreviousVersionRangeName = RangeNames.Supplierno
            .Item(Of POReceiptBatchDTO)(Function(x) x.ReceiptDate).PreviousVersionRangeName = RangeNames.ReceiptDate
            .Item(Of POReceiptBatchDTO)(Function(x) x.SuppliersDeliveryNumber).PreviousVersionRangeName = RangeNames.SuppDelNo
            .Item(Of POReceiptBatchDTO)(Function(x) x.ShippingReference).PreviousVersionRangeName = RangeNames.ShippingRef
            .Item(Of POReceiptBatchDTO)(Function(x) x.Comments).PreviousVersionRangeName = RangeNames.Comment
            .Item(Of POReceiptBatchDTO)(Function(x) x.DefaultLotNo).PreviousVersionRangeName = RangeNames.DefaultLotNo
            .Item(Of POReceiptBatchDTO)(Function(x) x.Username).PreviousVersionRangeName = RangeNames.UserName
            .Item(Of POReceiptDTO)(Function(x) x.PONumber).PreviousVersionRangeName = RangeNames.PONumber
            .Item(Of POReceiptDTO)(Function(x) x.MoreToCome).PreviousVersionRangeName = RangeNames.MoreToCome
            .Item(Of POReceiptDTO)(Function(x) x.POLineNumber).PreviousVersionRangeName = RangeNames.OrderLineNo
            .Item(Of POReceiptDTO)(Function(x) x.PODetail.Warehouse).PreviousVersionRangeName = RangeNames.Warehouse
            .Item(Of POReceiptDTO)(Function(x) x.PODetail.Product).PreviousVersionRangeName = RangeNames.Product
            ' The Cost column maps to the older unit cost range name.
            .Item(OF POReceiptDTO)(Function(x) x.Price).PreviousVersionRangeName = RangeNames.UnitCost
            .Item(Of POReceiptDetailDTO)(Function(x) x.ReceivedQty).PreviousVersionRangeName = RangeNames.RecQty
            .Item(Of POReceiptDTO)(Function(x)x.PODetail.Description).PreviousVersionRangeName = RangeNames.Description
            .Item(Of POReceiptDTO)(Function(x)x.PODetail.LongDescription).PreviousVersionRangeName = RangeNames.LongDescription
            .Item(Of POReceiptDetailDTO)(Function(x) x.BinNo).PreviousVersionRangeName = RangeNames.BinNo
            .Item(of POReceiptDetailDTO)(Function(x) x.LotNo).PreviousVersionRangeName = RangeNames.LotNo
            .Item(Of POReceiptDetailDTO)(Function(x) x.BestBeforeDate).PreviousVersionRangeName = RangeNames.BestBeforeDate
            .Item(Of POReceiptDetailDTO)(Function(x) x.ExpiryDate).PreviousVersionRangeName = RangeNames.ExpiryDate
            .Item(Of POReceiptDetailDTO)(Function(x) x.InspectedDate).PreviousVersionRangeName = RangeNames.InspectedDate
            .Item(Of POReceiptDetailDTO)(Function(x) x.SellByDate).PreviousVersionRangeName = RangeNames.SellByDate
            .Item(Of POReceiptDetailDTO)(Function(x) x.Inspector).PreviousVersionRangeName = RangeNames.Inspector
            .Item(Of POReceiptDetailDTO)(Function(x) x.Passed).PreviousVersionRangeName = RangeNames.PassedIndicator
            .Item(Of POReceiptDTO)(Function(x)x.PODetail.UnitCode).PreviousVersionRangeName = RangeNames.POUnit

            ' The key range is the full property name that ExUtils builds from the ReceivedQty
            ' lambda on the detail DTO.
            metadata.KeyRange = ExUtils.GetFullPropertyName(Of POReceiptDetailDTO)(Function(x) x.ReceivedQty)

        End With 'MetaDataFields


        ' A new metadata object is returned on every call, so changes made by one caller do not
        ' reach another.
        Return metadata
    End Function


End Class
