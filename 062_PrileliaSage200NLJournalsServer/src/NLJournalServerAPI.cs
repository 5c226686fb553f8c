/*
 * Validates and saves batches of nominal ledger journals into Sage, and serves posted and held
 * journals and report printing to callers. InternalSave validates the batch in Save mode, then
 * inside one persistent object transaction it holds, updates or posts each journal's pending batch
 * entry. A Sage error on one journal is recorded on that journal instead of stopping the loop, and
 * the transaction commits only if no journal raised one. Validation and saving share the Sage
 * objects attached to each DTO, and DisposeSageObjects releases them. Save-mode validation leaves
 * these objects alive so the save loop can use them. Each read method checks module access, and
 * most also reset registered instances before calling the data access object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Prilelia.API.Common;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Server.Ledger;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using Prilelia.Sage200.NLJournals.Server.Validation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.Reporting;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Sage.Accounting.Exceptions;
using Sage.Common.DataAccess;
using Sage.ObjectStore;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class NLJournalServerAPI : LedgerBaseServerAPI, INLJournalAPI
    {
        private readonly INLJournalSDAO _nLJournalSDAO;
        private readonly NLJournalValidatorGroup _nLJournalValidatorGroup;
        /// <summary>
        /// Not null-checked in the constructor; PrintItems uses it when present and otherwise
        /// builds the report through ReportHelper.
        /// </summary>
        private readonly IPrintingService _printingService;

        public NLJournalServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            INLJournalSDAO nlJournalSDAO,
            NLJournalValidatorGroup nLJournalValidatorGroup,
            INominalAccountSDAO nominalAccountSDAO,
            INominalTransactionAnalysisSDAO nominalTransactionAnalysisSDAO,
            IPrintingService printingService)
            : base(apiServiceAggregate, nominalAccountSDAO, nominalTransactionAnalysisSDAO, printingService)
        {
            _nLJournalSDAO = nlJournalSDAO ?? throw new ArgumentNullException("nlJournalSDAO");
            _nLJournalValidatorGroup =
                nLJournalValidatorGroup ?? throw new ArgumentNullException("nLJournalValidatorGroup");
            _printingService = printingService;
        }

        /// <summary>
        /// Passed to the save and validation events and to the print request, so they are tagged as
        /// the journal module.
        /// </summary>
        protected override ModuleTypeEnum CurrentModule
        {
            get => ModuleTypeEnum.NLJournal;
        }

        protected override LicenceService LicenceServiceFactory() =>
            InternalLicenceServiceFactory<NLJournalsExLicence, NLJournalsLicence>();

        /// <summary>
        /// Returns the same DTO with IsSaved, Reference and any per-journal failures filled in; if
        /// validation fails, nothing is saved, but the Sage objects are still disposed and the DTO
        /// is returned.
        /// </summary>
        public override MainBusinessDTO InternalSave(MainBusinessDTO businessDto)
        {
            var journalBaseDTO = (NLJournalBaseDTO)businessDto;
            // Set when any journal throws a SageAccountingException, and checked after the loop to
            // choose between commit and dispose.
            var exceptionFound = false;
            try
            {
                // Save mode makes InternalValidateLocal skip its disposal, so the pending entries
                // built during validation are still attached here.
                if (InternalValidateLocal(journalBaseDTO, ValidationMode.Save))
                {
                    using (var transactionObj = new PersistentObjectTransaction())
                    {
                        foreach (var journal in journalBaseDTO.NLJournalList)
                        {
                            var journalFound = false;
                            try
                            {
                                EventPublisher.Publish(new ShowProgressEvent("Saving " + journal.Narrative));
                                journal.IsSaved = true;
                                // A SageObject of another type makes this cast throw, which is not
                                // a SageAccountingException, so the outer handler disposes
                                // everything and rethrows.
                                var nominalBatchEntry = (PendingNominalBatchEntry)journal.SageObject;
                                // A false result from the start event skips this journal silently;
                                // it is not treated as a failure and does not block the commit.
                                if (!RaiseSaveStartEvent(CurrentModule, journal))
                                    continue;

                                // If It's a Hold Journal
                                if ((journal.JournalType ?? "") == "HOLD")
                                {
                                    // Update Hold Journal
                                    if (journal.HoldJournalExist == true)
                                        nominalBatchEntry.Update();

                                    // Create Hold Journal
                                    else
                                        nominalBatchEntry.Hold();
                                }
                                else
                                {
                                    // Because Post is invoked through reflection, any exception it
                                    // throws arrives wrapped in TargetInvocationException, so it
                                    // reaches the outer handler rather than the per-journal catch
                                    // below.
                                    var postMethod = nominalBatchEntry.GetType().GetMethod("Post");
                                    postMethod.Invoke(nominalBatchEntry, null);
                                }

                                // Cleared after a successful hold, update or post, so saving the
                                // same DTO again takes the create-hold branch.
                                journal.HoldJournalExist = false;
                                // An empty reference takes the instrument number Sage assigned. If
                                // the reference differs from the header number, any instrument
                                // item whose number differs resets it to the header number.
                                // Example: reference "X" with a single item "X" stays "X".
                                if (string.IsNullOrEmpty(journal.Reference))
                                    journal.Reference = nominalBatchEntry.JournalInstrument.InstrumentNo;
                                else if ((journal.Reference ?? "") != (nominalBatchEntry.JournalInstrument.InstrumentNo ?? ""))
                                {
                                    foreach (NominalJournalInstrumentItem instrumentItem in nominalBatchEntry.JournalInstrument
                                        .NominalJournalInstrumentItems)
                                    {
                                        if ((journal.Reference ?? "") != (instrumentItem.InstrumentNo ?? ""))
                                            journal.Reference = nominalBatchEntry.JournalInstrument.InstrumentNo;
                                    }
                                }
                            }
                            catch (SageAccountingException sageEx)
                            {
                                // Releases the Sage objects of every journal in the batch, not
                                // only this one, and then records the Sage message on this
                                // journal.
                                DisposeSageObjects(journalBaseDTO);
                                CreateExceptionError(journal, sageEx);
                                exceptionFound = true;
                                journalFound = true;
                                continue;
                            }

                            // Reached only when the journal saved without a Sage error.
                            BusinessAPI.Logger.Info(LogMessage("Nominal Journal : " + journal.Reference + " created."));
                        }
                    
                        // Raised even when some journals failed, before the commit decision.
                        RaiseSaveEndEvent(CurrentModule, journalBaseDTO);

                        // Commit runs only when no journal raised a Sage error; otherwise the
                        // transaction is disposed without committing.
                        if (exceptionFound)
                            transactionObj.Dispose();
                        else
                            transactionObj.Commit();
                    }
                }

                // Releases the objects kept alive by Save-mode validation. Running this after the
                // catch has already disposed them does no harm, because disposal nulls each
                // reference.
                DisposeSageObjects(journalBaseDTO);

                return journalBaseDTO;
            }
            catch (Exception)
            {
                // Any other failure, including a failed validation call, releases the Sage objects
                // and rethrows with the original stack.
                DisposeSageObjects(journalBaseDTO);
                throw;
            }
        }

        private void Post(PendingNominalBatchEntry nominalBatchEntry)
        {
            nominalBatchEntry.Post();
        }

        /// <summary>
        /// Adds a generic failure to the DTO, keyed by reference, narrative and source id, carrying
        /// the Sage message. Example: a null SourceId and a blank reference give the details
        /// "&lt;Not entered&gt;", the narrative and "Not known".
        /// </summary>
        protected virtual void CreateExceptionError(NLJournalDTO journalDTO, SageAccountingException sageEx)
        {
            String sourceId = journalDTO.SourceId == null ? "Not known" : ((object)journalDTO.SourceId).ToString();
            string jnlRef = string.IsNullOrWhiteSpace(journalDTO.Reference) ? "<Not entered>" : journalDTO.Reference;
            new FailureValidator<NLJournalDTO>("JournalDetails", new[] { jnlRef, journalDTO.Narrative, sourceId })
                .AddValidationFailure(journalDTO, "Generic", new[] { sageEx.Message });
        }

        /// <summary>
        /// The boolean result is discarded, and the same DTO instance is returned.
        /// </summary>
        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            InternalValidateLocal((NLJournalBaseDTO)batchDTO, validationMode);
            return batchDTO;
        }

        /// <summary>
        /// Returns false when the validation start event vetoes the run, otherwise the validator
        /// group's result. An empty journal list throws, and the finally block still runs.
        /// </summary>
        private bool InternalValidateLocal(NLJournalBaseDTO journalBaseDTO, ValidationMode validationMode)
        {
            try
            {
                RegisterInstancesAndReset();
                if (journalBaseDTO.NLJournalList.Count == 0)
                    throw new Exception("No journal found.");
                // The validator group is a shared field, so its mode must be set before each run
                // and stays at the last mode used.
                _nLJournalValidatorGroup.ValidationMode = validationMode;
                if (!RaiseValidationStartEvent(CurrentModule, journalBaseDTO))
                    return false;
                var validateResult = _nLJournalValidatorGroup.Validate(journalBaseDTO);
                RaiseValidationEndEvent(CurrentModule, journalBaseDTO);
                return validateResult;
            }
            finally
            {
                // Outside Save mode, the Sage objects built during validation are released here.
                // In Save mode, InternalSave owns them and disposes them itself.
                if (validationMode != ValidationMode.Save)
                    DisposeSageObjects(journalBaseDTO);
            }
        }

        /// <summary>
        /// Disposes detail entries before their header entry and nulls each reference, so repeated
        /// calls skip what is already released; journals with a null detail list skip the detail
        /// step.
        /// </summary>
        private void DisposeSageObjects(NLJournalBaseDTO journalBaseDTO)
        {
            if (journalBaseDTO.NLJournalList.Count > 0)
            {
                foreach (var nlJournal in journalBaseDTO.NLJournalList)
                {
                    if (nlJournal.JournalDetailDTOList != null)
                    {
                        foreach (var journalDetailItem in nlJournal.JournalDetailDTOList)
                        {
                            if (journalDetailItem.SageObject != null)
                            {
                                ((PendingNominalBatchEntryItem)journalDetailItem.SageObject).Dispose();
                                journalDetailItem.SageObject = null;
                            }
                        }
                    }

                    if (nlJournal.SageObject != null)
                    {
                        ((PendingNominalBatchEntry)nlJournal.SageObject).Dispose();
                        nlJournal.SageObject = null;
                    }
                }
            }
        }

        public List<CodeAndNameDTO> GetJournalTypes()
        {
            return _nLJournalSDAO.GetJournalTypes();
        }


        /// <summary>
        /// Requires enquiry rights; without them it throws before reaching the data access object.
        /// </summary>
        public NLJournalDTO GetPostedJournal(string instrumentNumber)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot download transactions.");

            return _nLJournalSDAO.GetPostedJournal(instrumentNumber);
        }

        /// <summary>
        /// Fetches each requested code in order; on cancellation it sets WasCancelled and returns
        /// the journals read so far.
        /// </summary>
        public List<NLJournalDTO> GetPostedJournalsDetails(BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot download transactions.");
            var output = new List<NLJournalDTO>();
            var rows = 1;
            var identities = dataArgs.GetTheseCodes;
            foreach (var identity in identities)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                output.Add(_nLJournalSDAO.GetPostedJournal(identity.ToString()));
                rows++;
                dataArgs.ProgressAction?.Invoke($"Reading {identity}. {rows} records read");
            }

            return output;
        }

        public List<JournalBrowseDTO> GetPostedJournals(BrowseGetDataArgs args)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot download transactions.");
            return _nLJournalSDAO.GetPostedJournals(args);
        }

        public List<CodeAndNameDTO> GetPostingOptions()
        {
            RegisterInstancesAndReset();
            return _nLJournalSDAO.GetPostingOptions();
        }

        /// <summary>
        /// Requires the held-journals form permission rather than the enquiry right.
        /// </summary>
        public List<NLJournalDTO> GetHeldJournalsDetail(BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.IsAllowed("Sage.MMS.NominalLedger.HeldJournalsForm"))
                throw new Sage200AccessException("You are not allowed to access on hold journals.");


            var output = new List<NLJournalDTO>();

            var rows = 1;
            var identities = dataArgs.GetTheseCodes;
            foreach (var identity in identities)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                rows++;
                // Because rows starts at 1 and is bumped before each fetch, progress is reported
                // when it reaches 5, 10, 15 and so on, and once more after the loop.
                if (rows % 5 == 0)
                    dataArgs.ProgressAction?.Invoke($"{rows} records read");
                // Each identity must parse as an int, or a FormatException propagates and ends the
                // whole call.
                output.Add(_nLJournalSDAO.GetHeldJournal(int.Parse(identity.ToString())));
            }

            dataArgs.ProgressAction?.Invoke($"{rows} records read");
            return output;
        }

        /// <summary>
        /// Returns browse rows of held journals, using the same held-journals permission as the
        /// detail reads.
        /// </summary>
        public List<JournalBrowseDTO> GetUnPostedJournals(BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.IsAllowed("Sage.MMS.NominalLedger.HeldJournalsForm"))
                throw new Sage200AccessException("You cannot access held journals.");

            return _nLJournalSDAO.GetHeldJournals(dataArgs);
        }

        public NLJournalDTO GetUnpostedJournal(string instrumentNumber)
        {
            RegisterInstancesAndReset();
            if (!ModuleAccessCheck.IsAllowed("Sage.MMS.NominalLedger.HeldJournalsForm"))
                throw new Sage200AccessException("You cannot access held journals.");

            return _nLJournalSDAO.GetUnpostedJournal(instrumentNumber);
        }

        /// <summary>
        /// Delegates to the printing service when one was supplied, passing the numbers and the
        /// layout. Otherwise it prints through ReportHelper, using an account number criterion.
        /// </summary>
        public bool PrintItems(List<string> accountNos, string useLayout)
        {
            if (_printingService != null)
            {
                var argObject = new CommonPrintObject { DocumentNos = accountNos, Layout = useLayout };
                return _printingService.PrintReport(CurrentModule, argObject, "");
            }

            // ReportHelper takes an object list, so the same numbers are copied into one.
            var sageItemList = new List<object>();
            foreach (var accountNo in accountNos)
            {
                sageItemList.Add(accountNo);
            }

            var reportHelper = new ReportHelper();
            var printResult = reportHelper.PrintItems(sageItemList, useLayout,
                (criteria, sageItems) =>
                {
                    // The criteria callback ignores sageItems and filters on the captured
                    // accountNos.
                    Criterion criterion = criteria.Add();
                    criterion.Name = "ACCOUNT_NUMBER";
                    criterion.Values = accountNos.ToArray();
                    // These criterion names are passed to AddBlankCriterion so that only the
                    // account number filter carries values.
                    var blanks = new List<string>(new[]
                        {"TRAN_PERIOD", "COST_CENTRE", "DEPARTMENT", "URN", "TRAN_DATE", "POST_DATE_TODAY", "USER_CURRENT", "SOURCE"});
                    reportHelper.AddBlankCriterion(criteria, blanks);
                });

            return printResult;
        }
    }
}
