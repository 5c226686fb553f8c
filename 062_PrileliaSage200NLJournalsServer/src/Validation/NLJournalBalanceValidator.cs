/*
 * Checks that a journal's financial detail rows balance by totalling debits and credits and
 * rounding the difference to two decimal places. If they differ, BalanceJournal is set and a
 * RoundingTolerance at least as large as the difference is given, an extra row on
 * RoundingSuspenseAccount closes the gap. Otherwise a message is added and validation fails. The
 * detail list can therefore be changed by validation.
 */
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalBalanceValidator : DTOValidatorBase<NLJournalDTO>
    {
        protected override bool InternalValidate(
            NLJournalDTO objectToValidate)
        {
            // HOLD journals skip the check unless BalanceJournal is true; a null BalanceJournal
            // counts as false here.
            if ((objectToValidate.JournalType ?? "") == ("HOLD" ?? ""))
            {
                if (!objectToValidate.BalanceJournal.GetValueOrDefault())
                {
                    return true;
                }
            }

            decimal totalCreditAmount = default(decimal);
            decimal totalDebitAmount = default(decimal);
            if (objectToValidate.JournalDetailDTOList != null)
            {
                // Non-financial rows are left out and null amounts add nothing; with no list, both
                // totals stay zero and the journal passes.
                foreach (var nlRow in objectToValidate.JournalDetailDTOList.Where(x => !x.IsNonFinancial))
                {
                    if (nlRow.CreditAmount.HasValue)
                    {
                        totalCreditAmount = totalCreditAmount + nlRow.CreditAmount.Value;
                    }

                    if (nlRow.DebitAmount.HasValue)
                    {
                        totalDebitAmount = totalDebitAmount + nlRow.DebitAmount.Value;
                    }
                }
            }

            // Rounding hides tiny remainders: debits 100.004 against credits 100.00 give 0.004,
            // which rounds to 0.00 and passes.
            var difference = decimal.Round(totalDebitAmount - totalCreditAmount, 2);
            if (difference != decimal.Zero)
            {
                if (objectToValidate.BalanceJournal.HasValue)
                {
                    if (objectToValidate.BalanceJournal.Value)
                    {
                        if (objectToValidate.RoundingTolerance.HasValue)
                        {
                            // A difference equal to the tolerance still passes; tolerance 0.05
                            // with difference -0.03 leads to a rounding row.
                            if (objectToValidate.RoundingTolerance.Value < System.Math.Abs(difference))
                            {
                                AddMessage(
                                    "NLJournalBalanceValidator.ToleranceIsLessThanDifference",
                                    new[] { objectToValidate.RoundingTolerance.Value.ToString(),
                                    difference.ToString() });
                                return false;
                            }
                            else
                            {
                                // The row offsets the difference: debits 100.03 and credits 100.00
                                // give +0.03, posted as a 0.03 credit; a negative difference
                                // becomes a debit instead.
                                var roundingExpense =
                                    new NLJournalDetailDTO
                                    {
                                        CreditAmount = difference > 0
                                            ? new decimal?(System.Math.Abs(difference))
                                            : default(decimal?),
                                        DebitAmount = difference < 0
                                            ? new decimal?(System.Math.Abs(difference))
                                            : default(decimal?),
                                        NominalAccountDTO = objectToValidate.RoundingSuspenseAccount
                                    };
                                objectToValidate.JournalDetailDTOList.Add(roundingExpense);
                            }
                            return true;
                        }
                    }
                }
                // Reached when BalanceJournal is null or false, or when no tolerance is set.
                AddMessage(
                    "JournalDoesNotBalance",
                    new[] { objectToValidate.Narrative,
                    totalCreditAmount.ToString(), 
                    totalDebitAmount.ToString() });
                return false;
            }

            return true;
        }

    }
}
