/*
 * Warns before saving a ledger invoice whose reference or second reference already exists. It
 * checks both the stored transactions, through the invoice lookup, and the other invoices in the
 * same parent sheet. Missing references are hard errors that stop validation at once. A duplicate
 * raises a warning whose chosen option decides the result. OnWarningIgnored then marks the DTO as
 * ignored or not, according to the option chosen.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger
{
    public class DuplicateInvoiceValidator<TLedgerDTO> : Sage200.Server.Validation.DTOWarningValidator<TLedgerDTO>
        where TLedgerDTO : LedgerDTO
    {
        private ILedgerInvoiceSDAO _ledgerInvoiceSDAO;

        public DuplicateInvoiceValidator(IValidatorServiceAggregate validatorServiceAggregate, ILedgerInvoiceSDAO ledgerInvoiceSDAO) : base(validatorServiceAggregate)
        {
            if (ledgerInvoiceSDAO == null)
            {
                throw new ArgumentNullException("ledgerInvoiceSDAO");
            }

            _ledgerInvoiceSDAO = ledgerInvoiceSDAO;
        }

        protected override bool InternalValidate(TLedgerDTO ledgerDTO)
        {
            // Each warning only clears this flag, so later checks still run and every warning gets
            // raised in one pass.
            var continueValidation = true;
            // A missing date is set on the DTO to today at midnight, because every check below
            // reads InvoiceDate.Value.
            if (!ledgerDTO.InvoiceDate.HasValue)
            {
                var now = DateTimeProvider.Now;
                ledgerDTO.InvoiceDate = new DateTime(now.Year, now.Month, now.Day);
            }
            // These option Ids must match the cases in OnWarningIgnored, since that method acts on
            // the chosen Id.
            var options = new List<WarningOption>
            {
                new WarningOption("Continue", "Continue to save this Invoice"),
                new WarningOption("Ignore", "Continue but ignore this invoice")
            };
            var invoiceDateString = ledgerDTO.InvoiceDate.Value.ToString(CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern);
            // Reference checks run when asked for, and also for a header-only DTO with no
            // children. That case needs an existing transaction below.
            if (ledgerDTO.CheckReferenceInExistingTransactions || ledgerDTO.Children.Count == 0)
            {
                if (string.IsNullOrWhiteSpace(ledgerDTO.Reference))
                {
                    AddMessage("MissingReference", x => x.Reference);
                    return false;
                }
                // The stored transaction is looked up by the trader's database key, the reference,
                // the invoice date and the document type. SageObject must be a
                // TradingNotificationInstrument, or the cast throws.
                var transactionExists = _ledgerInvoiceSDAO.IsTransactionExists(((Sage.Accounting.TradeLedger.TradingNotificationInstrument)ledgerDTO.SageObject).Trader.PrimaryKey.GetDbKey(),
                    ledgerDTO.Reference,
                    ledgerDTO.InvoiceDate.Value.Date,
                    ledgerDTO.DocumentTypeAsEnum);

                // An existing transaction raises a warning only when the check is asked for.
                // Otherwise the lookup result is used just for the header-only rule.
                if (ledgerDTO.CheckReferenceInExistingTransactions && transactionExists)
                {
                    if (!IgnoreWarning(
                        ledgerDTO,
                        $"TransactionExists",
                        new[] { ledgerDTO.AccountReference, ledgerDTO.Reference, ledgerDTO.DocumentType, invoiceDateString },
                        options))
                    {
                        continueValidation = false;
                    }
                }

                // The parent's children include this DTO itself, so a count of 1 means no
                // duplicate. Two sheet rows with the same type, account, reference and day give 2,
                // which triggers the warning.
                var numberOfLinesWithSameReference = ledgerDTO.LedgerBaseDTO.Children.Cast<LedgerDTO>().Count(x =>
                {
                    return x.DocumentType == ledgerDTO.DocumentType
                           && x.AccountReference == ledgerDTO.AccountReference
                           && x.Reference == ledgerDTO.Reference
                           && x.InvoiceDate?.Date == ledgerDTO.InvoiceDate.Value.Date;
                });
                if (ledgerDTO.CheckReferenceInExistingTransactions && numberOfLinesWithSameReference > 1
                    && !IgnoreWarning(ledgerDTO, $"DuplicateReferenceExistsInSheet",
                        new[] { ledgerDTO.AccountReference, ledgerDTO.Reference, ledgerDTO.DocumentType, invoiceDateString },
                        options))
                {
                    continueValidation = false;
                }

                // A header-only DTO may only update a transaction that already exists. Creating a
                // new one from it is refused outright.
                if (ledgerDTO.Children.Count == 0 && !transactionExists)
                {
                    AddMessage("CanOnlyUpdateHeaderOnly", (string)null);
                    return false;
                }
            }

            if (ledgerDTO.CheckSecondReferenceInExistingTransactions)
            {
                if (string.IsNullOrWhiteSpace(ledgerDTO.SecondReference))
                {
                    AddMessage("MissingSecondReference", x => x.SecondReference);
                    return false;
                }

                if (!string.IsNullOrWhiteSpace(ledgerDTO.SecondReference))
                {
                    if (_ledgerInvoiceSDAO.IsSecondTransactionExists(((Sage.Accounting.TradeLedger.TradingNotificationInstrument)ledgerDTO.SageObject).Trader.PrimaryKey.GetDbKey(), ledgerDTO.SecondReference,
                        ledgerDTO.InvoiceDate.Value.Date, ledgerDTO.DocumentTypeAsEnum))
                    {
                        // The property selector ties this warning to the SecondReference field
                        // rather than to the DTO as a whole.
                        if (!IgnoreWarning(ledgerDTO, $"SecondReferenceExists",
                            new[] { ledgerDTO.AccountReference, ledgerDTO.Reference, ledgerDTO.DocumentType, invoiceDateString }, options, 0, null, x => x.SecondReference))
                        {
                            continueValidation = false;
                        }
                    }
                }

                // This counts sibling rows in the same way as above, but it matches on
                // SecondReference instead of Reference.
                var numberOfLinesWithSecondReference = ledgerDTO.LedgerBaseDTO.Children.Cast<LedgerDTO>().Count(x =>
                {
                    return x.DocumentType == ledgerDTO.DocumentType
                           && x.AccountReference == ledgerDTO.AccountReference
                           && x.SecondReference == ledgerDTO.SecondReference
                           && x.InvoiceDate?.Date == ledgerDTO.InvoiceDate.Value.Date;
                });
                // This check needs no flag of its own, because the whole block already runs only
                // when CheckSecondReferenceInExistingTransactions is set.
                if (numberOfLinesWithSecondReference > 1 && 
                    !IgnoreWarning(ledgerDTO, $"DuplicateSecondReferenceExistsInSheet",
                        new[] { ledgerDTO.AccountReference, ledgerDTO.Reference, ledgerDTO.DocumentType, invoiceDateString }, 
                        options))
                {
                    continueValidation = false;
                }
            }

            return continueValidation;
        }

        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning, TLedgerDTO objectToValidate)
        {
            // A null Id becomes an empty string. It matches neither case, so IsIgnored keeps its
            // current value.
            switch (optionChosen.Id ?? "")
            {
                case "Continue":
                    objectToValidate.IsIgnored = false;
                    break;
                case "Ignore":
                    objectToValidate.IsIgnored = true;
                    break;
            }
        }
    }
}
