' Builds the Excel field and group layout for purchase orders. It starts from the generic order
' metadata and inserts a delivery and invoicing group. It renames customer and selling terms to
' supplier and buying terms, then appends project, landed cost, received quantity, multiple
' requested date and company fields. Derived classes supply the supplier and document browses, and
' `LandedCostBrowse` and `NoofMultipleDates` are read while `GetMetaData` runs, so they must be
' set before calling it.
Imports Prilelia.Excelerator.Browses
Imports Prilelia.Excelerator.Interfaces
Imports Prilelia.Excelerator.MetaData
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder

Namespace Prilelia.Excelerator.Sage200.PurchaseOrder
    Partial Public MustInherit Class StandardExcelMetadataSource(Of TBase As POBaseDTOBase, TItem As PurchaseOrderDTOBase, TDetail As PurchaseOrderDetailDTO)
        Inherits Finance.OrderExcelMetaDataSource(Of TItem, TDetail)
        Implements IExcelMetaDataSource

        ''' <summary>
        ''' Key of the parent group that holds every numbered requested-date group; it is also the
        ''' group given to the `MultipleDeliveryDates` detail field.
        ''' </summary>
        Protected Const MultipleRequestedDates As String = "MultipleRequestedDates"
        ''' <summary>
        ''' Prefix for each numbered group key, so slot 3 gets the key "RequestedDate3" and the
        ''' heading "RequestedDate_3"; it is also the array's `SubGroup`.
        ''' </summary>
        Protected Const RequestedDate As String = "RequestedDate"

        ''' <summary>
        ''' Its current value is copied onto the landed cost type field in `AddLandedCost`, so it
        ''' must be assigned before `GetMetaData` is called.
        ''' </summary>
        Public Property LandedCostBrowse As IBrowse
        ''' <summary>
        ''' Number of requested-date slots per detail line; `GetMetaData` replaces zero or a
        ''' negative value with 5 and writes that back to this property.
        ''' </summary>
        Public Property NoofMultipleDates As Integer

        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Overridden with an empty body, so this hook adds no extra delivery address ranges.
        ''' </summary>
        Protected Overrides Sub AddExtraDeliveryAddressRanges(excelBasicMetaDataList As ExcelBasicMetaDataList)
        End Sub

        Public Overridable Function GetMetaData() As ExcelBasicMetaData Implements IExcelMetaDataSource.GetMetaData
            Dim metaData = OrderGetMetaData()

            ' Index 1 places the new group directly after the first group returned by
            ' `OrderGetMetaData`, parented to the order header group.
            metaData.GroupHeadingsList.Insert(1, New ExcelDisplayGroup(OrderDeliveryAddress, "Delivery and Invoicing", OrderHeader))
            Dim fields = metaData.MetaDataFields

            AddDeliveryDates(metaData)
            AddDetailDeliveryDates(metaData.MetaDataFields)

            ' `Item` looks up fields that `OrderGetMetaData` has already added, so these
            ' relabelings depend on the base class having registered them.
            fields.Item(Of TItem)(Function(s) s.DocumentNo).BrowseObject = CreatePurchaseOrderBrowse()
            ' The account field is presented as the supplier, can act as a header and allows a
            ' blank range.
            With fields.Item(Of TItem)(Function(x) x.Account)
                .RangeHeading = "Supplier"
                .Description = "Supplier"
                .SpecialProperties = ExcelSpecialProperties.SetToChar
                .BlankRangeExists = True
                .BrowseObject = CreateSupplierBrowse()
                .CanBeHeader = True
            End With
            With fields.Item(Of TItem)(Function(x) x.AccountDocumentNo)
                .RangeHeading = "Supplier Order No."
                .Description = "Supplier Order Number"
                .SpecialProperties = ExcelSpecialProperties.SetToChar
            End With

            AddDeliveryAddressRanges(metaData.MetaDataFields)
            AddTaxDetailsRanges(metaData.MetaDataFields)

            With fields.Item(Of TDetail)(Function(x) x.ShowOnAccountDocs)
                .RangeHeading = "Show on supplier document?(Y/N)"
                .Description = "Show on supplier document?(Y/N)"
            End With

            With fields.Item(Of TDetail)(Function(x) x.Unit)
                .RangeHeading = "Buying Units"
                .Description = "Buying Units"
            End With

            ' Each call creates a separate supplier browse instance, so `CreateSupplierBrowse`
            ' runs three times per `GetMetaData` call.
            fields.Item(Of TItem)(Function(s) s.AccountName).BrowseObject = CreateSupplierBrowse()
            fields.Item(Of TItem)(Function(s) s.ShortName).BrowseObject = CreateSupplierBrowse()
            fields.Item(Of TDetail)(Function(x) x.UnitPrice).RangeHeading = "Buying Unit Price"
            fields.Item(Of TDetail)(Function(x) x.UnitPrice).Description = "Buying Unit Price"
            fields.Item(Of TDetail)(Function(x) x.SellingPriceUnit).RangeHeading = "Buying Price Unit"
            fields.Item(Of TDetail)(Function(x) x.SellingPriceUnit).Description = "Buying Price Unit"

            ' The project browses are supplied as factories, so each one is built only when the
            ' factory is invoked, from the current `OrderAPI`.
            fields.Add(Of TDetail)(Function(x) x.ProjectAccountingDTO.ProjectCode, HeadDetailInd.Detail, ProjectAnalysisDetails).BrowseObjectFunc = Function() New Finance.Browses.Order.ProjectCodes(Of PurchaseOrderDetailDTO, PurchaseOrderDTOBase)(OrderAPI)
            fields.Add(Of TDetail)(Function(x) x.ProjectAccountingDTO.ProjectCodeTitle, HeadDetailInd.Detail, ProjectAnalysisDetails)
            fields.Add(Of TDetail)(Function(x) x.ProjectAccountingDTO.ProjectItem, HeadDetailInd.Detail, ProjectAnalysisDetails).BrowseObjectFunc = Function() New Finance.Browses.Order.ProjectItems(Of PurchaseOrderDetailDTO, PurchaseOrderDTOBase)(OrderAPI)
            fields.Add(Of TDetail)(Function(x) x.PartReference, _headerDetail, OrderHeaderDetail, "Part Reference")
            ' Landed cost fields are added between part reference and received quantity, and
            ' derived classes can override this step.
            AddLandedCost(metaData)
            fields.Add(Of TDetail)(Function(x) x.ReceiptReturnQuantity, HeadDetailInd.Detail, OrderHeaderDetail, "Received Qty.")

            ' For example, a value of 0 becomes 5, which yields groups RequestedDate1 through
            ' RequestedDate5 and an array length of 5.
            If NoofMultipleDates <= 0 Then
                NoofMultipleDates = 5
            End If
            AddMultipleDeliveryDates(metaData)


            fields = Nothing
            ' The company field is added on the base DTO type as a header field with no parent
            ' group. `AddDownloadOnly` is cleared for it.
            With metaData.MetaDataFields.Add(Of TBase)(Function(x) x.Company, HeadDetailInd.Header, Nothing, "Sage Company")
                .BrowseColumn = "sage_company"
                .AddDownloadOnly = False
            End With
            Return metaData
        End Function

        ''' <summary>
        ''' Creates the parent group, one child group per slot, the detail field and the array
        ''' description, all driven by `NoofMultipleDates`.
        ''' </summary>
        Private Sub AddMultipleDeliveryDates(ByVal metadata As ExcelBasicMetaData)
            Dim groups As ExcelDisplayGroupList = metadata.GroupHeadingsList
            groups.Add(New ExcelDisplayGroup(MultipleRequestedDates, "Multiple Requested Dates", OrderHeaderDetail))
            For counter = 1 To NoofMultipleDates
                groups.Add(New ExcelDisplayGroup(RequestedDate & counter.ToString, String.Format("{0}_{1}", RequestedDate, counter.ToString), MultipleRequestedDates))
            Next
            groups = Nothing

            metadata.MetaDataFields.Add(Of TDetail)(Function(x) x.MultipleDeliveryDates, HeadDetailInd.SubGroup, MultipleRequestedDates)

            With metadata.ExcelArrayMetaDataList.Add(Of PurchaseOrderDetailDTO)(Function(x) x.MultipleDeliveryDates)
                ' The array length matches the loop count above, so the number of array slots
                ' equals the number of numbered groups.
                .ArrayLength = NoofMultipleDates
                .SubGroup = RequestedDate
                ' Each slot holds a delivery date, which gets a date browse, and a quantity, and
                ' both are mapped into the `RequestedDate` subgroup.
                With .ExcelBasicMetaDataList.Add(Of MultipleDatesDTO)(Function(x) x.DeliveryDate, HeadDetailInd.SubGroup, RequestedDate)
                    .BrowseObjectFunc = Function() New DateBrowse()
                End With

                With .ExcelBasicMetaDataList.Add(Of MultipleDatesDTO)(Function(x) x.Quantity, HeadDetailInd.SubGroup, RequestedDate)
                End With
            End With
        End Sub


        Protected Overridable Sub AddLandedCost(ByVal metaData As ExcelBasicMetaData)
            With metaData.MetaDataFields
                .Add(Of TDetail)(Function(x) x.LandedCostType, HeadDetailInd.Detail, OrderHeaderDetail).BrowseObject = LandedCostBrowse
                .Add(Of TDetail)(Function(x) x.LandedCostValue, HeadDetailInd.Detail, OrderHeaderDetail)
            End With
        End Sub

        ''' <summary>
        ''' Must return a new or shared browse for supplier lookups; it is called for the account,
        ''' account name and short name fields.
        ''' </summary>
        Protected MustOverride Function CreateSupplierBrowse() As IBrowse

        Protected Overridable Sub AddDeliveryDates(metaData As ExcelBasicMetaData)
            Dim bf As ExcelBasicMetaDataField
            ' The header request date is stored as text because of `SetToChar`, and a date browse
            ' is created on demand.
            bf = metaData.MetaDataFields.Add(Of TItem)(Function(x) x.RequestDeliveryDate, _header, OrderHeader, "Request Delivery Date")
            bf.BrowseObjectFunc = Function() New DateBrowse()
            bf.SpecialProperties = ExcelSpecialProperties.SetToChar
        End Sub

        Private Sub AddTaxDetailsRanges(ByVal excelBasicMetaDataList As ExcelBasicMetaDataList)
            ' Both fields belong to the delivery and invoicing group inserted in `GetMetaData`;
            ' the creator field is forced to upper case.
            excelBasicMetaDataList.Add(Of TItem)(Function(x) x.OrderOriginator, _header, OrderDeliveryAddress, "Order originator")
            excelBasicMetaDataList.Add(Of TItem)(Function(x) x.DocumentCreatedBy, _header, OrderDeliveryAddress, "Order taken by").SpecialProperties = ExcelSpecialProperties.Upper
        End Sub


    End Class
End Namespace
