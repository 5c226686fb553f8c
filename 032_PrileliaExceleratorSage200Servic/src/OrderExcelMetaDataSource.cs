/*
 * Builds the sheet layout that sales and purchase order sources share. OrderGetMetaData creates a
 * new ExcelBasicMetaData, registers the header, lines and project analysis groups, adds header
 * ranges bound to TItem at _header and line ranges bound to TDetail at _headerDetail, and makes
 * the line item code the key range. Derived sources call it first and then append to its result,
 * for example with AddDetailDeliveryDates and AddDeliveryAddressRanges; the second ends with the
 * virtual AddExtraDeliveryAddressRanges. Every Add reads _header, _headerDetail and
 * HeaderDescriptionPreFix when it runs, so a subclass must set them before these methods are
 * called.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;

namespace Prilelia.Excelerator.Sage200.Services
{
    /// <summary>
    /// The layout shared by sales and purchase orders: the order header (document, account,
    /// totals) and the order lines (item, quantity, price, tax, nominal). The sales and purchase
    /// sources add the delivery address, dates and their own ranges to OrderGetMetaData's result.
    /// </summary>
    public abstract class OrderExcelMetaDataSource<TItem, TDetail> : MetaDataSourceBase
        where TItem : OrderDTO where TDetail : OrderStandardItemDTO
    {
        /// <summary>
        /// Group keys: the same string names a group in GroupHeadingsList and places each field in
        /// that group. A field whose key has no registered group has no heading to sit under.
        /// </summary>
        protected const string OrderHeader = "OrderHeader";
        protected const string OrderHeaderDetail = "OrderHeaderDetail";
        protected const string OrderDeliveryAddress = "OrderDeliveryAddress";
        protected const string ProjectAnalysisDetails = "ProjectAnalysisDetails";

        /// <summary>Where header ranges sit.</summary>
        protected HeadDetailInd _header = HeadDetailInd.Header;

        /// <summary>Where the order line ranges sit.</summary>
        protected HeadDetailInd _headerDetail = HeadDetailInd.Detail;

        /// <summary>
        /// Passes the options service and version function straight to MetaDataSourceBase; this
        /// class keeps no state of its own beyond the two position fields.
        /// </summary>
        protected OrderExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// The document's name in the headings, e.g. "Order No.", "Return No.".
        /// </summary>
        protected virtual string HeaderDescriptionPreFix => "Order";

        /// <summary>
        /// Each call returns a new object, so derived sources can change the result without
        /// affecting later calls. Fields are added in the order they should be listed, which is why
        /// Update Status is added before the header ranges.
        /// </summary>
        protected ExcelBasicMetaData OrderGetMetaData()
        {
            var metaData = new ExcelBasicMetaData();
            // The order here matters to derived sources: SOPExcelMetadataSourceBase inserts the
            // delivery address group at index 1, between the header and the lines. Adding a group
            // ahead of OrderHeaderDetail here would move where that insert lands.
            var groups = metaData.GroupHeadingsList;
            groups.Add(new ExcelDisplayGroup(OrderHeader, HeaderDescriptionPreFix));
            groups.Add(new ExcelDisplayGroup(OrderHeaderDetail, HeaderDescriptionPreFix + " Lines"));
            // The third argument makes Project Analysis a subgroup of the lines group, so its
            // ranges are line-level.
            groups.Add(new ExcelDisplayGroup(ProjectAnalysisDetails, "Project Analysis", OrderHeaderDetail));

            var fields = metaData.MetaDataFields;
            // The empty group key leaves Update Status outside every group. Being added first, it
            // is the first range of the layout.
            fields.Add<TItem>(x => x.UpdateStatus, _header, "", "Update Status")
                .Tooltip = "This range will show the status of a record - new, update or invalid";

            // With a prefix of "Return", the headings below become "Return No." and "Return
            // Number", and the groups read "Return" and "Return Lines".
            var prefix = HeaderDescriptionPreFix;
            fields.Add<TItem>(x => x.DocumentNo, _header, OrderHeader, prefix + " No.", prefix + " Number")
                .Tooltip("Leave blank for a new document; the number is written back when it is saved.");
            fields.Add<TItem>(x => x.DocumentDate, _header, OrderHeader, prefix + " Date", prefix + " Date");
            // Account is the only range here marked mandatory.
            fields.Add<TItem>(x => x.Account, _header, OrderHeader, "Account").IsMandatory();
            fields.Add<TItem>(x => x.AccountName, _header, OrderHeader);
            fields.Add<TItem>(x => x.ShortName, _header, OrderHeader);
            fields.Add<TItem>(x => x.AccountDocumentNo, _header, OrderHeader, "Customer Order No.", "Customer Order Number");
            fields.Add<TItem>(x => x.SupplyFrom, _header, OrderHeader);
            fields.Add<TItem>(x => x.OnHold, _header, OrderHeader, "On Hold", prefix + " On Hold(Y/N)");
            // Currency is download-only and has no decimal setting. ExchangeRate keeps 6 decimal
            // places and the money values keep 2.
            fields.Add<TItem>(x => x.Currency, _header, OrderHeader).IsDownloadOnly();
            fields.Add<TItem>(x => x.ExchangeRate, _header, OrderHeader).DecimalPlaces(6);
            fields.Add<TItem>(x => x.SettlementDiscount, _header, OrderHeader).DecimalPlaces(2);
            fields.Add<TItem>(x => x.SettlementDays, _header, OrderHeader);
            fields.Add<TItem>(x => x.OrderDiscountSurchargeDiscount, _header, OrderHeader).DecimalPlaces(2);
            // The three totals are download-only, like Currency.
            fields.Add<TItem>(x => x.TotalNetValue, _header, OrderHeader).DecimalPlaces(2).IsDownloadOnly();
            fields.Add<TItem>(x => x.TotalTaxValue, _header, OrderHeader).DecimalPlaces(2).IsDownloadOnly();
            fields.Add<TItem>(x => x.TotalGrossValueIncSett, _header, OrderHeader, "Total Gross").DecimalPlaces(2).IsDownloadOnly();

            // The lines: the item code is the key of each line.
            fields.DefaultCanBeHeader = false;
            // The key range is allowed to have blank cells. Its property expression must match the
            // one given to KeyRange below.
            fields.Add<TDetail>(x => x.Code, _headerDetail, OrderHeaderDetail, "Item Code").BlankRangeExists();
            fields.Add<TDetail>(x => x.ItemDescription, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.Name, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.Warehouse, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.LineQuantity, _headerDetail, OrderHeaderDetail, "Quantity");
            // Where two texts are passed, both headings are set explicitly; where none are passed,
            // the Add call supplies its own.
            fields.Add<TDetail>(x => x.Unit, _headerDetail, OrderHeaderDetail, "Selling Units", "Selling Units");
            fields.Add<TDetail>(x => x.UnitPrice, _headerDetail, OrderHeaderDetail, "Selling Unit Price", "Selling Unit Price").DecimalPlaces(2);
            fields.Add<TDetail>(x => x.SellingPriceUnit, _headerDetail, OrderHeaderDetail, "Selling Price Unit", "Selling Price Unit");
            fields.Add<TDetail>(x => x.UnitDiscount, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.TaxCodeShort, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.TaxCode, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.TaxRate, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.LineNet, _headerDetail, OrderHeaderDetail).DecimalPlaces(2);
            fields.Add<TDetail>(x => x.LineTaxValue, _headerDetail, OrderHeaderDetail).DecimalPlaces(2);
            fields.Add<TDetail>(x => x.LineGross, _headerDetail, OrderHeaderDetail).DecimalPlaces(2);
            // Nested property paths bind a range to a member of the line's NominalAccountDTO, not
            // to the line itself.
            fields.Add<TDetail>(x => x.NominalAccountDTO.AccountReference, _headerDetail, OrderHeaderDetail, "Nominal Account");
            fields.Add<TDetail>(x => x.NominalAccountDTO.CostCentre, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.NominalAccountDTO.Department, _headerDetail, OrderHeaderDetail);
            fields.Add<TDetail>(x => x.ShowOnAccountDocs, _headerDetail, OrderHeaderDetail,
                "Show on customer document?(Y/N)", "Show on customer document?(Y/N)");
            // LineNumber is added last among the lines and is download-only.
            fields.Add<TDetail>(x => x.LineNumber, _headerDetail, OrderHeaderDetail).IsDownloadOnly();

            // KeyRange holds the full property name built from the same expression as the Item
            // Code range, which ties the key to that range.
            metaData.KeyRange = ExUtils.GetFullPropertyName<TDetail>(x => x.Code);
            return metaData;
        }

        /// <summary>
        /// The requested and promised delivery dates of each line.
        /// </summary>
        protected virtual void AddDetailDeliveryDates(ExcelBasicMetaDataList metadataList)
        {
            // OrderGetMetaData does not call this method; a derived source adds these line dates
            // by calling it, or by overriding it to change them.
            metadataList.Add<TDetail>(x => x.RequestDeliveryDate, _headerDetail, OrderHeaderDetail);
            metadataList.Add<TDetail>(x => x.PromiseDeliveryDate, _headerDetail, OrderHeaderDetail);
        }

        /// <summary>
        /// The delivery address and contact of the order, then the source's extra ranges.
        /// </summary>
        protected void AddDeliveryAddressRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {
            // These ranges use the OrderDeliveryAddress group, which OrderGetMetaData never
            // registers. The caller must add that group itself, as the sales source does by
            // inserting it at index 1.
            excelBasicMetaDataList.Add<TItem>(x => x.PostalName, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.AddressLine1, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.AddressLine2, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.AddressLine3, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.AddressLine4, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.City, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.County, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.DeliveryPostcode, _header, OrderDeliveryAddress, "Postcode");
            excelBasicMetaDataList.Add<TItem>(x => x.Country, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.Contact, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.Telephone, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.Fax, _header, OrderDeliveryAddress);
            excelBasicMetaDataList.Add<TItem>(x => x.Email, _header, OrderDeliveryAddress);
            // Called after Email, so whatever an override adds follows the contact ranges.
            AddExtraDeliveryAddressRanges(excelBasicMetaDataList);
        }

        /// <summary>
        /// The tax registration of the delivery address.
        /// </summary>
        protected virtual void AddExtraDeliveryAddressRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {
            // An override that does not call this base method leaves out the tax country code and
            // tax number.
            excelBasicMetaDataList.Add<TItem>(x => x.CountryCode, _header, OrderDeliveryAddress, "Tax Country Code");
            excelBasicMetaDataList.Add<TItem>(x => x.TaxNumber, _header, OrderDeliveryAddress, "Tax Number");
        }
    }
}
