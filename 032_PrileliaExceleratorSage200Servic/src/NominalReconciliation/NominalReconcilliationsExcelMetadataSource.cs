/*
 * Describes the spreadsheet layout for nominal reconciliation. Header columns come from the
 * reconciliation DTO and detail columns from its detail DTO, and the transaction ID serves as the
 * key range. Every call to GetMetaData builds a new metadata object, so callers never share or
 * mutate a cached layout. Every field is marked as a detail row, header fields included. Several
 * columns are flagged PersistentUpload, and the monetary columns use two decimal places.
 */
using Prilelia.Excelerator.Sage200.Services.NominalReconciliation;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using System;

namespace Prilelia.Excelerator.Sage200.Services.NominalReconciliation
{
    public class NominalReconcilliationsExcelMetadataSource : MetaDataSourceBase
    {
        /// <summary>
        /// These constants are both the group keys and the captions passed to ExcelDisplayGroup,
        /// and each field's Add call refers to them by name.
        /// </summary>
        public const string HeaderGroup = "Header";
        public const string DetailGroup = "Details"; 


        public NominalReconcilliationsExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {

        }

        public override ExcelBasicMetaData GetMetaData()
        {

            return GetNominalReconciliationsAsList();
        }

        public ExcelBasicMetaData GetNominalReconciliationsAsList()
        {
      
            var metaData = new ExcelBasicMetaData { HasDownloadOnlyRanges = false };
            var groupList = metaData.GroupHeadingsList;
            // Clears whatever the new metadata object started with, so the group list holds
            // exactly the two groups added next.
            groupList.Clear();
            groupList.Add(new ExcelDisplayGroup(HeaderGroup, HeaderGroup));
            groupList.Add(new ExcelDisplayGroup(DetailGroup, DetailGroup));

            var mdFields = metaData.MetaDataFields;
            // Set on the field list before the Add calls below.
            mdFields.DefaultBlankRangeExists = true;

            mdFields.Add((NominalReconciliationDTO x) => x.AccountReference, HeadDetailInd.Detail, HeaderGroup);
            mdFields.Add((NominalReconciliationDTO x) => x.Department, HeadDetailInd.Detail, HeaderGroup);
            mdFields.Add((NominalReconciliationDTO x) => x.CostCentre, HeadDetailInd.Detail, HeaderGroup);
            // The session ID is flagged PersistentUpload, as are Reference, TransNarrative,
            // Source, TransDate, Debit and Credit below. AllocatedAmount, Note and
            // OutstandingAmount are not flagged.
            mdFields.Add((NominalReconciliationDTO x) => x.SessionID, HeadDetailInd.Detail, HeaderGroup).SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            mdFields.Add((NominalReconciliationDTO x) => x.SessionNarrative, HeadDetailInd.Detail, HeaderGroup);
            mdFields.Add((NominalReconciliationDTO x) => x.User, HeadDetailInd.Detail, HeaderGroup);

            mdFields.Add((NominalReconciliationDetailDTO x) => x.NominalReconciliationDate, HeadDetailInd.Detail, DetailGroup);
            var fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.Reference, HeadDetailInd.Detail, DetailGroup);
            fld.SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            mdFields.Add((NominalReconciliationDetailDTO x) => x.AllocatedAmount, HeadDetailInd.Detail, DetailGroup);
            mdFields.Add((NominalReconciliationDetailDTO x) => x.Note, HeadDetailInd.Detail, DetailGroup);
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.TransNarrative, HeadDetailInd.Detail, DetailGroup);
            fld.SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.Source, HeadDetailInd.Detail, DetailGroup);
            fld.SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.TransDate, HeadDetailInd.Detail, DetailGroup);
            fld.SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.Debit, HeadDetailInd.Detail, DetailGroup);
            // Debit, Credit and OutstandingAmount are fixed at two decimal places; AllocatedAmount
            // gets no decimal setting here.
            fld.DecimalPlaces = 2;
            fld.SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.Credit, HeadDetailInd.Detail, DetailGroup);
            fld.DecimalPlaces = 2;
            fld.SpecialProperties = ExcelSpecialProperties.PersistentUpload;
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.TransactionID, HeadDetailInd.Detail, DetailGroup);
            fld = mdFields.Add((NominalReconciliationDetailDTO x) => x.OutstandingAmount, HeadDetailInd.Detail, DetailGroup);
            fld.DecimalPlaces = 2;
   
            // The key range is given as the full property name of the detail DTO's TransactionID.
            // That ties each sheet row to one transaction rather than to a session header.
            metaData.KeyRange = ExUtils.GetFullPropertyName<NominalReconciliationDetailDTO>((x) => x.TransactionID);

            return metaData;
        }
    }
}
