using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    /// <summary>
    /// Finds the tax code of a line of a receipt or payment with tax, by its name or its number,
    /// and sets it on the line's nominal item; the line gets the code's name, number and rate.
    /// Lines of entries without tax, project lines (their analysis takes its own code) and lines
    /// without a code pass unchanged.
    /// </summary>
    public class DetailTaxValidator : DTOValidatorBase<CBReceiptDetailDTO>
    {
        private readonly ITaxCodesAndTypesSDAO _taxAndTypeCodesSDAO;

        public DetailTaxValidator(ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO)
        {
            _taxAndTypeCodesSDAO = taxAndTypeCodesSDAO ?? throw new ArgumentNullException(nameof(taxAndTypeCodesSDAO));
        }

        protected override bool InternalValidate(CBReceiptDetailDTO objectToValidate)
        {
            if (objectToValidate.CBCommonDTO.IsNonVatable == true || objectToValidate.IsProjectLine)
                return true;

            if (string.IsNullOrWhiteSpace(objectToValidate.TaxCode) && objectToValidate.TaxCodeShort == null)
                return true;

            Sage.Accounting.TaxModule.TaxCode taxCode;
            try
            {
                taxCode = _taxAndTypeCodesSDAO.GetTaxCode(objectToValidate);
            }
            catch (TaxCodeMismatchException)
            {
                MessageParameters = new List<string> { objectToValidate.TaxCodeShort.ToString(), objectToValidate.TaxCode };
                AddMessage("MissMatchDetailTaxNameAndCode");
                return false;
            }

            if (taxCode == null)
            {
                AddMessage("InvalidTaxCode", objectToValidate.TaxCode ?? objectToValidate.TaxCodeShort.ToString());
                return false;
            }

            ((NominalSettlementJournalInstrumentItem)objectToValidate.SageObject).TaxCode = taxCode;
            objectToValidate.TaxCode = taxCode.Name;
            objectToValidate.TaxCodeShort = taxCode.Code;
            objectToValidate.TaxRate = taxCode.Rate.ToString();
            return true;
        }
    }
}
