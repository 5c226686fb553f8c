/*
 * Decides whether a trader allocation request is allocation-only, meaning it has no cash item. If
 * it is, checks that its positive and negative detail amounts cancel out. The decision is written
 * back as AllocationsOnly, which the other allocation validators branch on.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    public class LedgerAllocationAmountBalanceValidator<T> : DTOWarningValidator<T>
        where T : TraderAllocationDTO
    {
        public LedgerAllocationAmountBalanceValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        /// <summary>
        /// The result stays true only when the bank code is empty, the cash amount is null or zero
        /// and Reference is empty. Any one of these being present marks a cash item. The error list
        /// gathers the missing-field codes alongside.
        /// </summary>
        private (bool result, List<string> errorList) CheckCashItemRequiredData(TraderAllocationDTO objectToValidate)
        {
            var res = (result: true, errorList: new List<string>());

            if (string.IsNullOrEmpty(objectToValidate.BankDTO.BankCode))
            {
                res.errorList.Add("BankCodeRequired");
            }
            else
            {
                res.result = false;
            }

            if (string.IsNullOrEmpty(objectToValidate.Account))
            {
                res.errorList.Add("AccountCodeRequired");
            }

            if (objectToValidate.CashAmount == null || objectToValidate.CashAmount.Value == 0)
            {
                res.errorList.Add("CashAmountRequired");
            }
            else
            {
                res.result = false;
            }

            if (!string.IsNullOrEmpty(objectToValidate.Reference))
            {
                res.result = false;
            }

            return res;
        }

        protected override bool InternalValidate(T objectToValidate)
        {
            var checkCashItemResult = CheckCashItemRequiredData(objectToValidate);

            var allocationOnly = checkCashItemResult.result;

            objectToValidate.AllocationsOnly = allocationOnly;

            if (objectToValidate.AllocationsOnly)
            {
                decimal debitTotal = 0;
                decimal creditTotal = 0;

                foreach (AllocationDetailDTO item in objectToValidate.AllocationDetails)
                {
                    // A null amount fails the >= 0 test and goes to the else branch, where
                    // GetValueOrDefault adds 0.
                    if (item?.AllocateAmount >= 0)
                    {
                        creditTotal += (decimal)item.AllocateAmount;
                    }
                    else
                    {
                        // Negative amounts are subtracted, so debitTotal holds their size. For
                        // example, details 100, -60 and -40 give credit 100 and debit 100, which
                        // balances.
                        debitTotal -= item.AllocateAmount.GetValueOrDefault();
                    }
                }

                if (creditTotal != debitTotal)
                {
                    // Message parameters are the debit total first, then the credit total.
                    AddMessage("AllocationAmountDoNotBalance", new[] { debitTotal.ToString(), creditTotal.ToString() });
                    return false;
                }
            }


            return true;
        }
    }
}
