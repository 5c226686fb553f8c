/*
 * Extends the shared trader spreadsheet metadata with supplier-specific fields. After the base
 * definitions it adds a Bank group and relabels the account reference as the supplier's code. It
 * then adds bank and payment fields tagged for the purchase ledger, and finally the Sage company
 * master field. The DefaultBlankRangeExists setting on the field list is changed around the extra
 * fields and reset before the company field.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using System;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Services.Suppliers
{
   
    public class SuppliersExcelMetadataSource : TraderExcelMetadataSource<SupplierDTO>
    {
        public SuppliersExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
         : base(optionsConfigurationService, versionFunc)
      {         
        }

        protected override void DefineModuleMetadata(ExcelBasicMetaData metaData)
        {
            // The base call runs first so that the inherited fields and groups exist before this
            // method adds to or changes them.
            base.DefineModuleMetadata(metaData);
            var groupHeadings = metaData.GroupHeadingsList;
            groupHeadings.Add(new ExcelDisplayGroup("Bank", "Bank"));
            var metaDataFields = metaData.MetaDataFields;
            // This looks up the AccountReference field that is already in the list and changes its
            // description, instead of adding a new field.
            var accountReferenceField = metaDataFields.Item<SupplierDTO>(x => x.AccountReference);
            accountReferenceField.Description("Supplier's Code");
            // The default is set to BlankRangesExist only while the extra fields are added. It is
            // set back to false so the Company field below gets no blank range by default.
            metaDataFields.DefaultBlankRangeExists = BlankRangesExist;
            AddExtraFields(metaDataFields);
            metaDataFields.DefaultBlankRangeExists = false;
            metaDataFields.Add<SupplierBaseDTO>(x => x.Company, HeadDetailInd.Master, null, "Sage Company").DontAddToMirrorDownload().SetBrowseColumn("sage_company");
        }

        private void AddExtraFields(ExcelBasicMetaDataList metaDataFields)
        {
            // The fields are built in a separate list so each one can be tagged before it joins
            // the main list.
            var extraFields = new ExcelBasicMetaDataList();

            // SortCode sets BlankRangeExists as a property, while the lines below use the fluent
            // method. Both take the same BlankRangesExist value.
            extraFields.Add<SupplierDTO>(x => x.SortCode, HeadDetailInd.Header, "Bank").BlankRangeExists = BlankRangesExist;
            extraFields.Add<SupplierDTO>(x => x.AccountNumber, HeadDetailInd.Header, "Bank", "Bank Account Number").Description("Bank Account Number").BlankRangeExists(BlankRangesExist);
            // AccountName has no explicit blank range setting, unlike the other bank fields around
            // it.
            extraFields.Add<SupplierDTO>(x => x.AccountName, HeadDetailInd.Header, "Bank", "Bank Account Name").Description("Bank Account Name");
            extraFields.Add<SupplierDTO>(x => x.BankPaymentReference, HeadDetailInd.Header, "Bank").BlankRangeExists(BlankRangesExist);
            extraFields.Add<SupplierDTO>(x => x.IBAN, HeadDetailInd.Header, "Bank").BlankRangeExists(BlankRangesExist);
            extraFields.Add<SupplierDTO>(x => x.SwiftNumber, HeadDetailInd.Header, "Bank").BlankRangeExists(BlankRangesExist);
            extraFields.Add<SupplierDTO>(x => x.RollNumber, HeadDetailInd.Header, "Bank").BlankRangeExists(BlankRangesExist);
            extraFields.Add<SupplierDTO>(x => x.BACSReference, HeadDetailInd.Header, "Bank").BlankRangeExists(BlankRangesExist);
            extraFields.Add<SupplierDTO>(x => x.AdditionalReference, HeadDetailInd.Header, "Bank").SetAllowNewLineCharacters(true).BlankRangeExists(BlankRangesExist);
            extraFields.Add<SupplierDTO>(x => x.NonUKSortCode, HeadDetailInd.Header, "Bank").BlankRangeExists(BlankRangesExist);

            extraFields.Add<SupplierDTO>(x => x.FactorHouseName, HeadDetailInd.Header, "Payment").BlankRangeExists(BlankRangesExist);
            // Only the postcode field carries the UK postcode special property.
            extraFields.Add<SupplierDTO>(x => x.FactorHousePostCode, HeadDetailInd.Header, "Payment").SetSpecialProperties(ExcelSpecialProperties.UKPostCode);
            extraFields.Add<SupplierDTO>(x => x.FactorHouseTelephone, HeadDetailInd.Header, "Payment");
            // The tooltip tells users that the payment group column now holds a code.
            extraFields.Add<SupplierDTO>(x => x.PaymentGroup, HeadDetailInd.Header, "Payment").Tooltip("The payment group code.  Note - this has changed from previous versions of Excelerator!");
            // The description is download-only and is meant to be read together with the payment
            // group code.
            extraFields.Add<SupplierDTO>(x => x.PaymentGroupDescription, HeadDetailInd.Header, "Payment").IsDownloadOnly().Tooltip("The payment group description. Use with the payment group code.");

            foreach (var field in extraFields)
            {
                // Each extra field is tagged for the purchase ledger and then appended in the
                // order it was defined, after the base fields.
                field.SetTags(RangeTags.PurchaseLedger);
                metaDataFields.Add(field);
            }            
        }       
    }
}
