/*
 * Builds the spreadsheet layout for supplier price lists. The header carries the supplier code and
 * names, and the detail rows carry one entry per stock item supplied. A history group holds order
 * figures. A master field selects the Sage company. The metadata also names the key ranges that
 * identify detail rows. Each field is added through a fluent chain that sets its tooltip,
 * mandatory flag, download-only flag and decimal places.
 */
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using System;

namespace Prilelia.Excelerator.Sage200.Services.SupplierPriceList
{
    public class SuppliersPriceListExcelMetadataSource : MetaDataSourceBase
    {
        public SuppliersPriceListExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = new ExcelBasicMetaData();

            var groupHeadings = metaData.GroupHeadingsList;
            // The list is cleared first, so the sheet shows only the three groups added below, in
            // this order.
            groupHeadings.Clear();
            groupHeadings.Add(new ExcelDisplayGroup("Header", "Header"));
            groupHeadings.Add(new ExcelDisplayGroup("Detail", "Detail"));
            groupHeadings.Add(new ExcelDisplayGroup("History", "Order History"));
            
            var metaDataFields = metaData.MetaDataFields;
            // AccountReference is the only field flagged as the control range. It is mandatory,
            // has no blank range, and is left out of the mirror download.
            metaDataFields.Add<SupplierPriceListDTO>(x => x.AccountReference, HeadDetailInd.Header, "Header").Tooltip("Enter Supplier Code(s)").IsMandatory().BlankRangeExists(false).DontAddToMirrorDownload().IsControlRange();
            // ShortName and Name are download-only, so they are shown with the supplier but not
            // taken back from the sheet.
            metaDataFields.Add<SupplierPriceListDTO>(x => x.ShortName, HeadDetailInd.Header, "Header").IsDownloadOnly().DontAddToMirrorDownload();
            metaDataFields.Add<SupplierPriceListDTO>(x => x.Name, HeadDetailInd.Header, "Header").DontAddToMirrorDownload().IsDownloadOnly();
            metaDataFields.Add<StockItemSupplierDTO>(x => x.StockItemCode, HeadDetailInd.Detail, "Detail").Tooltip("Our stock item code").IsMandatory();
            metaDataFields.Add<StockItemSupplierDTO>(x => x.StockName, HeadDetailInd.Detail, "Detail").IsDownloadOnly().DontAddToMirrorDownload();
            metaDataFields.Add<StockItemSupplierDTO>(x => x.SupplierStockCode, HeadDetailInd.Detail, "Detail").Tooltip("The supplier's stock item code");
			metaDataFields.Add<StockItemSupplierDTO>(x => x.LeadTime, HeadDetailInd.Detail, "Detail");
			metaDataFields.Add<StockItemSupplierDTO>(x => x.LeadTimeUnit, HeadDetailInd.Detail, "Detail");
            metaDataFields.Add<StockItemSupplierDTO>(x => x.UsualOrderQuantity, HeadDetailInd.Detail, "Detail");
			metaDataFields.Add<StockItemSupplierDTO>(x => x.MinimumOrderQuantity, HeadDetailInd.Detail, "Detail");
			// The list price keeps five decimal places, the same precision used by most of the
			// history figures below.
			metaDataFields.Add<StockItemSupplierDTO>(x => x.ListPrice, HeadDetailInd.Detail, "Detail").DecimalPlaces(5);
			metaDataFields.Add<StockItemSupplierDTO>(x => x.ListPriceExpiryDate, HeadDetailInd.Detail, "Detail");
			metaDataFields.Add<StockItemSupplierDTO>(x => x.PriceSource, HeadDetailInd.Detail, "Detail");
			metaDataFields.Add<StockItemSupplierDTO>(x => x.LandedCostsPercentage, HeadDetailInd.Detail, "Detail");
			metaDataFields.Add<StockItemSupplierDTO>(x => x.LandedCostsValue, HeadDetailInd.Detail, "Detail");
			// The history fields go under the "History" heading, which is displayed as "Order
			// History". Most of them are download-only and kept out of the mirror download.
			metaDataFields.Add<StockItemSupplierDTO>(x => x.OrderHistory.QuantityYearToDate, HeadDetailInd.Detail, "History").DecimalPlaces(5).DontAddToMirrorDownload().IsDownloadOnly();
			metaDataFields.Add<StockItemSupplierDTO>(x => x.OrderHistory.ValueYearToDate, HeadDetailInd.Detail, "History").DecimalPlaces(5).DontAddToMirrorDownload().IsDownloadOnly();
			// LastOrderPrice is the one history field that is not download-only and is not
			// excluded from the mirror download.
			metaDataFields.Add<StockItemSupplierDTO>(x => x.OrderHistory.LastOrderPrice, HeadDetailInd.Detail, "History").DecimalPlaces(5);
			metaDataFields.Add<StockItemSupplierDTO>(x => x.OrderHistory.LastOrderQuantity, HeadDetailInd.Detail, "History").DecimalPlaces(5).DontAddToMirrorDownload().IsDownloadOnly();
			metaDataFields.Add<StockItemSupplierDTO>(x => x.OrderHistory.LastOrderDate, HeadDetailInd.Detail, "History").DontAddToMirrorDownload().IsDownloadOnly();
			metaDataFields.Add<StockItemSupplierDTO>(x => x.OrderHistory.CurrentlyOnOrder, HeadDetailInd.Detail, "History").DecimalPlaces(5).DontAddToMirrorDownload().IsDownloadOnly();

            // Company is a master-level field with no group heading. Here it is configured through
            // properties rather than fluent calls.
            var companyField = metaDataFields.Add<SupplierPriceListBaseDTO>(x => x.Company, HeadDetailInd.Master, null, "Sage Company");
            companyField.BrowseColumn = "sage_company";
            companyField.AddMirrorDownload = false;

            // Detail rows are keyed by the stock item code, given as its full property name.
            metaData.KeyRange = ExUtils.GetFullPropertyName<StockItemSupplierDTO>(x => x.StockItemCode);
            // The supplier's stock code is added as an extra key range next to the main key.
            metaData.ExtraKeyRanges.Add<StockItemSupplierDTO>(x => x.SupplierStockCode); 
            return metaData;
        }
    }
}
