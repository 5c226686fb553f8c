/*
 * Reconciles the DTO's cheque, goods and tax amounts against the nominal totals of the instrument
 * stored in SageObject, and fills in values the caller left out. The instrument is checked one way
 * when its bank currency is the base currency and another way when it is not. A zero amount counts
 * as not given for the comparisons, but only null triggers the back-filling.
 */
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class CBReceiptFinalValidator : DTOValidatorBase<CBCommonDTO>
    {
       protected override bool InternalValidate(CBCommonDTO cbDTO)
        {
            // This cast assumes SageObject already holds the instrument built by the instrument
            // validator.
            var cb = (Sage.Accounting.CashBook.BankSettlementJournalInstrument)cbDTO.SageObject;
            if (cb.IsBankCurrencyTheBaseCurrency)
            {
                //nominal standard
                if (HasValue(cbDTO.ChequeAmount))
                {
                    // Base currency: a given cheque amount must equal the nominal lines total
                    // exactly, for example 100.00 against 100.00.
                    if (cb.NominalItemsTotal != cbDTO.ChequeAmount)
                    {
                        this.AddMessage("NominalTotalDoesNotMatch", new[] { cb.NominalItemsTotal.ToString(), cbDTO.ChequeAmount.Value.ToString() });
                        return false;
                    }
                }

                // Only null triggers this fill, so a cheque amount of 0 neither compares against
                // the total nor sets ChequeValue.
                if (cbDTO.ChequeAmount == null)
                {
                    cb.ChequeValue = cb.NominalItemsTotal;
                }
            }

            if (!cb.IsBankCurrencyTheBaseCurrency)
            {
                if (HasValue(cbDTO.ChequeAmount))
                {
                    if (!cbDTO.IsNonVatable.GetValueOrDefault())
                    {
                        // For vatable receipts the cheque amount must be goods plus tax, with
                        // missing parts counted as 0. For example, cheque 120 with goods 100 and
                        // tax 20 passes, while goods 100 and tax 15 fails.
                        if (cbDTO.ChequeAmount.Value != (cbDTO.GoodsAmount.GetValueOrDefault() + cbDTO.TaxAmount.GetValueOrDefault()))
                        {
                            this.AddMessage("ChequeAmountDoesNotMatchGoodsTaxAmounts", new[] { (cbDTO.GoodsAmount.GetValueOrDefault() + cbDTO.TaxAmount.GetValueOrDefault()).ToString(), cbDTO.ChequeAmount.Value.ToString() });
                            return false;
                        }
                    }
                }

                if (HasValue(cbDTO.GoodsAmount))
                {
                    //nominal non standard
                    if (cbDTO.GoodsAmount != cb.NominalItemsTotal)
                    {
                        this.AddMessage("NominalLinesDoesNotMatchGoodsValue", new[] { cbDTO.GoodsAmount.Value.ToString(), (cb.NominalItemsTotal + cb.ChequeTaxValue).ToString() });
                        return false;
                    }

                    //cb standard
                    if (cb.ChequeGoodsValue != cbDTO.GoodsAmount)
                    {
                        this.AddMessage("GoodsValueDoesNotMatch", new[] { cbDTO.GoodsAmount.Value.ToString(), cb.ChequeGoodsValue.ToString() });
                        return false;
                    }
                }

                //cbDTO has no goods and only cheque amount
                //so take the goods and tax value
                if (!HasValue(cbDTO.GoodsAmount) && HasValue(cbDTO.ChequeAmount))
                {
                    // When only a cheque amount was given, the DTO receives the goods and tax
                    // split that the instrument worked out from it.
                    cbDTO.GoodsAmount = cb.ChequeGoodsValue;
                    cbDTO.TaxAmount = cb.ChequeTaxValue;
                }

                if (cbDTO.ChequeAmount == null)
                {
                    // With no cheque amount at all, the instrument's cheque value is taken from
                    // its bank cheque value.
                    cb.ChequeValue = cb.BankChequeValue;
                }
                return true;
            }
            return true;
        }

        private bool HasValue(decimal? value)
        {
            return value != null && value.Value != decimal.Zero;
        }
    }
}
