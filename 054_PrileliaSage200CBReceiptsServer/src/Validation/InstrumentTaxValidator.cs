/*
 * Checks the tax details on a receipt DTO, then applies the tax code, exchange rate and goods and
 * tax values to the instrument already stored in SageObject. A non-vatable DTO may carry no tax
 * details at all, and a base-currency instrument needs no further work. Only vatable,
 * non-base-currency receipts have their tax code resolved through the injected lookup and their
 * amounts written to the instrument.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.CashBook;
using Sage.Accounting.TaxModule;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class InstrumentTaxValidator : DTOValidatorBase<CBCommonDTO>
    {
        private readonly ITaxCodesAndTypesSDAO _taxAndTypeCodesSDAO;

        public InstrumentTaxValidator(ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO)
        {
            this._taxAndTypeCodesSDAO = taxAndTypeCodesSDAO ?? throw new ArgumentNullException(nameof(taxAndTypeCodesSDAO));
        }
        
        protected override bool InternalValidate(CBCommonDTO objectToValidate)
        {
            // IsNonVatable is read with .Value, so it must already be set; the instrument base
            // validator defaults it to false.
            if (objectToValidate.IsNonVatable.Value)
            {
                // Because && binds tighter than ||, the error fires when both a short code and a
                // tax code name are present, or when any non-zero tax amount is present.
                if (objectToValidate.TaxCodeShort != null && 
                    !string.IsNullOrWhiteSpace(objectToValidate.TaxCode) ||
                    objectToValidate.TaxAmount != null && objectToValidate.TaxAmount.Value != 0)
                {
                    this.AddMessage("CannotUseTaxDetailsInNonVatable");
                    return false;
                }

                return true;
            }

            var receipt = (BankSettlementJournalInstrument)objectToValidate.SageObject;
            if (receipt.IsBankCurrencyTheBaseCurrency)
            {
                return true;
            }

            if (!string.IsNullOrWhiteSpace(objectToValidate.TaxCode) || objectToValidate.TaxCodeShort != null)
            {
                try
                {
                    var code = _taxAndTypeCodesSDAO.GetTaxCode(objectToValidate);

                    if (code == null)
                    {
                        // Only the tax code name is quoted here, even when the lookup was by short
                        // code.
                        AddMessage("InvalidTaxCode", objectToValidate.TaxCode);
                        return false;
                    }

                    receipt.TaxCode = code;
                }
                catch (Prilelia.Sage200.Finance.Server.TaxCodeMismatchException)
                {
                    // A TaxCodeMismatchException from the lookup is reported with both the short
                    // code and the name as message parameters.
                    this.MessageParameters = new List<string>(new string[] { objectToValidate.TaxCodeShort.ToString(), objectToValidate.TaxCode }).ToList();
                    this.AddMessage("MissMatchDetailTaxNameAndCode");
                    return false;
                }
            }

            if (objectToValidate.ExchangeRate.HasValue)
            {
                // The supplied rate is applied only when the bank and cheque currency symbols
                // differ, with null treated as an empty string.
                if ((receipt.BankCurrency.SymbolName ?? "") != (receipt.ChequeCurrency.SymbolName ?? ""))
                {
                    receipt.ChequeToAccountCurrencyRate.ExchangeRate = objectToValidate.ExchangeRate.Value;
                }
            }

            SetTaxAmountForNonStandard(receipt, objectToValidate);

            return true;
        }

        private void SetTaxAmountForNonStandard(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            // Unlike the base validator's version of this step, a zero goods amount is written
            // here too.
            if (copyFrom.GoodsAmount != null)
            {
                receipt.ChequeGoodsValue = copyFrom.GoodsAmount.Value;
            }

            if (copyFrom.TaxAmount != null)
            {
                // Only a positive tax amount is copied, so zero or negative tax leaves the
                // instrument's tax value as it was.
                if (copyFrom.TaxAmount.Value > 0)
                {
                    receipt.ChequeTaxValue = copyFrom.TaxAmount.Value;
                }
            }
        }
    }
}
