/*
 * Writes the gross amount onto the line's nominal item, which must already be in the line's
 * SageObject. Project lines are left alone in both branches. For a base-currency bank a value is
 * written only when GrossAmount is given, and then GoodsAmount plus TaxAmount takes precedence
 * over GrossAmount. For other banks GoodsAmount alone wins, then GrossAmount, then zero. The
 * method always returns true.
 */
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.CashBook;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class DetailGrossAmountValidator:DTOValidatorBase<CBReceiptDetailDTO>
    {
        protected override bool InternalValidate(CBReceiptDetailDTO objectToValidate)
		{

            // The currency is read from the header's bank instrument, so the header's SageObject
            // must be a BankSettlementJournalInstrument.
            if (((BankSettlementJournalInstrument)objectToValidate.CBCommonDTO.SageObject).BankCurrency.ThisIsBaseCurrency)
            {
                // Project lines won't realy need this calcualtion as there are project rewrite segments, which will overwrite the following amounts anyway.
                if (objectToValidate.GrossAmount != null && !objectToValidate.IsProjectLine)
                {
                    var instrument = (NominalSettlementJournalInstrumentItem) objectToValidate.SageObject;

                    // For example, gross 120, goods 100 and tax 20 write 120, and goods 100 with
                    // no tax writes 100.
                    if (objectToValidate.GoodsAmount.HasValue)
                    {
                        instrument.GrossAmount = objectToValidate.GoodsAmount.Value + (objectToValidate.TaxAmount ?? 0);
                    }
                    else
                    {
                        instrument.GrossAmount = objectToValidate.GrossAmount.Value;
                    }
                }
            }
            else
            {
                var instrument = (NominalSettlementJournalInstrumentItem)objectToValidate.SageObject;

                if (!objectToValidate.IsProjectLine)
                {
                    // Tax is not added here, so goods 100 with tax 20 writes 100, and a line with
                    // neither amount writes 0.
                    if (objectToValidate.GoodsAmount.HasValue)
                    {
                        instrument.GrossAmount = objectToValidate.GoodsAmount.Value;
                    }
                    else
                    {
                        instrument.GrossAmount = (objectToValidate.GrossAmount.HasValue) ? objectToValidate.GrossAmount.Value : 0;
                    }
                }
            }

            return true;
		}
    }
}
