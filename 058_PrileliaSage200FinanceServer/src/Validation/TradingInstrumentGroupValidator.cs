/*
 * Runs a batch of ledger invoices through a fixed chain of validator groups and records a validity
 * status on each one. Every invoice is first marked Awaiting and invalid. Then each invoice goes
 * through header validation, tax analysis and detail validation for every line, then project
 * analysis for every line, then optional custom fields, and finally the final group. The group's
 * ValidationMode is copied to every inner group, and its FastValidate is copied to the custom
 * fields group. When FastValidate is set, the first failure ends the whole run and returns false.
 * Sage objects are disposed after each invoice unless PreserveSageObjects is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;


namespace Prilelia.Sage200.Finance.Server.Validation
{
    public class TradingInstrumentGroupValidator<TItems> : S200DTOValidatorGroup
        where TItems : LedgerDTO
    {
        /// <summary>
        /// This group and the custom fields support are optional, while the five groups below are
        /// required by the constructor.
        /// </summary>
        private readonly S200DTOValidatorGroup _customFieldsGroupValidator;
        private readonly ICustomFieldsSupport _customFieldsSupport;

        protected readonly S200DTOValidatorGroup TradingInstrumentsGroupValidator;
        protected readonly S200DTOValidatorGroup TradingInstrumentDetailsGroupValidator;
        protected readonly S200DTOValidatorGroup TradingInstrumentFinalGroupValidator;
        protected readonly S200DTOValidatorGroup ProjectAnalysisGroupValidator;
        protected readonly S200DTOValidatorGroup TaxAnalysisGroupValidator;

        public TradingInstrumentGroupValidator(IDTOValidatorGroup customFieldsGroupValidator, ICustomFieldsSupport customFieldsSupport, IDTOValidatorGroup tradingInstrumentsGroupValidator, IDTOValidatorGroup tradingInstrumentDetailsGroupValidator, IDTOValidatorGroup tradingInstrumentFinalGroupValidator, IDTOValidatorGroup projectAnalysisGroupValidator, IDTOValidatorGroup taxAnalysisGroupValidator) : base()
        {
            _customFieldsGroupValidator = (S200DTOValidatorGroup)customFieldsGroupValidator;
            _customFieldsSupport = customFieldsSupport;
            // Each argument is cast before the null check, so a non-null argument of another group
            // type throws InvalidCastException instead.
            TradingInstrumentsGroupValidator = (S200DTOValidatorGroup)tradingInstrumentsGroupValidator ?? throw new ArgumentNullException(nameof(tradingInstrumentsGroupValidator));
            TradingInstrumentDetailsGroupValidator = (S200DTOValidatorGroup)tradingInstrumentDetailsGroupValidator ?? throw new ArgumentNullException(nameof(tradingInstrumentDetailsGroupValidator));
            TradingInstrumentFinalGroupValidator = (S200DTOValidatorGroup)tradingInstrumentFinalGroupValidator ?? throw new ArgumentNullException(nameof(tradingInstrumentFinalGroupValidator));
            ProjectAnalysisGroupValidator = (S200DTOValidatorGroup)projectAnalysisGroupValidator ?? throw new ArgumentNullException(nameof(projectAnalysisGroupValidator));
            TaxAnalysisGroupValidator = (S200DTOValidatorGroup)taxAnalysisGroupValidator ?? throw new ArgumentNullException(nameof(taxAnalysisGroupValidator));
        }

        /// <summary>
        /// When true, the Sage objects of each invoice that reaches the final group are kept so
        /// that later steps can reuse them.
        /// </summary>
        public bool PreserveSageObjects { get; set; } = false;

        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            var allValid = true;


            if (objectToValidate == null)
            {
                throw new Exception("An invoice is required.");
            }

            // Both a null DTO and an empty Children list raise the same error, so nothing is
            // validated.
            BusinessListBase<TItems> list = (BusinessListBase<TItems>)((LedgerBaseDTO)objectToValidate).Children;
            if( list.Count() == 0 )
            {
                throw new Exception("An invoice is required.");
            }

            if (_customFieldsGroupValidator != null)
            {
                _customFieldsGroupValidator.FastValidate = this.FastValidate;
            }
        

            // The inner groups run in this group's mode, so they behave the same way in every
            // call.
            TradingInstrumentsGroupValidator.ValidationMode = ValidationMode;
            TradingInstrumentDetailsGroupValidator.ValidationMode = ValidationMode;
            TradingInstrumentFinalGroupValidator.ValidationMode = ValidationMode;
            ProjectAnalysisGroupValidator.ValidationMode = ValidationMode;
            TaxAnalysisGroupValidator.ValidationMode = ValidationMode;

            int total = list.Count();
            int count = 0;

            // Every invoice is reset first, so if a fast-validation return happens early, the
            // invoices not yet reached stay Awaiting and invalid.
            foreach (LedgerDTO ledger in list)
            {
                ledger.UpdateStatus = UpdateStatusEnum.Awaiting;
                ledger.IsValid = false;
            }


            foreach (LedgerDTO ledger in list)
            {
                count++;
                SetProgress(string.Format("Validating invoice {0} for an account {1} ({2}/{3})", ledger.Reference, ledger.AccountReference, count, total));

                // The flag stays false until the very end of this invoice's checks, so any
                // exception or early return leaves the invoice rejected.
                ledger.IsValid = false; //invalidate in case the following validation fails - make sure this DTO is being rejected when saving

                var thisIsValid = true;

                // if one of the validators found an invalid/error and fast validation is required to break the validation, return immediatelly
                Action fail = delegate { 
                    // Shared by every step: it marks the whole batch and this invoice as failed
                    // and sets the status to Invalid.
                    allValid = false;
                    thisIsValid = false;
                    ledger.UpdateStatus = UpdateStatusEnum.Invalid;
                };


                // Lines are not checked if the header fails, because without fast validation the
                // loop moves straight on to the next invoice.
                if (!TradingInstrumentsGroupValidator.Validate(ledger))
                {
                    fail();

                    if (FastValidate) return allValid;
                    else continue;
                }

                foreach (LedgerDetailDTO item in ((ExtendedMainBusinessDTO)ledger).Children)
                {
                    // Without fast validation, a failure does not stop the loop, so every line
                    // still runs both groups and all errors are collected.
                    if (!TaxAnalysisGroupValidator.Validate(item))
                    {
                        fail();

                        if (FastValidate) return allValid;
                    }

                    if (!TradingInstrumentDetailsGroupValidator.Validate(item))
                    {
                        fail();

                        if (FastValidate) return allValid;
                    }
                }

                // Project analysis runs in a second pass, only after tax and detail validation
                // have been run on every line.
                foreach (LedgerDetailDTO item in ((ExtendedMainBusinessDTO)ledger).Children)
                {
                    if (!ProjectAnalysisGroupValidator.Validate(item))
                    {
                        fail();

                        if (FastValidate) return allValid;
                    }         
                }

                // Validate Custom Field Group
                if (_customFieldsGroupValidator != null && !_customFieldsGroupValidator.Validate(ledger))
                {
                    fail();
                }
                else
                {
                    // This step runs only when custom fields pass or are not configured; if they
                    // fail, the status was already set to Invalid by fail and no disposal happens.
                    if (!TradingInstrumentFinalGroupValidator.Validate(ledger))
                    {
                        fail();
                        if (FastValidate) return allValid;
                    }

                    // If an earlier step failed without fast validation, thisIsValid is already
                    // false, so the invoice ends Invalid even if the final group passes.
                    ledger.IsValid = thisIsValid;
                    ledger.UpdateStatus = thisIsValid ? UpdateStatusEnum.Valid : UpdateStatusEnum.Invalid;
                    if (!PreserveSageObjects) InvoiceSageObjectDisposal.DisposeItem(ledger);
                }
            }

            // The result is true only if no step failed for any invoice.
            return allValid;
        }


        /// <summary>
        /// The work is done by the groups held in the fields above, not by a list of individual
        /// validators.
        /// </summary>
        protected override List<IDTOValidator> Validators { get { return null; } }
    }
}
