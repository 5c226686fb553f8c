/*
 * Builds the spreadsheet metadata for nominal ledger journals, with one display group for the
 * journal header and one for its lines. GetMetaData adds header fields from NLJournalDTO and line
 * fields from NLJournalDetailDTO, changing the defaults on the field collection between Add calls,
 * so where a field is added decides which defaults it picks up. It then maps fields to
 * previous-version range names and adds the company field outside both groups. Last, it turns
 * mirror download off for every field except the debit and credit amounts and sets the key range
 * to the line's nominal account reference.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;

namespace Prilelia.Excelerator.Sage200.Services.NLJournals
{
	/// <summary>
	/// The NLJournalsExcelMetaDataSource
	/// </summary>
	public class NLJournalsExcelMetaDataSource :
		MetaDataSourceBase
	{
		#region Constructor

		/// <summary>
		/// Constructor
		/// </summary>
		public NLJournalsExcelMetaDataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
			: base(optionsConfigurationService, versionFunc)
		{ }

		#endregion

		#region MetaData Creation

		/// <summary>
		/// Main method to build the MetaData, adding in group headings and fields
		/// </summary>
		public override ExcelBasicMetaData GetMetaData()
		{
			// Initialise the MetaData to be filled up
			var metaData = new ExcelBasicMetaData();

			//Add in the Group Headings
			var groupHeadings = metaData.GroupHeadingsList;
			// Clearing first ensures the list holds only the two groups added here.
			groupHeadings.Clear();
			groupHeadings.Add(new ExcelDisplayGroup(GroupNames.JournalHeader, "Journal"));
			groupHeadings.Add(new ExcelDisplayGroup(GroupNames.JournalDetails, "Journal details"));

			// Add the fields
			// DTO Type: root DTO type (must have a static data source) Syntax - metaData.Add<DTO>(d => d.Property, Excelerator.Types.MetaData.HeadDetailInd, Enums.GroupNames)
			var mdFields = metaData.MetaDataFields;

			// Reference is added before the defaults below are set, so it is not given the
			// can-be-header default or the drill-down default that the following header fields
			// get.
			mdFields.Add((NLJournalDTO x) => x.Reference, HeadDetailInd.Header, GroupNames.JournalHeader);
			mdFields.DefaultAddDownloadOnly = false;
			mdFields.DefaultCanBeHeader = true;
			mdFields.DefaultSpecialProperties = ExcelSpecialProperties.HasDrillDown;

			// Narrative is shown as "Title", both through the extra argument and its description.
			mdFields.Add((NLJournalDTO x) => x.Narrative, HeadDetailInd.Header, GroupNames.JournalHeader, "Title").Description = "Title";
			mdFields.Add((NLJournalDTO x) => x.JournalType, HeadDetailInd.Header, GroupNames.JournalHeader);
			mdFields.Add((NLJournalDTO x) => x.JournalDate, HeadDetailInd.Header, GroupNames.JournalHeader);
			mdFields.Add((NLJournalDTO x) => x.ReversingDate, HeadDetailInd.Header, GroupNames.JournalHeader);
			mdFields.Add((NLJournalDTO x) => x.PostedDate, HeadDetailInd.Header, GroupNames.JournalHeader);
			mdFields.Add((NLJournalDTO x) => x.PostingOptions, HeadDetailInd.Header, GroupNames.JournalHeader);
			mdFields.Add((NLJournalDTO x) => x.NoOfRecurrences, HeadDetailInd.Header, GroupNames.JournalHeader);
			
			// These defaults are reset so that RecurringDates and all detail fields start without
			// header capability or special properties; any detail field needing them sets them
			// itself.
			mdFields.DefaultCanBeHeader = false;
			mdFields.DefaultSpecialProperties = ExcelSpecialProperties.None;
			
			mdFields.Add((NLJournalDTO x) => x.RecurringDates, HeadDetailInd.Header, GroupNames.JournalHeader);

			// The account reference sets drill-down on the field itself, because the default is
			// now None. It is mandatory and is also used as the key range at the end of this
			// method.
			var field = mdFields.Add((NLJournalDetailDTO x) => x.NominalAccountDTO.AccountReference, HeadDetailInd.Detail, GroupNames.JournalDetails);
			field.SpecialProperties = ExcelSpecialProperties.HasDrillDown;
			field.Tooltip = "The nominal account code for the journal line.";
			field.IsMandatory = true;
			field.BlankRangeExists = true;
			mdFields.Add((NLJournalDetailDTO x) => x.NominalAccountDTO.CostCentre, HeadDetailInd.Detail, GroupNames.JournalDetails).Tooltip = "The cost centre code for the journal line.";
			mdFields.Add((NLJournalDetailDTO x) => x.NominalAccountDTO.Department, HeadDetailInd.Detail, GroupNames.JournalDetails).Tooltip = "The department code for the journal line.";
			// Account type and account name get data validation lists instead of drill-down.
			mdFields.Add((NLJournalDetailDTO x) => x.AccountType, HeadDetailInd.Detail, GroupNames.JournalDetails).SpecialProperties = ExcelSpecialProperties.DataValidationList;
			mdFields.Add((NLJournalDetailDTO x) => x.NominalAccountDTO.Name, HeadDetailInd.Detail, GroupNames.JournalDetails).SpecialProperties = ExcelSpecialProperties.DataValidationList;
			mdFields.Add((NLJournalDetailDTO x) => x.Narrative, HeadDetailInd.Detail, GroupNames.JournalDetails);

			mdFields.Add((NLJournalDetailDTO x) => x.TaxTypeDescription, HeadDetailInd.Detail, GroupNames.JournalDetails);
			mdFields.Add((NLJournalDetailDTO x) => x.TaxCodeDescription, HeadDetailInd.Detail, GroupNames.JournalDetails);
			mdFields.Add((NLJournalDetailDTO x) => x.TaxRate, HeadDetailInd.Detail, GroupNames.JournalDetails);
			mdFields.Add((NLJournalDetailDTO x) => x.TaxCodeShort, HeadDetailInd.Detail, GroupNames.JournalDetails);
			mdFields.Add((NLJournalDetailDTO x) => x.TransactionAnalysisCode, HeadDetailInd.Detail, GroupNames.JournalDetails);

			// The three amount fields are rounded to two decimal places. Per the tooltips, a sheet
			// should use either the debit and credit pair or the single signed Value, where a
			// negative value is a credit, not both.
			field = mdFields.Add((NLJournalDetailDTO x) => x.DebitAmount, HeadDetailInd.Detail, GroupNames.JournalDetails);
			field.DecimalPlaces = 2;
			field.Tooltip = "The debit amount.  Use with the CreditAmount range, but not with the value range";
			field = mdFields.Add((NLJournalDetailDTO x) => x.CreditAmount, HeadDetailInd.Detail, GroupNames.JournalDetails);
			field.DecimalPlaces = 2;
			field.Tooltip = "The debit amount.  Use with the DebitAmount range, but not with the value range";
			field = mdFields.Add((NLJournalDetailDTO x) => x.Value, HeadDetailInd.Detail, GroupNames.JournalDetails);
			field.DecimalPlaces = 2;
			field.Tooltip = "The value.  Enter a negative value for a credit.  Do not use with the credit and debit amount ranges";
			
			// Set up the PreviousVersionRangename and excel range name
			mdFields.Item((NLJournalDTO x) => x.Narrative).PreviousVersionRangeName = "journal_title";
			// Previous-version range names are given to most fields; TaxRate, TaxCodeShort,
			// RecurringDates and Value get none.
			mdFields.Item((NLJournalDTO x) => x.Reference).PreviousVersionRangeName = "s200_journal_number";
			mdFields.Item((NLJournalDTO x) => x.JournalType).PreviousVersionRangeName = "journal_hold_post";
			mdFields.Item((NLJournalDTO x) => x.JournalDate).PreviousVersionRangeName = "journal_date";
			mdFields.Item((NLJournalDTO x) => x.ReversingDate).PreviousVersionRangeName = "reversing_date";
			mdFields.Item((NLJournalDTO x) => x.PostedDate).PreviousVersionRangeName = "posted_date";
			mdFields.Item((NLJournalDTO x) => x.PostingOptions).PreviousVersionRangeName = "posting_options";
			mdFields.Item((NLJournalDTO x) => x.NoOfRecurrences).PreviousVersionRangeName = "no_of_recurrences";

			mdFields.Item((NLJournalDetailDTO x) => x.NominalAccountDTO.AccountReference).PreviousVersionRangeName = "account_number";
			mdFields.Item((NLJournalDetailDTO x) => x.NominalAccountDTO.CostCentre).PreviousVersionRangeName = "cost_centre";
			mdFields.Item((NLJournalDetailDTO x) => x.NominalAccountDTO.Department).PreviousVersionRangeName = "department";
			mdFields.Item((NLJournalDetailDTO x) => x.AccountType).PreviousVersionRangeName = "account_type";
			mdFields.Item((NLJournalDetailDTO x) => x.NominalAccountDTO.Name).PreviousVersionRangeName = "account_name";
			mdFields.Item((NLJournalDetailDTO x) => x.Narrative).PreviousVersionRangeName = "narrative";

			mdFields.Item((NLJournalDetailDTO x) => x.TaxTypeDescription).PreviousVersionRangeName = "tax_type_desc";
			mdFields.Item((NLJournalDetailDTO x) => x.TaxCodeDescription).PreviousVersionRangeName = "tax_code_desc";
			mdFields.Item((NLJournalDetailDTO x) => x.TransactionAnalysisCode).PreviousVersionRangeName = "trans_analysis";

			// Special case
			mdFields.Item((NLJournalDetailDTO x) => x.DebitAmount).PreviousVersionRangeName = "debit_amount";
			// As with the account reference, the debit and credit amounts are marked as having a
			// blank range.
			mdFields.Item((NLJournalDetailDTO x) => x.DebitAmount).BlankRangeExists = true;
			mdFields.Item((NLJournalDetailDTO x) => x.CreditAmount).PreviousVersionRangeName = "credit_amount";
			mdFields.Item((NLJournalDetailDTO x) => x.CreditAmount).BlankRangeExists = true;

			// Company has no head or detail indicator and a null group, so it belongs to neither
			// journal group; it is labelled "Sage Company" and browses the "sage_company" column.
			field = mdFields.Add((NLJournalBaseDTO x) => x.Company, HeadDetailInd.None, null, "Sage Company");
			field.BrowseColumn = "sage_company";
			field.AddMirrorDownload = false;

			// The loop turns mirror download off for every field added so far, so it has to run
			// before the two lines below; moved after them, it would also switch off mirroring for
			// the debit and credit amounts.
			foreach (var exBMDF in metaData.MetaDataFields)
				exBMDF.AddMirrorDownload = false;
				
			// Special case - the debit and credit amounts are mirrored
			mdFields.Item((NLJournalDetailDTO poi) => poi.DebitAmount).AddMirrorDownload = true;
			mdFields.Item((NLJournalDetailDTO poi) => poi.CreditAmount).AddMirrorDownload = true;
			// Marks the metadata as containing download-only ranges.
			metaData.HasDownloadOnlyRanges = true;

			// The key range is stored as the full property path of the line's nominal account
			// reference, built from the expression rather than written as a string.
			metaData.KeyRange = ExUtils.GetFullPropertyName<NLJournalDetailDTO>(x => x.NominalAccountDTO.AccountReference);

			// A new metadata object is built and returned on every call; nothing is cached.
			return metaData;
		}

		#endregion
	}
}
