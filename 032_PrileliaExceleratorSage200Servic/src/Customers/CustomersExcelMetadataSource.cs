/*
 * Defines the spreadsheet layout for customer records on top of the shared trader layout. The base
 * trader definition runs first. After it, this code adds display groups and renames the account
 * reference column to "Customer Code". It then appends a batch of customer-only detail fields,
 * each tagged with one range tag. Finally it adds a head-office field and a Sage company column
 * that is shown on download but left out of mirror downloads.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using System;

namespace Prilelia.Excelerator.Sage200.Services.Customers
{
    public class CustomersExcelMetadataSource : TraderExcelMetadataSource<CustomerDTO>
    {
        public CustomersExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Calling the base first means the groups and fields added here come after the trader ones
        /// already in the lists.
        /// </summary>
        protected override void DefineModuleMetadata(ExcelBasicMetaData metaData)
        {
            base.DefineModuleMetadata(metaData);

            // The third constructor argument names a parent group, so Stationery and Head Office
            // are nested under Documents, while Pricing stands at the top level.
            var groupList = metaData.GroupHeadingsList;
            groupList.Add(new ExcelDisplayGroup("Documents", "Documents"));
            groupList.Add(new ExcelDisplayGroup("Stationery", "Stationery", "Documents"));
            groupList.Add(new ExcelDisplayGroup("Pricing", "Pricing"));
            groupList.Add(new ExcelDisplayGroup("Head Office", "HeadOffice", "Documents"));

            var mdFields = metaData.MetaDataFields;
            // AccountReference is not added in this method, so Item looks up an entry placed in
            // the list earlier. This line only changes that entry's description.
            mdFields.Item((CustomerDTO x) => x.AccountReference).Description("Customer Code");


            // The extra fields are added before the two fields below, so they appear ahead of them
            // in the field list.
            AddExtraFields(mdFields);

            //Head Office
            mdFields.Add((CustomerDTO x) => x.ProductedStatmentForCustomers, HeadDetailInd.Detail, "Head Office");


            //Display the sage company on the download
            mdFields.Add((CustomerBaseDTO x) => x.Company, HeadDetailInd.Head, null, "Sage Company")
                .SetBrowseColumn("sage_company").DontAddToMirrorDownload();
        }

        /// <summary>
        /// Builds the fields in a separate list so the range tag is applied only to these fields.
        /// Fields already in mdFields keep their own tags.
        /// </summary>
        private void AddExtraFields(ExcelBasicMetaDataList mdFields)
        {
            var fields = new ExcelBasicMetaDataList();
            //Trading Details
            fields.Add((CustomerDTO x) => x.UsetaxcodeasSOPdefault, HeadDetailInd.Detail, "Trading Details")
                .BlankRangeExists(BlankRangesExist);
            fields.Add((CustomerDTO x) => x.DUNSCode, HeadDetailInd.Detail, "Trading Details");


            //Credit Terms
            fields.Add((CustomerDTO x) => x.FinanceCharges, HeadDetailInd.Detail, "Credit Terms").DecimalPlaces(2)
                .BlankRangeExists(BlankRangesExist);


            //Stationery
            fields.Add((CustomerDTO x) => x.StatementProduction, HeadDetailInd.Detail, "Stationery");
            fields.Add((CustomerDTO x) => x.UseConsolidatingBilling, HeadDetailInd.Detail, "Stationery");

            //Pricing
            fields.Add((CustomerDTO x) => x.InvoiceDiscount, HeadDetailInd.Detail, "Pricing")
                .DecimalPlaces(2);
            fields.Add((CustomerDTO x) => x.LineDiscount, HeadDetailInd.Detail, "Pricing")
                .DecimalPlaces(2);

            //Head Office
            fields.Add((CustomerDTO x) => x.HeadOfficeStatus, HeadDetailInd.Detail, "Head Office");
            fields.Add((CustomerDTO x) => x.AssociatedHeadOffice, HeadDetailInd.Detail, "Head Office");

            //Stationery Extra Fields
            fields.Add((CustomerDTO x) => x.SalesInvoiceLayout, HeadDetailInd.Detail, "Stationery");
            fields.Add((CustomerDTO x) => x.SalesCreditNoteLayout, HeadDetailInd.Detail, "Stationery");

            //Pricing Extra Fields
            fields.Add((CustomerDTO x) => x.PriceBand, HeadDetailInd.Detail, "Pricing");
            fields.Add((CustomerDTO x) => x.DiscountGroup, HeadDetailInd.Detail, "Pricing");
            fields.Add((CustomerDTO x) => x.OrderValueDiscount, HeadDetailInd.Detail, "Pricing");

            // Each field is tagged and then appended in list order, so the column order follows
            // the Add calls above.
            foreach (var field in fields)
            {
                field.SetTags(RangeTags.DimExCCDDepNoms);
                mdFields.Add(field);
            }
        }
    }
}
