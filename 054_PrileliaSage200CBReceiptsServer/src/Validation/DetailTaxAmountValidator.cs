using System;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.CashBook;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    /// <summary>
    /// Works out the tax of a line of a base currency receipt or payment at the rate of its tax
    /// code, unless the line gives it: on the goods amount when one is given (the gross is then
    /// goods plus tax), else within the gross amount. The line's nominal item holds the gross and
    /// the tax, and the line gets its goods, tax and gross amounts. Outside base currency the
    /// entry itself carries the tax, and project lines are analysed by their project.
    /// </summary>
    public class DetailTaxAmountValidator : DTOValidatorBase<CBReceiptDetailDTO>
    {
        protected override bool InternalValidate(CBReceiptDetailDTO objectToValidate)
        {
            var instrument = (BankSettlementJournalInstrument)objectToValidate.CBCommonDTO.SageObject;
            if (objectToValidate.IsProjectLine || !instrument.IsBankCurrencyTheBaseCurrency)
                return true;

            var item = (NominalSettlementJournalInstrumentItem)objectToValidate.SageObject;
            var rate = item.TaxCode?.Rate ?? 0;
            if (objectToValidate.GoodsAmount.HasValue)
            {
                var goods = objectToValidate.GoodsAmount.Value;
                item.TaxAmount = objectToValidate.TaxAmount ?? Math.Round(goods * rate / 100m, 2);
                item.GrossAmount = goods + item.TaxAmount;
            }
            else
            {
                item.TaxAmount = objectToValidate.TaxAmount ?? Math.Round(item.GrossAmount * rate / (100m + rate), 2);
                objectToValidate.GoodsAmount = item.GrossAmount - item.TaxAmount;
            }

            objectToValidate.TaxAmount = item.TaxAmount;
            objectToValidate.GrossAmount = item.GrossAmount;
            return true;
        }
    }
}
