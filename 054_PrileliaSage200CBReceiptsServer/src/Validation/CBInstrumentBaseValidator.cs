/*
 * Builds a Sage cash book bank instrument from a CBCommonDTO and records a validation message for
 * each problem it finds. InternalValidate first lets an all-zero DTO be skipped, checks that the
 * user may add, and asks the derived class for a new instrument. It then runs a fixed chain of
 * steps on that instrument: bank lookup, cheque currency, tax code and exchange rates, cheque and
 * goods values, and finally dates and references. A bank failure stops the chain, but every later
 * step runs even when an earlier one fails, so all their messages are gathered. The filled
 * instrument is left in SageObject, where the final and tax validators in this document read it.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SystemManager;
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    using System.Linq;
    using Sage.Accounting.CashBook;
    using Sage.Accounting.TaxModule;

    /// <summary>
    /// Derived classes choose the kind of instrument through CreateInstrument and name it in the
    /// access message through CurrentModuleName. Because IsCritical is true, the validator is
    /// marked as critical to the base validation framework.
    /// </summary>
    public abstract class CBInstrumentBaseValidator : Prilelia.Sage200.Finance.Server.Validation.TransactionDatesValidator<CBCommonDTO>
    {
        /// <summary>
        /// Resolves the DTO's tax code name or short code into a Sage tax code for
        /// non-base-currency banks.
        /// </summary>
        private readonly ITaxCodesAndTypesSDAO _taxAndTypeCodesSDAO;

        public override bool IsCritical => true;

        protected CBInstrumentBaseValidator(IValidatorServiceAggregate validatorServiceAggregate, ITaxCodesAndTypesSDAO taxAndTypeCodesSdao) : base(validatorServiceAggregate)
        {
            this._taxAndTypeCodesSDAO = taxAndTypeCodesSdao ?? throw new ArgumentNullException(nameof(taxAndTypeCodesSdao));
        }

        protected abstract string CurrentModuleName { get; }

        protected override bool InternalValidate(CBCommonDTO objectToValidate)
        {
            var isValid = true;

            // Skipping happens only when the caller asked for it and every detail line is all
            // zero. The DTO is then marked ignored and reported valid before any permission check
            // or instrument is created.
            if (objectToValidate.IgnoreZeroValue && CanIgnore(objectToValidate))
            {
                objectToValidate.IsIgnored = true;
                return true;
            }

            //Authorisation check
            if (!this.ModuleAccessCheck.CanAdd())
            {
                // Throwing here aborts the whole validation instead of adding a message the way
                // the other checks do.
                throw new Prilelia.Sage200.Server.Types.Sage200AccessException($"Cannot create cash book {this.CurrentModuleName}. ");
            }

            //Set default value
            if (!objectToValidate.IsNonVatable.HasValue)
            {
                // Once this is set, the later IsNonVatable == false test in PopulateReceipt treats
                // a missing flag as vatable.
                objectToValidate.IsNonVatable = false;
            }

            var receipt = CreateInstrument(objectToValidate);

            // A missing, unknown or ambiguous bank returns at once. Later steps read the
            // instrument's bank currency state, so they are only attempted after a bank has been
            // set.
            isValid = FindAndSetBank(receipt, objectToValidate);
            if (!isValid)
            {
                return isValid;
            }

            if (!FindAndSetCurrency(receipt, objectToValidate))
            {
                isValid = false;
            }

            if (!SetNonStandardCurrency(receipt, objectToValidate))
            {
                isValid = false;
            }

            if (!SetBaseCurrencyExchangeRate(receipt, objectToValidate))
            {
                isValid = false;
            }

            if (!SetChequeValue(receipt, objectToValidate))
            {
                isValid = false;
            }

            // This step returns nothing and cannot fail, so it always runs between the cheque
            // value and the date checks.
            SetTaxAmountForNonStandard(receipt, objectToValidate);

            if (!PopulateReceipt(receipt, objectToValidate))
            {
                isValid = false;
            }

            // The instrument is stored even when isValid is false, so it always accompanies the
            // DTO.
            objectToValidate.SageObject = receipt;

            return isValid;
        }

        private bool CanIgnore(CBCommonDTO dto)
        {
            var ret = true;
            // Every child is marked, not just the first non-zero one. For example, lines (0, null,
            // 0) and (5, 5, 0) give true then false, so the result is false. With no children the
            // result stays true and the whole DTO is ignored.
            foreach (object child in dto.Children)
            {
                var detail = child as CBReceiptDetailDTO;
                detail.IsIgnored = CanIgnoreValue(detail.GoodsAmount) && CanIgnoreValue(detail.GrossAmount) && CanIgnoreValue(detail.TaxAmount);
                if (!detail.IsIgnored)
                {
                    ret = false;
                }
            }
            return ret;
        }

        private bool CanIgnoreValue(decimal? value)
        {
            // Both null and zero count as nothing entered.
            return !value.HasValue || value.Value == decimal.Zero;
        }

        private bool FindAndSetBank(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            if (string.IsNullOrWhiteSpace(copyFrom.BankReference))
            {
                this.AddMessage("BankAccountRequired");
                return false;
            }

            var query = Sage.Accounting.CashBook.BanksFactory.Factory.CreateNew();
            // The reference is matched exactly and must hit exactly one bank. No match and more
            // than one match each give their own message.
            query.Query.Filters.Add(new Sage.ObjectStore.Filter("Reference", copyFrom.BankReference));
            query.Find();
            if (query.IsEmpty)
            {
                this.AddMessage("InvalidBankAccountCode", copyFrom.BankReference);
                return false;
            }

            if (query.Count > 1)
            {
                this.AddMessage("MoreThanOneBankAccount");
                return false;
            }

            receipt.Bank = query.First;

            return true;
        }

        private bool SetBaseCurrencyExchangeRate(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            // This runs in both directions. A supplied rate overwrites the instrument's rate, and
            // a missing rate is filled back into the DTO from the instrument.
            if (copyFrom.ExchangeRateBankToBaseCurrency.HasValue)
            {
                receipt.BankChequeToBaseCurrencyRate.ExchangeRate = copyFrom.ExchangeRateBankToBaseCurrency.Value;
            }
            else
            {
                copyFrom.ExchangeRateBankToBaseCurrency = receipt.BankChequeToBaseCurrencyRate.ExchangeRate;
            }

            return true;
        }

        private bool SetNonStandardCurrency(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            // Banks in base currency skip the tax code and cheque-to-account rate entirely.
            if (receipt.IsBankCurrencyTheBaseCurrency)
            {
                return true;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.TaxCode) || copyFrom.TaxCodeShort != null)
            {
                try
                {
                    var code = _taxAndTypeCodesSDAO.GetTaxCode(copyFrom);

                    if (code == null)
                    {
                        // The short code is quoted in the message when one was given; otherwise
                        // the name is quoted.
                        this.AddMessage("InvalidTaxCode", copyFrom.TaxCodeShort == null ? copyFrom.TaxCode : copyFrom.TaxCodeShort.ToString());
                        return false;
                    }

                    receipt.TaxCode = code;
                }
                catch (Prilelia.Sage200.Finance.Server.TaxCodeMismatchException)
                {
                    // A TaxCodeMismatchException from the lookup is reported with both the short
                    // code and the name as message parameters.
                    this.MessageParameters = new List<string> { copyFrom.TaxCodeShort.ToString(), copyFrom.TaxCode }.ToList();
                    this.AddMessage("MissMatchDetailTaxNameAndCode");
                    return false;
                }
            }

            if (copyFrom.ExchangeRate.HasValue)
            {
                // The supplied rate is applied only when the bank and cheque currency symbols
                // differ, with null symbols compared as empty strings. Same-currency instruments
                // keep their own rate.
                if ((receipt.BankCurrency.SymbolName ?? "") != (receipt.ChequeCurrency.SymbolName ?? ""))
                {
                    receipt.ChequeToAccountCurrencyRate.ExchangeRate = copyFrom.ExchangeRate.Value;
                }
            }

            return true;
        }

        private void SetTaxAmountForNonStandard(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            if (receipt.IsBankCurrencyTheBaseCurrency)
            {
                return;
            }

            if (copyFrom.GoodsAmount != null)
            {
                // A zero goods amount is not written, so the instrument keeps its own goods value.
                if (copyFrom.GoodsAmount.Value != decimal.Zero)
                {
                    receipt.ChequeGoodsValue = copyFrom.GoodsAmount.Value;
                }
            }

            if (copyFrom.TaxAmount != null)
            {
                // Only a positive tax amount is written; zero and negative amounts leave the
                // instrument's tax value unchanged.
                if (copyFrom.TaxAmount.Value > 0)
                {
                    receipt.ChequeTaxValue = copyFrom.TaxAmount.Value;
                }
            }
        }

        private bool FindAndSetCurrency(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            if (receipt.IsBankCurrencyTheBaseCurrency)
            {
                return true;
            }

            // With no cheque currency given, the instrument keeps whatever cheque currency it
            // already has.
            if (string.IsNullOrWhiteSpace(copyFrom.ChequeCurrency))
            {
                return true;
            }

            var query = Sage.Accounting.SystemManager.CurrencyISOCodesFactory.Factory.CreateNew();
            query.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", copyFrom.ChequeCurrency));
            query.Find();
            if (query.IsEmpty)
            {
                this.AddMessage("InvalidCurrencyCode", copyFrom.ChequeCurrency);
                return false;
            }

            // The matched ISO code record is turned into the financial currency that the
            // instrument expects.
            receipt.ChequeCurrency = FinancialCurrencyFactory.Factory.FetchByISOCode(query.First);

            return true;
        }

        private bool SetChequeValue(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            // Null and zero both leave the instrument's cheque value alone, and this step always
            // reports success.
            if (!copyFrom.ChequeAmount.HasValue)
            {
                return true;
            }

            if (copyFrom.ChequeAmount.Value == decimal.Zero)
            {
                return true;
            }

            receipt.ChequeValue = copyFrom.ChequeAmount.Value;

            return true;
        }

        private bool PopulateReceipt(BankSettlementJournalInstrument receipt, CBCommonDTO copyFrom)
        {
            //
            // Validate Transaction Dates
            // 
            if (!this.ValidateTransactionDates(copyFrom))
            {
                return false;
            }

            // This line is reached only after the date check has passed.
            receipt.InstrumentDate = copyFrom.TransactionDate.Value;

            if (!string.IsNullOrWhiteSpace(copyFrom.Narrative))
            {
                receipt.InstrumentItemNarrative = copyFrom.Narrative;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.SecondReference))
            {
                receipt.SecondReferenceNo = copyFrom.SecondReference;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.ChequeNo))
            {
                receipt.InstrumentNo = copyFrom.ChequeNo;
            }

            // Validate AsCostElseRevenue Input
            if (copyFrom.AsCostElseRevenue != null && copyFrom.AsCostElseRevenue.ToUpper() != "COST" && copyFrom.AsCostElseRevenue.ToUpper() != "REVENUE")
            {
                this.AddMessage("InvalidCostOrRevenue");
                return false;
            }

            //Non standard: Goods Amount and Cheque Amount should not both be blank
            if (!receipt.IsBankCurrencyTheBaseCurrency)
            {
                // For a vatable non-base-currency receipt, at least one of goods amount or cheque
                // amount must be given. A zero counts as given, because only null is tested.
                if (copyFrom.IsNonVatable == false)
                {
                    if (copyFrom.GoodsAmount == null)
                    {
                        if (copyFrom.ChequeAmount == null)
                        {
                            this.AddMessage("HeaderGoodsAmountShouldNotBeBlank");
                            return false;
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Filters tax codes by exact Name and returns the first match, or null when none match.
        /// </summary>
        private Sage.Accounting.TaxModule.TaxCode FindTaxCode(string taxCodeValue)
        {
            var query = Sage.Accounting.TaxModule.TaxCodesFactory.Factory.CreateNew();
            query.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", taxCodeValue));
            query.Find();

            if (query.Count > 0)
            {
                return query.First;
            }

            return null;
        }

        /// <summary>
        /// Derived classes create the empty instrument of their own kind, which every later step
        /// then fills.
        /// </summary>
        protected abstract BankSettlementJournalInstrument CreateInstrument(CBCommonDTO dto);
    }
}
