/*
 * Validates a batch of nominal ledger journals and, along the way, builds the Sage pending batch
 * items that represent their detail lines. NLJournalValidatorGroup takes each journal through an
 * existence check, item checks, per-detail nominal account checks, a balance check and per-detail
 * checks, and stops at the first failure when FastValidate is set. NominalAccountValidator
 * resolves each detail's nominal code, adds a PendingNominalBatchEntryItem to the journal's
 * SageObject and stores that item on the detail's SageObject. The transaction analysis and tax
 * validators cast that field and write to it, so they need the item to be in place.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Helper;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.NominalLedger.Validation;
using Sage.Common.DataAccess;
using Sage.Common.Enumerations;
using Prilelia.Sage200.Finance.Server;
using Sage.Common.Helper;
using Prilelia.Sage200.Server.Types;
using Sage.ObjectStore;
using Prilelia.Sage200.NLJournals.Server.My.Resources;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    /// <summary>
    /// Top-level validator for an NLJournalBaseDTO. All five collaborators are required; a null one
    /// raises ArgumentNullException naming that argument.
    /// </summary>
    public class NLJournalValidatorGroup : S200DTOValidatorGroup
    {
        private readonly NLJournalExistValidator _nlJournalExistValidator;
        private readonly NLJournalDetailValidatorGroup _nlJournalDetailValidatorGroup;
        private readonly NominalAccountValidator _nominalAccountValidator;
        private readonly NLJournalItemValidatorGroup _nlJournalItemValidatorGroup;
        private readonly NLJournalBalanceValidatorGroup _nlJournalBalanceValidatorGroup;

        public NLJournalValidatorGroup(NLJournalExistValidator nlJournalExistValidator, NLJournalDetailValidatorGroup nlJournalDetailValidatorGroup, NominalAccountValidator nominalAccountValidator, NLJournalItemValidatorGroup nlJournalItemValidatorGroup, NLJournalBalanceValidatorGroup nlJournalBalanceValidatorGroup)
        {
            if (nlJournalExistValidator == null)
            {
                throw new ArgumentNullException("nlJournalExistValidator");
            }

            if (nlJournalDetailValidatorGroup == null)
            {
                throw new ArgumentNullException("nlJournalDetailValidatorGroup");
            }

            if (nominalAccountValidator == null)
            {
                throw new ArgumentNullException("nominalAccountValidator");
            }

            if (nlJournalItemValidatorGroup == null)
            {
                throw new ArgumentNullException("nlJournalItemValidatorGroup");
            }

            if (nlJournalBalanceValidatorGroup == null)
            {
                throw new ArgumentNullException("nlJournalBalanceValidatorGroup");
            }

            _nlJournalExistValidator = nlJournalExistValidator;
            _nlJournalDetailValidatorGroup = nlJournalDetailValidatorGroup;
            _nominalAccountValidator = nominalAccountValidator;
            _nlJournalItemValidatorGroup = nlJournalItemValidatorGroup;
            _nlJournalBalanceValidatorGroup = nlJournalBalanceValidatorGroup;
        }

        /// <summary>
        /// Returns true only if every journal in NLJournalList passed. Inside the try/finally, each
        /// early return still runs the finally block for the journal being checked.
        /// </summary>
        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            NLJournalBaseDTO nlJournalBaseDTO = (NLJournalBaseDTO)objectToValidate;

            // Child validators take this group's ValidationMode before any of them runs, so all
            // checks apply the same mode.
            _nlJournalItemValidatorGroup.ValidationMode = ValidationMode;
            _nlJournalDetailValidatorGroup.ValidationMode = ValidationMode;
            _nominalAccountValidator.ValidationMode = ValidationMode;
            _nlJournalItemValidatorGroup.ValidationMode = ValidationMode;
            _nlJournalBalanceValidatorGroup.ValidationMode = ValidationMode;

            //Assign the Index No
            int i = 0;
            bool isValid = true;
            bool batchValid = true;

            foreach (NLJournalDTO nlJournalDTO in nlJournalBaseDTO.NLJournalList)
            {
                // OurID is the journal's zero-based position, so three journals get 0, 1 and 2.
                // This pass finishes before any journal is checked, so every journal has OurID and
                // Parent set even if validation stops early.
                nlJournalDTO.OurID = i;
                nlJournalDTO.Parent = nlJournalBaseDTO;
                i++;
            }

            // Each journal's checks start afresh, so in full mode every journal is checked, and the
            // result accumulates across journals, so one failure still makes the whole result false.
            foreach (NLJournalDTO nlJournalDTO in nlJournalBaseDTO.NLJournalList)
            {
                isValid = true;
                try
                {
                    SetProgress("Validating " + nlJournalDTO.Narrative);

                    // The item group reports under the JournalDetails heading with reference,
                    // narrative and source id as parameters. A blank reference becomes "<Not
                    // entered>" and a null SourceId becomes "Not known".
                    _nlJournalItemValidatorGroup.GroupMessageID = "JournalDetails";
                    String sourceID = nlJournalDTO.SourceId == null ? "Not known" : nlJournalDTO.SourceId.ToString(); ;
                    String journalReference = string.IsNullOrWhiteSpace(nlJournalDTO.Reference) ? "<Not entered>" : nlJournalDTO.Reference;

                    _nlJournalItemValidatorGroup.GroupBaseParameters = new[] { journalReference, nlJournalDTO.Narrative, sourceID };

                    // A failed existence check ends the whole validation with false whatever
                    // FastValidate is, so later journals are not checked.
                    if (!_nlJournalExistValidator.Validate(nlJournalDTO))
                        return false;


                    isValid = _nlJournalItemValidatorGroup.Validate(nlJournalDTO) & isValid;
                    if (!isValid && FastValidate)
                    {
                        return false;
                    }

                    // A journal with a null detail list skips every detail and balance check, and
                    // stays valid if the item group passed.
                    if (nlJournalDTO.JournalDetailDTOList != null)
                    {
                        foreach (var nlJournalDetailDTO in nlJournalDTO.JournalDetailDTOList)
                        {
                            // The validator call is evaluated before isValid, so it runs and
                            // records its messages for each detail even after an earlier detail
                            // failed.
                            isValid = _nominalAccountValidator.Validate(
                                nlJournalDetailDTO) & isValid;
                            if (!isValid && FastValidate)
                                return false;
                        }

                        //Proceed with the next validation only if all the details are sucessfully validated
                        if (isValid)
                        {
                            // In full mode a balance failure marks the journal invalid, but the
                            // detail group below still runs for each line.
                            if (!_nlJournalBalanceValidatorGroup.Validate(nlJournalDTO))
                            {
                                if (FastValidate)
                                    return false;

                                isValid = false;
                            }
                            else
                            {
                                foreach (var nlJournalDetailDTO in nlJournalDTO.JournalDetailDTOList)
                                {
                                    isValid = _nominalAccountValidator.Validate(
                                        nlJournalDetailDTO) & isValid;
                                    if (!isValid && FastValidate)
                                        return false;
                                }
                            }

                            foreach (var nlJournalDetailDTO in nlJournalDTO.JournalDetailDTOList)
                            {
                                // Detail-level checks run last, after NominalAccountValidator has
                                // attached a PendingNominalBatchEntryItem to each detail's
                                // SageObject.
                                isValid = _nlJournalDetailValidatorGroup.Validate(nlJournalDetailDTO) & isValid;
                                if (!isValid && FastValidate)
                                    return false;
                            }
                        }
                    }
                }
                finally
                {
                    // Runs on every exit from a journal's checks, including the early returns;
                    // once false, batchValid stays false.
                    batchValid = batchValid & isValid;

                    // In full mode each journal's pending batch entry is disposed after its
                    // checks; under FastValidate it is left as it is.
                    if (!FastValidate && nlJournalDTO.SageObject != null)
                    {
                        ((PendingNominalBatchEntry)nlJournalDTO.SageObject).Dispose();
                    }
                }


            }

            return batchValid;
        }

        /// <summary>
        /// Returns null; this group calls its children directly from InternalValidate instead of
        /// listing them here.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get { return null; }
        }
    }

    /// <summary>
    /// Resolves a detail's account reference, cost centre and department to a nominal code object,
    /// then turns the detail into a new item on the parent journal's PendingNominalBatchEntry.
    /// </summary>
    public class NominalAccountValidator : Prilelia.Sage200.Server.Validation.DTOValidatorBase<NLJournalDetailDTO>
    {
        #region Private Members

        private INominalAccountSDAO _nominalAccountSDAO;

        #endregion

        public NominalAccountValidator(INominalAccountSDAO nominalAccountSDAO)
        {
            if (nominalAccountSDAO == null)
            {
                throw new ArgumentNullException("nominalAccountSDAO");
            }

            _nominalAccountSDAO = nominalAccountSDAO;
        }

        protected override bool InternalValidate(NLJournalDetailDTO objectToValidate)
        {
            // A detail whose SageObject is already set has been mapped to a batch item, so it
            // passes without a second lookup or a second item.
            if (objectToValidate.SageObject != null)
                return true;

            FinancialNominalAccountDTO nominalAccountDTO = objectToValidate.NominalAccountDTO;
            // A null cost centre or department is replaced on the DTO itself with an empty string,
            // so the lookup and any message parameters see "" instead of null.
            if (nominalAccountDTO.CostCentre == null)
            {
                nominalAccountDTO.CostCentre = string.Empty;
            }

            if (nominalAccountDTO.Department == null)
            {
                nominalAccountDTO.Department = string.Empty;
            }

            var nominalCodeObject = _nominalAccountSDAO.FetchNominalCodeObject(
                objectToValidate.NominalAccountDTO.AccountReference, objectToValidate.NominalAccountDTO.CostCentre,
                objectToValidate.NominalAccountDTO.Department);

            // An unknown combination adds InvalidNominalCode with the three parts as parameters
            // and returns before any batch item is created.
            if (nominalCodeObject == null)
            {
                AddMessage("InvalidNominalCode",
                    new[] { objectToValidate.NominalAccountDTO.AccountReference, objectToValidate.NominalAccountDTO.CostCentre,
                    objectToValidate.NominalAccountDTO.Department });
                return false;
            }

            // Requires the parent journal's SageObject to be a PendingNominalBatchEntry; AddNew
            // appends the new item to that entry's PendingNominalBatchItems.
            var pendingNominalBatchEntryItem =
                (PendingNominalBatchEntryItem)
                ((PendingNominalBatchEntry)objectToValidate.NLJournalDTO.SageObject)
                .PendingNominalBatchItems.AddNew();

            // Specification validation is switched off only while the resolved specification is
            // assigned, then switched back on for later changes to the item.
            pendingNominalBatchEntryItem.DoNominalSpecificationValidation = false;
            pendingNominalBatchEntryItem.NominalSpecification = nominalCodeObject.NominalSpecification;
            pendingNominalBatchEntryItem.DoNominalSpecificationValidation = true;
            // A detail with a null or empty narrative takes the journal's narrative instead.
            pendingNominalBatchEntryItem.Narrative = string.IsNullOrEmpty(objectToValidate.Narrative)
                                                            ? objectToValidate.NLJournalDTO.Narrative
                                                            : objectToValidate.Narrative;


            if (nominalCodeObject.NominalAccountType == NominalAccountTypeEnum.Group)
            {
                AddMessage("CannotAllowGroup", new[] { objectToValidate.NominalAccountDTO.AccountReference, objectToValidate.NominalAccountDTO.CostCentre,
                           objectToValidate.NominalAccountDTO.Department });
                return false;
            }
            else if (!nominalCodeObject.JournalsAllowed)
            {
                AddMessage("DoesntAllowJournalEntry", new[] { objectToValidate.NominalAccountDTO.AccountReference, objectToValidate.NominalAccountDTO.CostCentre,
                           objectToValidate.NominalAccountDTO.Department });
                return false;
            }

            // Every account type other than Financial is flagged non-financial.
            objectToValidate.IsNonFinancial = nominalCodeObject.NominalAccountType != NominalAccountTypeEnum.Financial;

            if (nominalCodeObject.NominalAccountType ==
                NominalAccountTypeEnum.Financial || nominalCodeObject.NominalAccountType ==
                NominalAccountTypeEnum.NonFinancial)
            {
                // Amounts are rounded to two places, written back to the DTO and copied to the
                // item, so a debit of 12.3456 is stored as 12.35 in both. A null debit or credit
                // leaves that side of the item unset. Account types other than Financial and
                // NonFinancial get no amounts at all.
                if (objectToValidate.DebitAmount.HasValue)
                {
                    objectToValidate.DebitAmount = NumberHelper.Round(objectToValidate.DebitAmount.Value, 2);
                    pendingNominalBatchEntryItem.DebitAmount = objectToValidate.DebitAmount.Value;
                }

                if (objectToValidate.CreditAmount.HasValue)
                {
                    objectToValidate.CreditAmount = NumberHelper.Round(objectToValidate.CreditAmount.Value, 2);
                    pendingNominalBatchEntryItem.CreditAmount = objectToValidate.CreditAmount.Value;
                }
            }
            else
            {
                objectToValidate.IsNonFinancial = true;
            }

            // The transaction analysis and tax validators cast this stored item and fill it in,
            // and it makes a repeat call return true at once.
            objectToValidate.SageObject = pendingNominalBatchEntryItem;

            return true;
        }

        #region Private Helpers

        private bool HasValue(decimal? value)
        {
            return value.HasValue && value.Value > 0;
        }
        #endregion
    }

    /// <summary>
    /// Checks an optional transaction analysis code and copies it onto the detail's batch item.
    /// </summary>
    public class NominalTransactionAnalysisValidator : Prilelia.Sage200.Server.Validation.DTOValidatorBase<NLJournalDetailDTO>
    {
        #region Private Members

        private INominalTransactionAnalysisSDAO _nominalTransactionAnalysis;
        #endregion

        public NominalTransactionAnalysisValidator(INominalTransactionAnalysisSDAO nominalTransactionAnalysis)
        {
            if (nominalTransactionAnalysis == null)
            {
                throw new ArgumentNullException("nominalTransactionAnalysis");
            }

            _nominalTransactionAnalysis = nominalTransactionAnalysis;
        }

        protected override bool InternalValidate(NLJournalDetailDTO objectToValidate)
        {
            // Nothing is checked or copied when the ledger's UseAdditionalTransAnalysis setting is
            // off or the code is empty; in that case the detail passes.
            if (NominalModuleFactory.Factory.Fetch().Ledger.UseAdditionalTransAnalysis && !string.IsNullOrEmpty(objectToValidate.TransactionAnalysisCode))
            {
                // The code is set as the message parameter before the lookup, so
                // InvalidTransactionAnalysis can include it.
                MessageParameters = new List<string> { objectToValidate.TransactionAnalysisCode }; 
                
                var nominalModule = NominalModuleFactory.Factory.Fetch();

                if (!string.IsNullOrEmpty(objectToValidate.TransactionAnalysisCode) && nominalModule.Ledger.UseAdditionalTransAnalysis)
                {
                    var nta = _nominalTransactionAnalysis.GetNominalTransactionAnalysis(objectToValidate.TransactionAnalysisCode);

                    if (nta == null)
                    {
                        AddMessage("InvalidTransactionAnalysis");            
                        return false;
                    }

                    // The item comes from NominalAccountValidator; the code is written to it only
                    // after the lookup has found it.
                    var pendingNominalBatchEntryItem = (PendingNominalBatchEntryItem)objectToValidate.SageObject;
                    pendingNominalBatchEntryItem.TransactionAnalysisCode = objectToValidate.TransactionAnalysisCode;
                }
            }

            return true;
        }
    }


    /// <summary>
    /// Resolves a detail's tax type and tax code, from either numeric values or descriptions, and
    /// writes them to the detail's batch item.
    /// </summary>
    public class TaxCodeAndTaxTypeValidator : Prilelia.Sage200.Server.Validation.DTOValidatorBase<NLJournalDetailDTO>
    {
        private ITaxCodesAndTypesSDAO _taxAndTypeSDAO;

        public TaxCodeAndTaxTypeValidator(ITaxCodesAndTypesSDAO taxAndTypeSDAO)
        {
            if (taxAndTypeSDAO == null)
            {
                throw new ArgumentNullException("taxAndTypeSDAO");
            }

            _taxAndTypeSDAO = taxAndTypeSDAO;
        }


        protected override bool InternalValidate(NLJournalDetailDTO journalDetailDTO)
        {
            // taxValid collects failures, so a bad type and a bad code are both reported in one
            // pass; only the final no-tax rule returns early.
            var taxValid = true;

            var pendingNominalBatchEntryItem = (PendingNominalBatchEntryItem)journalDetailDTO.SageObject;

            // The default message parameters are the tax code and tax type descriptions; the
            // mismatch handler replaces them.
            MessageParameters = new List<string> { journalDetailDTO.TaxCodeDescription, journalDetailDTO.TaxTypeDescription };

            // A numeric TaxType takes priority over TaxTypeDescription, and it must exist before
            // it is cast to TaxTypeEnum.
            if (journalDetailDTO.TaxType.HasValue)
            {
                if (!_taxAndTypeSDAO.IsTaxTypeExist(journalDetailDTO.TaxType.Value))
                {
                    AddMessage("InvalidTaxType");
                    taxValid = false;
                }
                else
                {
                    pendingNominalBatchEntryItem.TaxType = (TaxTypeEnum)journalDetailDTO.TaxType.Value;
                }
            }
            else
            {
                if (!String.IsNullOrEmpty(journalDetailDTO.TaxTypeDescription))
                {
                    // The description is matched against tax type names after both sides are
                    // trimmed, using case-sensitive string equality. The matched type's Code is
                    // then converted to an integer for the enum.
                    var taxType = _taxAndTypeSDAO.GetTaxTypes().FirstOrDefault(x => (x.Name.Trim() ?? "") == (journalDetailDTO.TaxTypeDescription.Trim() ?? ""));
                    if (taxType == null)
                    {
                        AddMessage("InvalidTaxType");
                        taxValid = false;
                    }
                    else
                    {
                        pendingNominalBatchEntryItem.TaxType = (TaxTypeEnum)Conversions.ToInteger(taxType.Code);
                    }
                }
                else
                {
                    // With neither a type nor a description, the item defaults to NoTax, so the
                    // final check rejects any non-zero tax code.
                    pendingNominalBatchEntryItem.TaxType = TaxTypeEnum.NoTax;
                }
            }

            // A tax code is looked up when either the short code or a non-blank description is
            // given; GetTaxCode receives the whole detail.
            if (journalDetailDTO.TaxCodeShort != null || !string.IsNullOrWhiteSpace(journalDetailDTO.TaxCodeDescription))
            {
                try
                {
                    var taxCode = _taxAndTypeSDAO.GetTaxCode(journalDetailDTO);
                    if (taxCode == null)
                    {
                        AddMessage("InvalidTaxCode");
                        taxValid = false;
                    }
                    else
                    {
                        // On success the DTO's description and short code are replaced with the
                        // found code's Name and Code, so the final check uses those values.
                        pendingNominalBatchEntryItem.TaxCode = taxCode;
                        journalDetailDTO.TaxCodeDescription = taxCode.Name;
                        journalDetailDTO.TaxCodeShort = taxCode.Code;
                    }
                }
                catch (TaxCodeMismatchException)
                {
                    // A TaxCodeMismatchException from the lookup is reported as
                    // MissMatchDetailTaxNameAndCode, with the short code and description as
                    // parameters.
                    MessageParameters = new[] {
            journalDetailDTO.TaxCodeShort.ToString(),
            journalDetailDTO.TaxCodeDescription
          }.ToList();
                    AddMessage("MissMatchDetailTaxNameAndCode");
                    taxValid = false;
                }
            }

            // When the item's tax type is NoTax, any short code other than null or 0 fails at once
            // with TaxNotAllowed. For example, no type, no description and TaxCodeShort 1 give
            // NoTax and false, while TaxCodeShort 0 passes this check.
            if (pendingNominalBatchEntryItem.TaxType == TaxTypeEnum.NoTax)
            {
                if (journalDetailDTO.TaxCodeShort != null && journalDetailDTO.TaxCodeShort != 0)
                {
                    AddMessage("TaxNotAllowed");
                    return false;
                }
            }

            return taxValid;


        }
    }

}
