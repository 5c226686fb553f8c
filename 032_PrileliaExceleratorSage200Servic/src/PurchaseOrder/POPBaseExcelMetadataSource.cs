/*
 * Builds the Excel metadata that describes purchase order spreadsheets. GetMetaData starts from
 * the shared order metadata and inserts a delivery and invoicing group. It then adjusts or adds
 * the supplier, delivery date, tax, project, landed cost, received quantity and multiple requested
 * date ranges, and ends with a company range. AddDeliveryDates and AddLandedCost are virtual, so
 * subclasses can change those ranges. The number of requested-date slots comes from the
 * NoOfRequestedDates option. Every helper writes into the same ExcelBasicMetaData object, so the
 * order of the calls in GetMetaData sets the order in which appended groups appear.
 */
using System;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;

namespace Prilelia.Excelerator.Sage200.Services.PurchaseOrder
{
    /// <summary>
    /// Extends the OrderExcelMetaDataSource with the ranges needed for purchase orders
    /// </summary>
    public abstract class POPBaseExcelMetadataSource<TBase, TItem, TDetail> : OrderExcelMetaDataSource<TItem, TDetail> where TItem : PurchaseOrderDTOBase where TDetail : PurchaseOrderDetailDTO where TBase : POBaseDTOBase
    {
        /// <summary>
        /// Name of the display group that holds all requested-date slots; each slot group uses it
        /// as its parent.
        /// </summary>
        protected const string MultipleRequestedDates = "MultipleRequestedDates";
        /// <summary>
        /// Prefix for the slot group names (RequestedDate1, RequestedDate2, and so on). It is also
        /// the sub-group name of the delivery dates array.
        /// </summary>
        protected const string RequestedDate = "RequestedDate";
        protected POPBaseExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) : base(optionsConfigurationService, versionFunc)
        {
        }

        protected override void AddExtraDeliveryAddressRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {

        }

        public override ExcelBasicMetaData GetMetaData()
        {
            var excelBasicMetaData = OrderGetMetaData();
            var excelDisplayGroupList = excelBasicMetaData.GroupHeadingsList;
            // Insert at index 1 places the new group directly after the first group from the order
            // metadata and shifts the later groups down one place. The new group's parent is
            // OrderHeader.
            excelDisplayGroupList.Insert(1,
                new ExcelDisplayGroup(OrderDeliveryAddress, "Delivery and Invoicing", OrderHeader));
            var excelBasicMetaDataFieldsList = excelBasicMetaData.MetaDataFields;

            AddDeliveryDates(excelBasicMetaData);

            AddDetailDeliveryDates(excelBasicMetaData.MetaDataFields);
            
            // The supplier account is a control range that allows blanks, is headed "Supplier" and
            // may appear as a header.
            excelBasicMetaDataFieldsList
                .Item<TItem>(t => t.Account)
                .BlankRangeExists()
                .IsControlRange()
                .Description("Supplier")
                .RangeHeading("Supplier")
                .CanBeHeader();

            // Assigning None replaces any special properties the base metadata gave this range.
            excelBasicMetaDataFieldsList
                .Item<TItem>(t => t.AccountDocumentNo)
                .RangeHeading("Supplier Order No.")
                .Description("Supplier Order Number")
                .SpecialProperties = ExcelSpecialProperties.None;
            excelBasicMetaDataFieldsList.DefaultCanBeHeader = true;
            
            AddDeliveryAddressRanges(excelBasicMetaData.MetaDataFields);
            AddTaxDetailsRanges(excelBasicMetaData.MetaDataFields);

            excelBasicMetaData.MetaDataFields.Item<TDetail>(t => t.ShowOnAccountDocs)
            .RangeHeading("Show on supplier document?(Y/N)")
                .Description("Show on supplier document?(Y/N)");

            excelBasicMetaDataFieldsList
                .Item<TDetail>(t => t.Unit)
                .RangeHeading("Buying Units")
                .Description("Buying Units");

            excelBasicMetaDataFieldsList
                .Item<TDetail>(t => t.UnitPrice)
                .RangeHeading("Buying Unit Price");

            excelBasicMetaDataFieldsList
                .Item<TDetail>(t => t.UnitPrice)
                .Description("Buying Unit Price");

            excelBasicMetaDataFieldsList
                .Item<TDetail>(t => t.SellingPriceUnit)
                .RangeHeading("Buying Price Unit");

            excelBasicMetaDataFieldsList
                .Item<TDetail>(t => t.SellingPriceUnit)
                .Description("Buying Price Unit");

            excelBasicMetaDataFieldsList.Add<TDetail>(t => t.ProjectAccountingDTO.ProjectCode, HeadDetailInd.Detail, ProjectAnalysisDetails)
                .Tooltip("The project code for the order item");

            excelBasicMetaDataFieldsList.Add<TDetail>(t => t.ProjectAccountingDTO.ProjectCodeTitle, HeadDetailInd.Detail, ProjectAnalysisDetails)
                .Tooltip("The title for the project code you select.  This will be populated if you browse on the project code and select.");

            excelBasicMetaDataFieldsList.Add<TDetail>(t => t.ProjectAccountingDTO.ProjectItem, HeadDetailInd.Detail, ProjectAnalysisDetails)
                .Tooltip("The project item (cost or revenue) for the order item.");

            excelBasicMetaDataFieldsList.Add<TDetail>(t => t.PartReference, _headerDetail, OrderHeaderDetail, "Part Reference");

            AddLandedCost(excelBasicMetaData);


            excelBasicMetaDataFieldsList                
                .Add<TDetail>(t => t.ReceiptReturnQuantity, HeadDetailInd.Detail, OrderHeaderDetail, "Received Qty.")
                .Tooltip("The quantity received. ")
                .IsDownloadOnly()
                ;


            // This is called late on purpose: AddMultipleDeliveryDates appends its groups rather
            // than inserting them, so they end up after the groups added earlier.
            AddMultipleDeliveryDates(excelBasicMetaData);

            var metaDataFields = excelBasicMetaData.MetaDataFields;

            // The company range is keyed to TBase rather than the item or detail type, and it
            // browses the sage_company column. Mirror download is switched off for it.
            metaDataFields.Add<TBase>(t => t.Company).BrowseColumn("sage_company").AddMirrorDownload = false;

            return excelBasicMetaData;
        }

        /// <summary>
        /// Adds a Multiple Requested Dates group with one child group per slot, plus an array range
        /// of the same length whose elements hold a delivery date and a quantity. For example, an
        /// option value of 3 gives groups RequestedDate1 to RequestedDate3, captioned
        /// RequestedDate_1 to RequestedDate_3, and an ArrayLength of 3.
        /// </summary>
        private void AddMultipleDeliveryDates(ExcelBasicMetaData metadata)
        {
            var maxLength = OptionsConfigurationService.GetIntegerValue("NoOfRequestedDates");

            // A zero or negative option value falls back to Defaults.MaxMultiRequestedDates.
            if (maxLength <= 0)
                maxLength = Defaults.MaxMultiRequestedDates;

            var excelDisplayGroupList = metadata.GroupHeadingsList;
            excelDisplayGroupList.Add(new ExcelDisplayGroup(MultipleRequestedDates,
                "Multiple Requested Dates", OrderHeaderDetail));

            // The loop is 1-based, so the group names run from RequestedDate1 to RequestedDate
            // followed by maxLength, and each group is parented to MultipleRequestedDates.
            for (var i = 1; i <= maxLength; i++)
                excelDisplayGroupList.Add(new ExcelDisplayGroup(RequestedDate + i,
                    "RequestedDate_" + i, MultipleRequestedDates));

            var excelBasicMetaDataFieldsList = metadata.MetaDataFields;
            excelBasicMetaDataFieldsList.Add<TDetail>(t => t.MultipleDeliveryDates, HeadDetailInd.Detail, MultipleRequestedDates);

            var excelBasicMetaDataListArrayDeliveryDates = metadata.ExcelArrayMetaDataList;
            var deliveryDatesArray = excelBasicMetaDataListArrayDeliveryDates.Add<PurchaseOrderDetailDTO>(t => t.MultipleDeliveryDates);
            // Uses the same maxLength as the slot groups above, so the array has exactly one
            // element per slot group.
            deliveryDatesArray.ArrayLength = maxLength; 
            deliveryDatesArray.SubGroup = RequestedDate;
            deliveryDatesArray.ExcelBasicMetaDataList.Add<MultipleDatesDTO>(t => t.DeliveryDate, HeadDetailInd.Detail, RequestedDate);
            deliveryDatesArray.ExcelBasicMetaDataList.Add<MultipleDatesDTO>(t => t.Quantity, HeadDetailInd.Detail, RequestedDate);
        }

        /// <summary>
        /// Virtual so that subclasses can change these ranges. By default, landed cost type and
        /// value are added as detail ranges in the order header/detail group.
        /// </summary>
        protected virtual void AddLandedCost(ExcelBasicMetaData metaData)
        {
            metaData.MetaDataFields.Add<TDetail>(t => t.LandedCostType, HeadDetailInd.Detail, OrderHeaderDetail);
            metaData.MetaDataFields.Add<TDetail>(t => t.LandedCostValue, HeadDetailInd.Detail, OrderHeaderDetail);
        }

        /// <summary>
        /// Virtual so that subclasses can change this range. By default, the requested delivery
        /// date is a header-level control range on the item.
        /// </summary>
        protected virtual void AddDeliveryDates(ExcelBasicMetaData metaData)
        {

            metaData.MetaDataFields
            .Add<TItem>(t => t.RequestDeliveryDate)
            .Tooltip("The requested delivery date")
            .IsControlRange()
            .IsHeader();

        }

        /// <summary>
        /// Adds the order originator and "Order taken by" at header level in the delivery address
        /// group; the taken-by value is download-only.
        /// </summary>
        private void AddTaxDetailsRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {


            excelBasicMetaDataList.Add<TItem>(t => t.OrderOriginator, _header, OrderDeliveryAddress, "Order originator");

            excelBasicMetaDataList.Add<TItem>(t => t.DocumentCreatedBy, _header, OrderDeliveryAddress, "Order taken by")
                .IsDownloadOnly();

        }
    }
}
