/*
 * Classifies a DTO's transaction date against the Sage ledger chosen by ModuleType and turns the
 * result into a warning, an error message or nothing. Subclasses set ModuleType, typically through
 * their constructor, and call ValidateTransactionDates from their own validation. A missing
 * transaction date is first defaulted to today and written back onto the DTO.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SystemManager;
using Sage.Accounting;

namespace Prilelia.Sage200.Finance.Server.Validation
{
    public abstract class TransactionDatesValidator<T> : DTOWarningValidator<T> where T : ExtendedMainBusinessDTO, ITransactionDate
    {
        /// <summary>
        /// Selects the ledger for classification. A value that matches no case in the switch leaves
        /// the result at Valid.
        /// </summary>
        public ModuleTypeEnum ModuleType { get; set; }

        protected TransactionDatesValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected bool ValidateTransactionDates(T objectToValidate) 
        {

            bool valid = true;
            if (!objectToValidate.TransactionDate.HasValue)
            {
                objectToValidate.TransactionDate = DateTimeProvider.Today;
            }

            // The time of day is dropped, so 14:30 on a date is classified the same as midnight on
            // that date.
            DateTime transactionDate = objectToValidate.TransactionDate.Value.Date;

            LogAndDebugMessage("Validating transaction dates");

            // The out parameter in each case replaces this instance. It survives only when no case
            // matches, and in that case the result stays Valid and it is never read.
            var exception = new SageAccountingException();

            var validation = TransactionDateValidationFactory.Factory.CreateNew();

            var classificationResult = TransactionDateValidationClassificationEnum.Valid;

            // Core and Nominal both classify against UnknownLedger, while Cashbook uses
            // NominalLedger.
            switch (ModuleType)
            {
                case ModuleTypeEnum.Sales:
                    {
                        classificationResult = validation.Classify(transactionDate, LedgerNumberEnum.SalesLedger, out exception);
                        break;
                    }
                case ModuleTypeEnum.Purchasing:
                    {
                        classificationResult = validation.Classify(transactionDate, LedgerNumberEnum.PurchaseLedger, out exception);
                        break;
                    }
                case ModuleTypeEnum.Cashbook:
                    {
                        classificationResult = validation.Classify(transactionDate, LedgerNumberEnum.NominalLedger, out exception);
                        break;
                    }
                case ModuleTypeEnum.Opportunities:
                    {
                        classificationResult = validation.Classify(transactionDate, LedgerNumberEnum.OpportunityLedger, out exception);
                        break;
                    }
                case ModuleTypeEnum.Projects:
                    {
                        classificationResult = validation.Classify(transactionDate, LedgerNumberEnum.ProjectLedger, out exception);
                        break;
                    }
                case ModuleTypeEnum.Core:
                case ModuleTypeEnum.Nominal:
                    {
                        classificationResult = validation.Classify(transactionDate, LedgerNumberEnum.UnknownLedger, out exception);
                        break;
                    }
            }

            switch (classificationResult)
            {
                // A suspense date is accepted without any message when the DTO ignores all
                // warnings. Otherwise it raises a Generic warning carrying the Sage exception text
                // with trailing whitespace trimmed, and the result is false unless that warning is
                // ignored.
                case TransactionDateValidationClassificationEnum.Suspense:
                    {
                        if (!objectToValidate.IgnoreAllWarnings)
                        {
                            MessageParameters = new[] { exception.Message.TrimEnd() }.ToList();
                            if (!IgnoreWarning(objectToValidate, "Generic"))
                            {
                                valid = false;
                            }
                        }
                    }
                    break;
                // An invalid date is always an error, whatever IgnoreAllWarnings says.
                // MessageParameters is set before AddMessage so the Generic message shows the Sage
                // exception text.
                case TransactionDateValidationClassificationEnum.Invalid:
                    {
                        MessageParameters = new[] { exception.Message.TrimEnd() }.ToList();
                        AddMessage("Generic");
                        valid = false;
                    }
                    break;
                case TransactionDateValidationClassificationEnum.Valid:
                    {
                        break;
                    }
            }

            // Only a refused suspense warning or an invalid classification returns false.
            return valid;
        }
    }
}
