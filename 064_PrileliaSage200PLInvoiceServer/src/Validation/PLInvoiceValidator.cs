/*
 * Validates purchase invoices and credit notes by supplying the purchase-specific hooks of the
 * shared trading-instrument validator. These hooks create the right instrument for the document
 * type, resolve the supplier as trader, and check the settled-immediately and VAT-adjustment
 * flags. Supplier lookups go through the injected SDAO, and a failing check adds a message and
 * returns false.
 */
using System;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using LedgerDTO = Prilelia.Sage200.Finance.Server.Types.LedgerDTO;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;

namespace Prilelia.Sage200.PLInvoice.Server.Validation
{
    public class PLInvoiceValidator : TradingInstrumentValidator<PLInvoiceDTO>
    {
        private readonly PLInvoiceSDAO _plinvoiceDAO;

        public PLInvoiceValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            PLInvoiceSDAO plinvoiceDAO)
            : base(validatorServiceAggregate, DTO.Base.ModuleTypeEnum.Purchasing)
        {
            _plinvoiceDAO = plinvoiceDAO ?? throw new ArgumentNullException(nameof(plinvoiceDAO));
        }

        protected override bool SetTrader(
            LedgerDTO ledger,
            Sage.Accounting.TradeLedger.TradingNotificationInstrument tradingNotificationInstrument)
        {
            // A missing supplier adds InvalidAccountReference against the AccountReference
            // property and leaves the instrument's trader unset.
            Supplier supplier = _plinvoiceDAO.GetSupplier(
                ledger.AccountReference);

            if (supplier == null)
            {
                AddMessage(
                    "InvalidAccountReference",
                    ledger.AccountReference,
                    (PLInvoiceDTO x) => x.AccountReference);

                return false;
            }

            tradingNotificationInstrument.Trader = supplier;
            return true;
        }

        protected override bool ValidateExtraDetails(LedgerDTO objectToValidate, TradingNotificationInstrument instrument)
        {
            // A DTO of another type skips these checks. In that case the VAT adjustment flag is
            // not copied either.
            var plInvoiceDTO = objectToValidate as PLInvoiceDTO;
            if (plInvoiceDTO == null)
            {
                return true;
            }

            if (!ValidateSage2015Value(plInvoiceDTO, instrument))
            {
                return false;
            }

            return true;
        }

        private bool ValidateSage2015Value(PLInvoiceDTO plInvoiceDTO, TradingNotificationInstrument instrument)
        {
            // validate cannot have both IsSettledImmediately and IsVatAdjustmentDocumentExpected
            if (plInvoiceDTO.IsSettledImmediately.HasValue)
            {
                if (plInvoiceDTO.IsVATAdjustmentDocumentExpected.HasValue)
                {
                    // Only true/true is rejected. With IsSettledImmediately true, the equality
                    // test just checks whether VAT adjustment is also true, so false/true,
                    // true/false and false/false all pass.
                    if (plInvoiceDTO.IsSettledImmediately.Value)
                    {
                        if (plInvoiceDTO.IsSettledImmediately.Value == plInvoiceDTO.IsVATAdjustmentDocumentExpected.Value)
                        {
                            AddMessage("UseOneOfSettledOrVATAdjustment",
                                default(Expression<Func<PLInvoiceDTO, object>>));
                            return false;
                        }
                    }
                }
            }

            // The VAT flag is copied only when it is set, so a null keeps the instrument's
            // existing value.
            if (plInvoiceDTO.IsVATAdjustmentDocumentExpected.HasValue)
            {
                instrument.IsVATAdjustmentDocumentExpected = plInvoiceDTO.IsVATAdjustmentDocumentExpected.Value;
            }
            return true;
        }

        /// <summary>
        /// Every document type other than CreditNote produces an invoice instrument.
        /// </summary>
        protected override TradingNotificationInstrument CreateInstrument(InvoiceDocumentTypeEnum documentType)
        {
            if (documentType == InvoiceDocumentTypeEnum.CreditNote)
            {
                // Only CreditNote reaches this branch; every other value, including any added to
                // the enum later, falls through to an invoice.
                return PurchaseCreditNoteInstrumentFactory.Factory.CreateNew();
            }
            else
            {
                return PurchaseInvoiceInstrumentFactory.Factory.CreateNew();
            }
        }
    }
}
