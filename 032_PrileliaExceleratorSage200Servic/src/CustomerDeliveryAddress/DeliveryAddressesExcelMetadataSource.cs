/*
 * Builds the spreadsheet layout for customer delivery addresses: three display groups, header
 * fields for the customer account that owns the addresses, and detail fields for each address row.
 * GetMetaData hands off to GetPriceBandsAsList, which builds a new ExcelBasicMetaData on every
 * call, so no two calls share field or heading lists. The account reference is the control range
 * and may serve as the sheet header. The description of each address row is the key range.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;

namespace Prilelia.Excelerator.Sage200.Services.CustomerDeliveryAddress
{
    /// <summary>
    /// Delivery Addresses Excel Metadata source.
    /// </summary>
    public class DeliveryAddressesExcelMetadataSource : MetaDataSourceBase
    {
        #region Group Names
        /// <summary>
        /// Group keys. Each field added below names one of these so that it appears under the
        /// matching heading.
        /// </summary>
        private const string CustomerGroup = "CustomerGroup";
        private const string DeliveryAddressGroup = "DeliveryAddressGroup";
        private const string TaxGroup = "TaxGroup";
        #endregion

        /// <summary>
        /// Delivery addresses excel metadata source's constructor.
        /// </summary>
        /// <param name="optionsConfigurationService">options configuration service</param>
        /// <param name="versionFunc"> version configuration service</param>
        public DeliveryAddressesExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Gets Meta data.
        /// </summary>
        /// <returns>Excel Base Meta data.</returns>
        public override ExcelBasicMetaData GetMetaData()
        {
            // Returns a freshly built layout on each call rather than a cached one.
            return GetPriceBandsAsList();
        }

        /// <summary>
        /// Gets the Delivery Addresses information as a simpler single list.
        /// </summary>
        /// <returns></returns>
        public ExcelBasicMetaData GetPriceBandsAsList()
        {
            ExcelBasicMetaData metaData = new ExcelBasicMetaData();

            metaData.HasDownloadOnlyRanges = false;

            var groupHeadings = metaData.GroupHeadingsList;

            // Clearing first leaves exactly the three headings added below, whatever the new
            // metadata object started with.
            groupHeadings.Clear();

            groupHeadings.Add(new ExcelDisplayGroup(CustomerGroup, "Customer"));
            groupHeadings.Add(new ExcelDisplayGroup(DeliveryAddressGroup, "Delivery Addresses Details"));
            // The third argument ties the VAT group to the delivery address group key.
            groupHeadings.Add(new ExcelDisplayGroup(TaxGroup, "VAT Details", DeliveryAddressGroup));

            ExcelBasicMetaDataList fields = metaData.MetaDataFields;

            // The account reference is the primary header column and may act as the sheet header.
            // It identifies the customer that owns the addresses below it, and a new account
            // starts a new customer.
            fields.Add<CustomerDeliveryAddressDTO>(x => x.AccountReference, HeadDetailInd.Header, CustomerGroup).SpecialProperties = ExcelSpecialProperties.PrimaryForHeadBlue | ExcelSpecialProperties.IsControlRange;
            // Item looks up the field that the line above created, so the Add for AccountReference
            // must come first.
            fields.Item<CustomerDeliveryAddressDTO>(x => x.AccountReference).CanBeHeader = true;
            fields.Add<CustomerDeliveryAddressDTO>(x => x.AccountName, HeadDetailInd.Header, CustomerGroup);

            
            // Index is the first detail column. Its tooltip describes how rows without an index
            // are treated.
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Index, HeadDetailInd.Detail, DeliveryAddressGroup).Tooltip = "The index range is used to track records when amending existing delivery addresses. If not used, then all addresses for the customer will be deleted and replaced by the addresses held on the sheet.";

            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Description, HeadDetailInd.Detail, DeliveryAddressGroup);

            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.PostalName, HeadDetailInd.Detail, DeliveryAddressGroup);

            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.AddressLine1, HeadDetailInd.Detail, DeliveryAddressGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.AddressLine2, HeadDetailInd.Detail, DeliveryAddressGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.AddressLine3, HeadDetailInd.Detail, DeliveryAddressGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.AddressLine4, HeadDetailInd.Detail, DeliveryAddressGroup);            
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.City, HeadDetailInd.Detail, DeliveryAddressGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.County, HeadDetailInd.Detail, DeliveryAddressGroup);

            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Contact, HeadDetailInd.Detail, DeliveryAddressGroup);

            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.DeliveryPostcode, HeadDetailInd.Detail, DeliveryAddressGroup);
            // The fourth argument sets the visible heading. The Country property shows as "Country
            // Code", while the separate CountryCode property below shows as "VAT Country Code".
            // This keeps the two columns apart on the sheet.
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Country, HeadDetailInd.Detail, DeliveryAddressGroup, "Country Code");

            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Telephone, HeadDetailInd.Detail, DeliveryAddressGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Fax, HeadDetailInd.Detail, DeliveryAddressGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.Email, HeadDetailInd.Detail, DeliveryAddressGroup);

            // These three detail fields go under the VAT heading rather than the address heading.
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.TaxNumber, HeadDetailInd.Detail, TaxGroup, "VAT Number");
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.TaxCode, HeadDetailInd.Detail, TaxGroup);
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.CountryCode, HeadDetailInd.Detail, TaxGroup, "VAT Country Code");

            // The group argument decides the heading, so IsDefault stays in the delivery address
            // group even though it is added after the VAT fields.
            fields.Add<CustomerDeliveryAddressItemDTO>(x => x.IsDefault, HeadDetailInd.Detail, DeliveryAddressGroup, "Set as Default");

            // KeyRange stores the full property name of Description, built from the lambda, rather
            // than its column heading text.
            metaData.KeyRange = ExUtils.GetFullPropertyName<CustomerDeliveryAddressItemDTO>(x => x.Description);

            return metaData;
        }
    }

}
