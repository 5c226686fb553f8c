/*
 * Builds a Sage trading notification instrument for an invoice or credit note from a ledger DTO,
 * validating as it fills it, and leaves the populated instrument on the DTO's SageObject.
 * InternalValidate defaults and checks the document type, checks module access, then has the
 * subclass create the instrument and attach the trader. After that it fills header details
 * (PopulateInvoiceDetails) and amounts, discounts, tax and currency (PopulateTransactionDetails).
 * A credit-limit exception raised while filling amounts becomes a CreditLimitExceeded warning.
 * When the warning is ignored, the amounts are filled again with that exception suppressed, and
 * OnWarningIgnored records the choice on the DTO so a later pass suppresses it up front.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Ledger;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using Sage.Common.Helper;
using Sage.Accounting.SystemManager;
using System.Linq.Expressions;

namespace Prilelia.Sage200.Finance.Server.Validation
{
	public abstract class TradingInstrumentValidator<TLedgerDTO> : TransactionDatesValidator<TLedgerDTO> where TLedgerDTO : LedgerDTO
    {
        /// <summary>
        /// Implementations attach the account's trader to the instrument. A false return ends
        /// InternalValidate with false before any details are populated, and the steps after it
        /// read the trader's TradingAccount.
        /// </summary>
        protected abstract bool SetTrader(LedgerDTO objectToValidate, TradingNotificationInstrument tradingNotificationInstrument);

        /// <summary>
        /// Called once per validation with the parsed document type; the instrument it returns is
        /// filled in and stored on the DTO.
        /// </summary>
        protected abstract TradingNotificationInstrument CreateInstrument(InvoiceDocumentTypeEnum documentType);

        public override bool IsCritical { get { return true; } }

        /// <summary>
        /// Runs last, after the instrument has been stored on the DTO. A false return marks the
        /// result invalid but does not skip anything, because nothing follows it.
        /// </summary>
        protected virtual bool ValidateExtraDetails(LedgerDTO objectToValidate, TradingNotificationInstrument instrument)
        {
            return true;
        }

        /// <summary>
        /// ModuleType decides which ledger ValidateTransactionDates classifies the transaction date
        /// against.
        /// </summary>
        protected TradingInstrumentValidator(IValidatorServiceAggregate validatorServiceAggregate, ModuleTypeEnum moduleType) : base(validatorServiceAggregate)
        {
            ModuleType = moduleType;
        }

        protected override bool InternalValidate(TLedgerDTO objectToValidate)
        {
            bool passes = true;

            // A missing document type is written back onto the DTO as Invoice, so the checks below
            // always see a name.
            if (String.IsNullOrEmpty(objectToValidate.DocumentType))
            {
                objectToValidate.DocumentType = InvoiceDocumentTypeEnum.Invoice.ToString();
            }

            // A missing account reference stops validation straight away, before any access checks
            // or instrument creation.
            if (String.IsNullOrEmpty(objectToValidate.AccountReference))
            {
                AddMessage("AccountReferenceRequired", x => x.AccountReference);
                return false;
            }

            // The string must match a member name of ValidInvoiceEntryDocumentTypesEnum exactly,
            // including case, so "invoice" fails. It is then parsed into InvoiceDocumentTypeEnum,
            // and Enum.Parse throws if that name is absent there.
            if (!Enum.IsDefined(typeof(ValidInvoiceEntryDocumentTypesEnum), objectToValidate.DocumentType))
            {
                AddMessage("InvalidDocumentType", objectToValidate.DocumentType, x => x.DocumentType);
                return false;
            }

            // Ensure Enum Set for Document Type
            objectToValidate.DocumentTypeAsEnum = (InvoiceDocumentTypeEnum)Enum.Parse(typeof(InvoiceDocumentTypeEnum), objectToValidate.DocumentType);

            // ModuleAccessCheck must implement ILedgerModuleAccessCheck; any other type throws
            // instead of producing a validation message.
            var accessCheck = ModuleAccessCheck as ILedgerModuleAccessCheck;
            if (accessCheck == null)
            {
                throw new Exception("Invalid type of ModuleAccessCheck - has to implement ILedgerModuleAccessCheck");
            }

            // Access failures throw Sage200AccessException rather than adding messages. Credit
            // notes are checked with CanCreateCreditNotes and invoices with CanAdd; any other
            // document type passes neither check.
            if ((objectToValidate.DocumentTypeAsEnum == InvoiceDocumentTypeEnum.CreditNote) && !accessCheck.CanCreateCreditNotes())
            {
                throw new Sage200AccessException("You cannot create a credit note as you do not have access to the Enter Credit Note feature in Sage.  Please contact your Sage administrator.");
            }

            if ((objectToValidate.DocumentTypeAsEnum == InvoiceDocumentTypeEnum.Invoice) && !ModuleAccessCheck.CanAdd())
            {
                throw new Sage200AccessException("You cannot create an invoice as you do not have access to the Enter Invoice feature in Sage.  Please contact your Sage administrator.");
            }

            var tradingNotificationInstrument = CreateInstrument(objectToValidate.DocumentTypeAsEnum);

            if (!SetTrader(objectToValidate, tradingNotificationInstrument))
            {
                return false;
            }

            // Only when SageVersion is above 19: if the trading account's SYSAccountStatusDbKey
            // field converts to 1, the account reference is reported under HiddenAccount and
            // validation stops.
            if (SageVersionProvider.SageVersion > 19 && Convert.ToInt32(tradingNotificationInstrument.Trader.TradingAccount.Fields["SYSAccountStatusDbKey"].Value) == 1)
            {
                this.AddMessage("HiddenAccount", objectToValidate.AccountReference);
                return false;
            }

            // A confirmed override from an earlier ignored warning only ever switches suppression
            // on. A false or null flag leaves the instrument's default in place.
            if (objectToValidate.ExceedLimitConfirmation.OverrideValueExist.HasValue)
            {
                if (objectToValidate.ExceedLimitConfirmation.OverrideValueExist.Value)
                {
                    tradingNotificationInstrument.SuppressExceedsCreditLimitException = true;
                }
            }

            // A header failure does not stop the run, so the amount checks still execute and add
            // their own messages.
            if (!PopulateInvoiceDetails(objectToValidate, tradingNotificationInstrument))
            {
                passes = false;
            }

            try
            {
                if (!PopulateTransactionDetails(objectToValidate, tradingNotificationInstrument))
                {
                    passes = false;
                }
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException ex)
            {
                // These two exception types go through the CreditLimitExceeded warning with a
                // single Continue option. Refusing the warning ends validation with false.
                if (ex is Ex10003Exception || ex is Ex10484Exception)
                {
                    var warningOptions = new List<WarningOption>() { new WarningOption("Continue", "Continue") };
                    if (!IgnoreWarning(objectToValidate, "CreditLimitExceeded", new string[] { objectToValidate.AccountReference.ToString() }, warningOptions))
                    {
                        return false;
                    }
                    else
                    {
                        // The retry clears CalculationFlag and suppresses the credit-limit
                        // exception. An exception thrown by this second call is not caught here
                        // and leaves the method.
                        tradingNotificationInstrument.CalculationFlag = false;
                        tradingNotificationInstrument.SuppressExceedsCreditLimitException = true;

                        if (!PopulateTransactionDetails(objectToValidate, tradingNotificationInstrument))
                        {
                            passes = false;
                        }
                    }
                }
                else
                {
                    // Any other SageAccountingException becomes a Generic message carrying its
                    // text. Exceptions of other types are not caught.
                    this.AddMessage("Generic", new string[] { ex.Message });
                    return false;
                }
            }

            // Clear bottom grid as the validation has populated the analysis at Instrument level.
            // This will result in 2 entries.
            tradingNotificationInstrument.NominalAnalysisItems.Clear();

            //need to pass the populated instrument to create and update methods of validator.
            objectToValidate.SageObject = tradingNotificationInstrument;

            if (!ValidateExtraDetails(objectToValidate, tradingNotificationInstrument))
            {
                passes = false;
            }

            // Header, amount and extra-detail failures all collect into passes, so every message
            // from those steps is added before the combined result is returned.
            return passes;
        }

        /// <summary>
        /// A DTO that is settled immediately and carries a nonzero tax discount is rejected without
        /// copying anything. For example, true with 5.00 is rejected, while true with 0 is allowed.
        /// Otherwise each supplied value is copied, and a null leaves the instrument's value alone.
        /// </summary>
        protected bool PopulateSettleAndTaxDiscount(LedgerDTO dto, TradingNotificationInstrument instrument)
        {
            if (dto.IsSettledImmediately.HasValue && dto.IsSettledImmediately.Value)
            {
                if (dto.TaxDiscountAmount.HasValue && dto.TaxDiscountAmount.Value != decimal.Zero)
                {
                    // The null expression is cast so the call resolves to the overload that ties
                    // the message to no property.
                    AddMessage("SettledImmediatelyWithTaxDiscount", (Expression<Func<TLedgerDTO, object>>)null);
                    return false;
                }
            }

            if (dto.IsSettledImmediately.HasValue)
            {
                instrument.IsSettledImmediately = dto.IsSettledImmediately.Value;
            }

            if (dto.TaxDiscountAmount.HasValue)
            {
                instrument.TaxDiscountValue = dto.TaxDiscountAmount.Value;
            }
            return true;
        }

        /// <summary>
        /// Choosing either Continue or IGNOREALL sets the DTO's override flag. A null option or any
        /// other id leaves the flag as it was.
        /// </summary>
        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning, TLedgerDTO objectToValidate)
        {
            if (optionChosen != null)
            {
                if (optionChosen.Id == "Continue" || optionChosen.Id == "IGNOREALL")
                {
                    objectToValidate.ExceedLimitConfirmation.OverrideValueExist = true;
                }
            }
        }

        /// <summary>
        /// Reference is always copied, even when null, while SecondReference is copied only when
        /// present. InvoiceDate must have a value once the dates pass validation, because .Value
        /// throws InvalidOperationException otherwise.
        /// </summary>
        private bool PopulateInvoiceDetails(TLedgerDTO ledgerDTO, TradingNotificationInstrument tradingNotificationInstrument)
        {
            tradingNotificationInstrument.InstrumentNo = ledgerDTO.Reference;

            if (ledgerDTO.SecondReference != null)
            {
                tradingNotificationInstrument.SecondReferenceNo = ledgerDTO.SecondReference;
            }

            if (!ValidateTransactionDates(ledgerDTO))
            {
                return false;
            }

            tradingNotificationInstrument.InstrumentDate = ledgerDTO.InvoiceDate.Value;

            if (ledgerDTO.DueDate.HasValue)
            {
                tradingNotificationInstrument.DueDate = ledgerDTO.DueDate.Value;
            }

            return true;
        }

        /// <summary>
        /// Every child must be a LedgerDetailDTO, since the foreach casts each one. Line amounts
        /// are summed with nulls counted as 0; for example, 100, null and 50 give 150. With
        /// GoodsValue null, NetValue becomes 150. With GoodsValue 140, NetValue is set to 140
        /// first, then GoodsTotalNotMatch is reported with "150.00" and "140.00" and the method
        /// returns false.
        /// </summary>
        private bool PopulateTransactionDetails(TLedgerDTO ledgerDTO, TradingNotificationInstrument tradingNotificationInstrument)
        {
            bool valid = true;

            decimal lineTotal = 0M;

            foreach (LedgerDetailDTO line in ledgerDTO.Children)
            {
                lineTotal += line.Amount.GetValueOrDefault();
            }

            if (!ledgerDTO.GoodsValue.HasValue)
            {
                tradingNotificationInstrument.NetValue = lineTotal;
            }
            else
            {
                tradingNotificationInstrument.NetValue = ledgerDTO.GoodsValue.Value;

                if (lineTotal != ledgerDTO.GoodsValue.Value)
                {
                    AddMessage("GoodsTotalNotMatch", new string[] { lineTotal.ToString("0.00"), ledgerDTO.GoodsValue.Value.ToString("0.00") }, x => x.GoodsValue);
                    return false; //early exit as further doesn't make sense
                }
            }

            // A discount ending in % sets DiscountPercent, and any other text sets DiscountValue;
            // "10%" gives 10 percent, "12.5" gives 12.5. A conversion failure adds
            // NotAValidDiscount but processing continues.
            if (!String.IsNullOrEmpty(ledgerDTO.Discount))
            {
                bool percentageDiscount = ledgerDTO.Discount.Trim().EndsWith("%");
                var amountString = percentageDiscount ? ledgerDTO.Discount.Trim().Replace("%", String.Empty) : ledgerDTO.Discount.Trim();
                try
                {
                    if (percentageDiscount)
                    {
                        tradingNotificationInstrument.DiscountPercent = Convert.ToDecimal(amountString);
                    }
                    else
                    {
                        tradingNotificationInstrument.DiscountValue = Convert.ToDecimal(amountString);
                    }
                }
                catch (Exception)
                {
                    AddMessage(ledgerDTO, "NotAValidDiscount", ledgerDTO.Discount, x => x.Discount);
                    valid = false;
                }
            }
            if (ledgerDTO.DiscountDays.HasValue)
            {
                // Math.Round rounds halves to the nearest even number, so 2.5 days becomes 2 and
                // 3.5 becomes 4, before the cast to short.
                tradingNotificationInstrument.DiscountDays = (short)Math.Round(ledgerDTO.DiscountDays.Value);
            }

            if (ledgerDTO.TaxValue.HasValue) //Only set if specified. Otherwise it's calculated by the BO
            {
                tradingNotificationInstrument.TaxValue = ledgerDTO.TaxValue.Value;
            }

            // Settlement and tax discount are handled only when SageVersion is above 17. A failure
            // there returns false at once, skipping currency.
            if (SageVersionProvider.SageVersion > 17 && !PopulateSettleAndTaxDiscount(ledgerDTO, tradingNotificationInstrument))
            {
                return false;
            }

            // A supplied rate is used only for accounts not in base currency. Euro accounts get it
            // as DefinedCurrencyToRate and the rest as DefinedCurrencyFromRate.
            if ((!tradingNotificationInstrument.Trader.TradingAccount.Currency.ThisIsBaseCurrency) && ledgerDTO.ExchangeRate.HasValue)
            {
                var currencyCoordinator = tradingNotificationInstrument.CurrencyCoordinator;

                if (tradingNotificationInstrument.Trader.TradingAccount.Currency.ThisIsEuroCurrency)
                {
                    currencyCoordinator.DefinedCurrencyToRate = ledgerDTO.ExchangeRate.Value;
                }
                else if (!tradingNotificationInstrument.Trader.TradingAccount.Currency.ThisIsBaseCurrency)
                {
                    currencyCoordinator.DefinedCurrencyFromRate = ledgerDTO.ExchangeRate.Value;
                }

                //must have this if we are setting the rate of conversion ourselves
                tradingNotificationInstrument.DocumentToBaseCurrencyRate.Copy(currencyCoordinator.CalculateCurrencyRates());
            }

            // Reaching this point, only an unparsable discount can have made the result false.
            return valid;
        }
    }
}
