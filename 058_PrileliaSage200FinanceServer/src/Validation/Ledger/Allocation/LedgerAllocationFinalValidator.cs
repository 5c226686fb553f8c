/*
 * Final allocation step. For a cash item it rejects duplicate credit entries and sets the amount
 * to allocate on the credit entry that matches the bank instrument. It then runs the Sage
 * adjustment's own Validate. Warnings raised during Validate go to SageAllocationHandler, which
 * asks IgnoreWarning whether to accept each one and then either adjusts the allocation or records
 * failure. The handler is subscribed only for the using block. Subclasses supply the duplicate
 * message key and the rule for matching an entry to the bank instrument.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Exceptions;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.TradeLedger;
using Sage.Common.DataAccess;
using Sage.Common.Helper;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public abstract class LedgerAllocationFinalValidator : DTOWarningValidator<TraderAllocationDTO>
    {
        protected LedgerAllocationFinalValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(TraderAllocationDTO cashItem)
        {
            // Reference and account are the parameters for any message added below, until the
            // catch replaces them.
            MessageParameters = new List<string> { cashItem.Reference, cashItem.Account };

            var tradingAllocationAdjustment = (TradingAllocationAdjustment)cashItem.SageAllocationObject;
            var bankInstrument = (TradingBankInstrument)cashItem.SageObject;

            cashItem.SageAllocationObject = tradingAllocationAdjustment;

            // Allocation-only requests have no cash item of their own, so the credit-entry steps
            // are skipped.
            if (!cashItem.AllocationsOnly)
            {
                if (IsDuplicateCreditEntryExist(cashItem, tradingAllocationAdjustment.CreditEntries))
                {
                    return false;
                }

                string appendMessage = string.Empty;

                // Only the first credit entry that matches the bank instrument gets an amount;
                // break ends the loop.
                foreach (TradingAllocationEntryView vw in tradingAllocationAdjustment.CreditEntries)
                {
                    if (IsEqualReference(vw,bankInstrument))
                    {
                        try
                        {
                            appendMessage = $" For Account : {cashItem.Account} Reference : {cashItem.Reference}"; ;

                            // Uses AllocateThisTime when it is set and differs from CashAmount,
                            // otherwise CashAmount. The value is rounded to 2 places, then the
                            // entry's AbsoluteDocumentDiscountValue is added. For example, cash
                            // 100, AllocateThisTime 80 and discount 2 give 82.
                            vw.AllocateThisTime = NumberHelper.Round((decimal)(
                                cashItem.AllocateThisTime.HasValue && cashItem.CashAmount.Value != cashItem.AllocateThisTime.Value
                                    ? cashItem.AllocateThisTime.Value
                                    : cashItem.CashAmount.Value), 2) + vw.AbsoluteDocumentDiscountValue;
                            break;
                        }
                        catch (SageAccountingException ex)
                        {
                            // The Sage error text plus account and reference replaces the message
                            // parameters, reported under "Generic".
                            var messageToAdd = ex.Message + appendMessage;
                            MessageParameters = new List<string> { messageToAdd };
                            AddMessage("Generic");
                            return false;
                        }

                    }
                }
            }

            // The handler subscribes to Warnings in its constructor and unsubscribes on Dispose,
            // so warnings raised by Validate are handled and the subscription ends with this call.
            using (var allocationHandler = new SageAllocationHandler(cashItem, this, tradingAllocationAdjustment))
            {
                try
                {
                    tradingAllocationAdjustment.Validate();
                    cashItem.SageAllocationObject = tradingAllocationAdjustment;
                    // False if any warning was declined or the handler caught an error, otherwise
                    // true.
                    return allocationHandler.GetResult();
                }
                catch (System.Exception ex)
                {
                    AddMessage(ex.Message);
                    return false;
                }
            }
        }

        /// <summary>
        /// Counts credit entries with the same instrument number (null treated as empty) and the
        /// same date as CashDate. A single match is not a duplicate. On the second match it returns
        /// at once: true unless IgnoreWarning accepts the duplicate message.
        /// </summary>
        private bool IsDuplicateCreditEntryExist(TraderAllocationDTO traderDto, TradingAllocationEntryViews creditEntries)
        {
            bool isDuplicateCredit = false;
            foreach (TradingAllocationEntryView vw in creditEntries)
            {
                if ((vw.InstrumentNo ?? "") == (traderDto.Reference ?? "") && vw.InstrumentDate.Date == traderDto.CashDate.Value.Date)
                {
                    if (!isDuplicateCredit)
                    {
                        isDuplicateCredit = true;
                    }
                    else
                    {
                        return !IgnoreWarning(traderDto, GetDuplicateReferenceMessage);
                    }
                }
            }
            return false;
        }

        protected abstract string GetDuplicateReferenceMessage { get; }
        protected abstract bool IsEqualReference(TradingAllocationEntryView entry, TradingBankInstrument bankInstrument);

        /// <summary>
        /// Holds the result for one Validate call. Warnings can only move it from true to false.
        /// </summary>
        private sealed class SageAllocationHandler : System.IDisposable
        {
            private readonly TraderAllocationDTO _objectToValidate;
            private readonly LedgerAllocationFinalValidator _validator;
            private readonly TradingAllocationAdjustment _tradingAllocationAdjustment;
            private bool _result;
            private bool _disposedValue;

            public SageAllocationHandler(TraderAllocationDTO objectToValidate, LedgerAllocationFinalValidator validator, TradingAllocationAdjustment tradingAllocationAdjustment)
            {
                _objectToValidate = objectToValidate;
                _validator = validator;
                _tradingAllocationAdjustment = tradingAllocationAdjustment;

                _result = true;

                _tradingAllocationAdjustment.Warnings += AllocationsAdjustmentWarningsHandler;
            }

            public bool GetResult() => _result;

            public void AllocationsAdjustmentWarningsHandler(object sender, WarningArgs args)
            {
                try
                {
                    // Only SageAccountingException failures are handled. Other warnings leave the
                    // result unchanged.
                    if (args.ExceptionFailureIndicator.FailureException is Sage.Accounting.Exceptions.SageAccountingException exception)
                    {
                        // Parameters are the account (with reference unless allocation-only), then
                        // the base credit total and the debit total to two decimals.
                        var messageParameters = new List<string>
                    {
                        _objectToValidate.AllocationsOnly ? _objectToValidate.Account : $"{_objectToValidate.Account}/{_objectToValidate.Reference}",
                        _tradingAllocationAdjustment.BaseCreditAllocateThisTimeTotal.ToString("0.00"),
                        _tradingAllocationAdjustment.DebitAllocateThisTimeTotal.ToString("0.00")
                    };

                        // If the warning is accepted, Ex10279Exception leads to reducing credit
                        // allocations and Ex10280Exception to generating a discount instrument. If
                        // it is declined, the result becomes false.
                        if (exception is Ex10279Exception)
                        {
                            if (_validator.IgnoreWarning(_objectToValidate, "NotBalancedReduceCreditTotal", messageParameters.ToArray()))
                            {
                                _tradingAllocationAdjustment.TradingAllocationAdjustmentHelper.ReduceCreditAllocations();
                            }
                            else
                            {
                                _result = false;
                            }
                        }
                        else if (exception is Ex10280Exception)
                        {
                            if (_validator.IgnoreWarning(_objectToValidate, "NotBalanceDiscrepancyDiscount", messageParameters.ToArray()))
                            {
                                _tradingAllocationAdjustment.GenerateDiscountInstrument();
                            }
                            else
                            {
                                _result = false;
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // Errors inside the handler are reported and turn the result false rather than
                    // leaving the handler.
                    _validator.AddMessage(ex.Message);
                    _result = false;
                }
            }

            private void Dispose(bool disposing)
            {
                // _disposedValue stops a second Dispose from unsubscribing again.
                if (!_disposedValue)
                {
                    if (disposing)
                    {
                        _tradingAllocationAdjustment.Warnings -= AllocationsAdjustmentWarningsHandler;
                    }
                }
                _disposedValue = true;
            }

            public void Dispose()
            {
                Dispose(true);
            }
        }
    }
}
