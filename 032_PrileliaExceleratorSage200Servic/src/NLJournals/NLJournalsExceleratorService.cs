using System;
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;

namespace Prilelia.Excelerator.Sage200.Services.NLJournals
{
	/// <summary>
	/// Service to load spreadsheet to NLJournals
	/// </summary>
	public class NLJournalsExceleratorService : ExceleratorServicesBase
	{
		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="servicesBaseParams"></param>
		public NLJournalsExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams) { }

		#region Methods to initialise the Excelerator Fusion Object

		/// <summary>
		/// Loads the sheet and applies the journal options to each journal
		/// </summary>
		/// <returns>SpreadsheetIOAPI.LoadSheet<LoadSheetType>();</returns>
		protected override Prilelia.DTO.Base.MainBusinessDTO InternalLoadSheet()
		{
			// The finally block hides the progress display whether the load returns or throws, so
			// a failed load never leaves it on screen.
			try
			{
				// DTO = MainDTO
				var nlJournalBaseDTO = SpreadsheetIOAPI
					.LoadSheet<NLJournalBaseDTO>();

				// An absent or empty journal list skips the option loop and the DTO is returned as
				// loaded.
				if (nlJournalBaseDTO.NLJournalList != null && nlJournalBaseDTO.NLJournalList.Count > 0)
				{
					// Every journal gets the same two option values, so one import run cannot mix
					// overwrite or recurring-date behaviour between journals.
					foreach (var NLJournal in nlJournalBaseDTO.NLJournalList)
					{
						// Set the OverwriteJournal from the Defaults
						NLJournal.OverwriteJournal = OptionsConfigurationService.GetBooleanValue("OverwriteJournalExist");
						// This option is read afresh for each journal rather than once before the
						// loop.
						NLJournal.IgnoreRecurringDatesErrors = OptionsConfigurationService.GetBooleanValue("IgnoreRecurringDatesErrors");
					}
				}

				return nlJournalBaseDTO;
			}
			finally
			{
				HideProgress();
			}
		}

		#endregion
	}
}
