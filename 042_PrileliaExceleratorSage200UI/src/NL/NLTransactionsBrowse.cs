/*
 * Drives the journals browse through the base class's hooks. IsPosted chooses the journal API
 * calls that list journals and fetch the chosen ones' details, and the settings file the browse
 * keeps. The hooks read IsPosted each time they run, not at construction, so it can be set after
 * the object is built but before the browse loads. Rows are JournalBrowseDTO objects keyed by
 * Identifier, which is always a mandatory field.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.NLJournals.TransactionEnquiry;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Finance.Types.NominalLedger;

namespace Prilelia.Excelerator.Sage200.UI.NL
{
    /// <summary>
    /// The NL journals download browse: lists the posted journals (by transaction number or URN)
    /// or the held ones, and hands back the chosen journals with their lines. The transaction
    /// enquiry window offers the reverse sign option.
    /// </summary>
    public class NLTransactionsBrowse : BrowseExceleratorBase<NLTransactionEnquirySettings>
    {
        private readonly INLJournalAPI _nlJournalAPI;

        public NLTransactionsBrowse(INLJournalServiceAggregate serviceAggregate, INLJournalSettingsAPI settingsAPI, ISpreadsheetIO spreadsheetIO)
            : base(settingsAPI, "NLJournals")
        {
            // The constructor stops when the aggregate supplies no journal API, rather than
            // failing on the first listing.
            _nlJournalAPI = serviceAggregate.NLJournalAPI ?? throw new ArgumentNullException(nameof(serviceAggregate.NLJournalAPI));
            IsDownload = true;
            // This is a delegate, so the base reads UseMultiSelection's value at each call rather
            // than the value it had at construction.
            UseMultiSelectionDelegate = () => UseMultiSelection;
        }

        /// <summary>
        /// Posted journals when set, otherwise the held (unposted) ones.
        /// </summary>
        public bool IsPosted { get; set; }

        /// <summary>
        /// Posted and held journals keep separate saved settings, for example "NLPostedJournals"
        /// followed by FileNamePostFix.
        /// </summary>
        protected override string SettingsFileName => (IsPosted ? "NLPostedJournals" : "NLUnpostedJournals") + FileNamePostFix;

        protected override bool DefaultMultiSelection => true;

        protected override List<string> MandatoryFields => new List<string> { "Identifier" };

        protected override string PrimaryColumnValue(object dto) => ((JournalBrowseDTO)dto).Identifier;

        /// <summary>
        /// The API calls return their results directly, so Task.Run moves them off the calling
        /// thread. The DTOs are cast to object for the shared browse code.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData => args => Task.Run(() =>
            (IsPosted ? _nlJournalAPI.GetPostedJournals(args) : _nlJournalAPI.GetUnPostedJournals(args)).Cast<object>().ToList());

        /// <summary>
        /// The details call follows the same IsPosted choice as the listing, so posted rows are
        /// fetched as posted journals and held rows as held ones.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc => args => Task.Run(() =>
            (IsPosted ? _nlJournalAPI.GetPostedJournalsDetails(args) : _nlJournalAPI.GetHeldJournalsDetail(args)).Cast<object>().ToList());

        protected override Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs) =>
            Task.Run(InternalGetAvailableFieldsDTO<JournalBrowseDTO>);

        protected override BasicBrowseViewModel ViewModelFactory() => new NLTransactionEnquiryVM(this, EventPublisher);

        protected override AdvBrowseForm BrowseFormFactory() => new NLTransctionEnquiryForm();
    }
}
