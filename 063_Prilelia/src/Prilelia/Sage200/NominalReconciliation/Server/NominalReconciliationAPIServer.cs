using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.API.Common.Licence;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Helper;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.NominalReconciliation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;

namespace Prilelia.Sage200.NominalReconciliation.Server
{
    [DataContract]
    public class NominalReconciliationAPIServer : S200BusinessAPI, INominalReconciliationAPI, IIgnorableEventRaiser
    {
        private readonly INominalAccountSDAO _nominalAccountSDAO;
        private readonly INominalReconciliationSDAO _nominalReconciliationSDAO;
        private readonly IDTOValidatorGroup _sessionValidationGroup, _nominalReconciliationDetailValidationGroup;

        /// <summary>
        ///     Registers objects for dependancy injection
        /// </summary>
        public NominalReconciliationAPIServer(IAPIServiceAggregate apiServiceAggregate,
            INominalAccountSDAO nominalAccountSDAO,
            INominalReconciliationSDAO nominalReconciliationSDAO,
            IDTOValidatorGroup sessionValidationGroup,
            IDTOValidatorGroup nominalReconciliationDetailValidationGroup)
            : base(apiServiceAggregate)
        {
            // Every dependency is required; a missing registration fails at construction rather
            // than on the first call.
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException("nominalAccountSDAO");

            _nominalReconciliationSDAO =
                nominalReconciliationSDAO ?? throw new ArgumentNullException("nominalReconciliationSDAO");

            _sessionValidationGroup = sessionValidationGroup ?? throw new ArgumentNullException("sessionValidationGroup");

            _nominalReconciliationDetailValidationGroup = nominalReconciliationDetailValidationGroup ??
                                                          throw new ArgumentNullException(
                                                              "nominalReconciliationDetailValidationGroup");
        }

        /// <summary>
        ///     Idetifies the modules feature keys.
        /// </summary>
        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.NominalReconciliation;

        /// <summary>
        ///     Creates an instance of a licence service to check the license for the current module
        /// </summary>
        /// <returns></returns>
        protected override LicenceService LicenceServiceFactory()
        {
            // Uses NominalReconciliationExLicence as the first type argument and
            // NominalReconciliationLicence as the second; both return the same product codes.
            return InternalLicenceServiceFactory<NominalReconciliationExLicence, NominalReconciliationLicence>();
        }

        /// <summary>
        ///     Saves the data passed in.
        /// </summary>
        /// <param name="businessDto"></param>
        /// <returns></returns>
        public override MainBusinessDTO InternalSave(MainBusinessDTO businessDto)
        {
            // Called at the start of every public entry point so that each call begins from reset
            // state.
            RegisterInstancesAndReset();
            if (businessDto == null)
            {
                throw new Exception("No data to save");
            }

            // Throws InvalidCastException if any other MainBusinessDTO is passed in.
            var batchDto = (NominalReconciliationBaseDTO)businessDto;
            // Saving only goes ahead when full validation leaves ErrorList empty. On failure the
            // same DTO is returned unsaved, and the caller has to read its errors.
            var result = InternalValidate(batchDto, ValidationMode.Full);
            if (result.ErrorList.Count == 0)
            {
                InternalSaveNominalReconciliation(batchDto);
            }

            // Returns the same instance, which on success holds the new SessionID and the "New" or
            // "Update" CustomValues.
            return businessDto;
        }

        /// <summary>
        ///     Gets a lightweight collection of Sessions. This call is used with the InternalBrowse
        /// </summary>
        /// <returns></returns>
        public List<NominalReconciliationBrowseDTO> GetNLReconciliationSessions()
        {
            RegisterInstancesAndReset();
            return _nominalReconciliationSDAO.GetNLReconciliationSessions();
        }

        /// <summary>
        ///     Gets all nominal reconciliation sessions filtered by the nominal account passed in,
        ///     in addition with uncleared reconciliation transactions.
        /// </summary>
        /// <param name="nlReconArgs"></param>
        /// <returns></returns>
        public List<NominalReconciliationDTO> GetNLReconciliationSessionWithTrans(BrowseGetDataArgs nlReconArgs)
        {
            RegisterInstancesAndReset();
            return _nominalReconciliationSDAO.GetNLReconciliationSessionWithTrans(nlReconArgs);
        }

        /// <summary>
        ///     Used to get current transactions for a selected account.
        ///     This call is used with the GridLookUpEdit
        /// </summary>
        /// <param name="dataArgs"></param>
        /// <returns></returns>
        public List<NominalAccountItemsDetailDTO> GetPostedNominalAccountsByParameters(BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            return _nominalReconciliationSDAO.GetPostedTransactionsAndOutstanding(dataArgs);
        }

        /// <summary>
        ///     Called from the NLReconciliationAllocationsForm.
        ///     Gets all transactions returned by the Reconciliation
        /// </summary>
        /// <param name="dataArgs"></param>
        /// <returns></returns>
        public List<NLReconciliationAllocationsDTO> GetNLReconciliationAllocationsByParameters(
            BrowseGetDataArgs dataArgs)
        {
            RegisterInstancesAndReset();
            return _nominalReconciliationSDAO.GetNLReconciliationAllocationsByParameters(dataArgs);
        }

        /// <summary>
        ///     Gets a lightweight collection of Reconciliation Sessions filtered by nominal account provided.
        ///     This call is used with the editor
        /// </summary>
        /// <returns></returns>
        public List<NominalReconciliationBrowseDTO> GetNLReconciliationSessions(NominalCodeDTO nominalCode)
        {
            RegisterInstancesAndReset();
            return _nominalReconciliationSDAO.GetNLReconciliationSessions(nominalCode);
        }


        /// <summary>
        ///     DAO method to call <see cref="INominalReconciliationSDAO.FetchAllocatedAmount" />
        ///     which returns the decimal
        /// </summary>
        /// <param name="transactionID"></param>
        /// <param name="excludeSessionID"></param>
        /// <returns></returns>
        public decimal FetchAllocatedAmount(long transactionID, int excludeSessionID)
        {
            RegisterInstancesAndReset();
            return _nominalReconciliationSDAO.FetchAllocatedAmount(transactionID, excludeSessionID);
        }

        /// <summary>
        ///     Prints the transactions of the given nominal accounts with the layout given.
        /// </summary>
        public bool PrintItems(List<string> items, string useLayout)
        {
            RegisterInstancesAndReset();
            return new ReportHelper().PrintItems(items.Cast<object>().ToList(), useLayout, (criteria, accounts) =>
            {
                var criterion = criteria.Add();
                criterion.Name = "ACCOUNT_NUMBER";
                criterion.Values = items.ToArray();
            });
        }

        /// <summary>
        ///     Posts the DTO to the database by creating a new session or updating an existing session
        /// </summary>
        /// <param name="baseDto"></param>
        private void InternalSaveNominalReconciliation(NominalReconciliationBaseDTO baseDto)
        {
            // Takes the SessionID of the first item before the loop. An empty list throws here,
            // and for a new session this holds 0, but that path replaces CustomValues anyway.
            var resultingValues = new Dictionary<string, object> { { "Update", baseDto.NominalReconciliationDTOList[0].SessionID } };

            var nlReconList = baseDto.NominalReconciliationDTOList;

            // All deletes, updates and creates for the batch share this transaction, which is
            // committed once after the loop. An exception skips Commit, so that nothing is
            // committed.
            using (var transaction = new Sage.ObjectStore.PersistentObjectTransaction(Sage.ObjectStore.RollbackStorageType.Memory))
            {
                foreach (var nlRecon in nlReconList)
                {
                    EventPublisher.Publish(new ShowProgressEvent($"Saving {nlRecon.SessionID}"));

                    // SessionID 0 marks a new session; any other value is treated as an existing
                    // session for the given account.
                    if (nlRecon.SessionID != 0)
                    {
                        var nlCode = _nominalAccountSDAO.FetchNominalCodeObject(nlRecon.AccountReference,
                            nlRecon.CostCentre, nlRecon.Department);

                        var nlReconSessions = new PersistentPrileliaNLReconciliations();
                        // The session is found by both nominal account and session number, so the
                        // same session number can exist for different accounts.
                        nlReconSessions.Query.Filters.Add(new Sage.ObjectStore.Filter
                        {
                            Name = "NLNominalAccountDbKey",
                            Value = nlCode.NLNominalAccount
                        });

                        nlReconSessions.Query.Filters.Add(new Sage.ObjectStore.Filter
                        {
                            Name = "Session",
                            Value = nlRecon.SessionID
                        });

                        // Clear existing reconciliation allocations 
                        var reconTrans = new PersistentPrileliaNLReconciliationTrans();
                        // Filters allocations by the first matching session object. If no session
                        // matches, this filter value comes from an empty result.
                        reconTrans.Query.Filters.Add(new Sage.ObjectStore.Filter
                        {
                            Name = "NominalReconciliationDbKey",
                            Value = nlReconSessions.First
                        });


                        // Existing allocations are deleted before the header update so that the
                        // saved item list replaces them rather than adding to them.
                        reconTrans.Clear();
                        reconTrans.Update();

                        // Update reconciliation header
                        try
                        {
                            // If this throws, the finally block still disposes both collections,
                            // and the exception leaves the transaction without its Commit.
                            _nominalReconciliationSDAO.UpdateNominalReconciliation(nlRecon);
                            // Each updated session overwrites CustomValues, and the value it
                            // writes is always the first item's SessionID.
                            baseDto.CustomValues = resultingValues;
                            Logger.Info(LogMessage($"Nominal Reconciliation for nominal account : {nlRecon.AccountReference} has been updated."));
                        }
                        finally
                        {
                            nlReconSessions.Dispose();
                            reconTrans.Dispose();
                        }
                    }
                    else
                    {
                        // Create new Reconciliation record
                        short newSessionID = _nominalReconciliationSDAO.CreateNominalReconciliation(nlRecon);
                        // The new ID is written to the list item that created it.
                        nlRecon.SessionID = newSessionID;

                        // Each new session replaces CustomValues, so in a batch only the last
                        // outcome stays visible.
                        baseDto.CustomValues = new Dictionary<string, object> {{ "New", nlRecon.SessionID } };
                        Logger.Info(LogMessage($"Nominal Reconciliation for nominal account : {nlRecon.AccountReference} has been created."));
                    }
                }

                transaction.Commit();
            }
        }

        /// <summary>
        ///     Validates and updates the batch.
        /// </summary>
        /// <param name="batchDTO"></param>
        /// <param name="validationMode"></param>
        protected override MainBusinessDTO InternalValidate(MainBusinessDTO batchDTO, ValidationMode validationMode)
        {
            // Returns the batch itself; errors are collected by the validator groups rather than
            // in this return value.
            var reconBatch = (NominalReconciliationBaseDTO)batchDTO;
            foreach (var currentNLRec in reconBatch.NominalReconciliationDTOList)
            {
                EventPublisher.Publish(new ShowProgressEvent($"Validating {currentNLRec.SessionID}"));

                _sessionValidationGroup.ValidationMode = validationMode;
                // A failing session stops all validation at once, so later sessions and this
                // session's items are never checked.
                if (!_sessionValidationGroup.Validate(currentNLRec))
                    return reconBatch;

                _nominalReconciliationDetailValidationGroup.ValidationMode = validationMode;

                // Item failures stop validation only when FastValidate is set; otherwise every
                // item is checked so that all errors are collected.
                foreach (var nlReconDetailDto in currentNLRec.NominalReconciliationItemList)
                {
                    if (!_nominalReconciliationDetailValidationGroup.Validate(nlReconDetailDto) &&
                        _nominalReconciliationDetailValidationGroup.FastValidate)
                        return reconBatch;
                }
            }

            return reconBatch;
        }
    }
}
