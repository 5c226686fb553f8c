/*
 * Validates one trader cash item from an allocation DTO and, when it carries cash data, builds a
 * Sage 200 trading bank instrument from it, checks it and saves it with Update. InternalValidate
 * first decides from the required fields whether the item is allocations-only. If it is not, the
 * steps run in a fixed order: access check, cash book check, bank, trader, reference and date,
 * currency, amounts, discount, bank charges, duplicate reference, then Validate and Update.
 * Derived classes supply the instrument, the trader lookup, the posted-entry collection, the
 * trader filter and the message keys. Along the way the DTO itself is changed: AllocationsOnly,
 * CashDate, ChequeCurrency, ExchangeRate, TraderChequeValue and a rounded CashAmount are written
 * back, and SageObject is set.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.CashBook;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.Common.Helper;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    /// <summary>
    /// Failures are reported through AddMessage. Soft problems go through IgnoreWarning, which lets
    /// the caller accept them and carry on.
    /// </summary>
    public abstract class CashItemValidatorBase<T> : Sage200.Server.Validation.DTOWarningValidator<T>
        where T : TraderAllocationDTO
    {
        /// <summary>
        /// Nominal account service data access object.
        /// </summary>
        private readonly INominalAccountSDAO _nominalAccountSDAO;

        /// <summary>
        /// Turns a cheque currency ISO code from the DTO into the FinancialCurrency set on the
        /// instrument.
        /// </summary>
        private readonly ICurrencySDAO _currencySDAO;


        /// <summary>
        /// Default constructor.
        /// </summary>
        /// <param name="validatorServiceAggregate">Aggregate service for validators.</param>
        /// <param name="nominalAccountSDAO"> Injected <see cref="INominalAccountSDAO">INominalAccountSDAO</see>.</param>
        /// <param name="currencySDAO">Inject CurrencySDAO</param>
        protected CashItemValidatorBase(IValidatorServiceAggregate validatorServiceAggregate,
            INominalAccountSDAO nominalAccountSDAO, ICurrencySDAO currencySDAO) : base(validatorServiceAggregate)
        {
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException("nominalAccountSDAO");
            _currencySDAO = currencySDAO ?? throw new ArgumentNullException("currencySDAO");
        }

        /// <summary>
        /// The inner validation method that is called when Validate is called.
        /// </summary>
        /// <param name="cashItem">Object to be validated.</param>
        /// <returns>True if the object is valid, false otherwise.</returns>
        protected override bool InternalValidate(T cashItem)
        {
            // Check if there is anything required else exit.
            (bool, List<string>) result = CheckCashItemRequiredData(cashItem);
            // Item1 is true only when the bank code, cash amount and reference are all missing.
            // Such an item carries allocations only, and no bank instrument is built for it.
            cashItem.AllocationsOnly = result.Item1;

            if(cashItem.AllocationsOnly)
                return true;

            // A partly filled item fails on the first missing field. For example, a bank code with
            // an empty reference yields ["ReferenceRequired"], so that message is reported.
            if (!result.Item1 && result.Item2.Count > 0)
            {
                AddMessage(result.Item2[0]);
                return false;
            }

            // The access check throws rather than adding a message, so a caller without add rights
            // gets an exception, not a false result.
            if (!ModuleAccessCheck.CanAdd())
            {
                throw new Sage200AccessException("You cannot allocate..");
            }

            // Create the bank instrument.
            TradingBankInstrument tradingBankInstrument = CreateTradingBankInstrument();

            if (CashBookModuleFactory.Factory.Fetch().Enabled)
            {

                // If this fails on a blank code, SetBankReceiptBank has already added
                // BankCodeRequired. InvalidBankCode is added as well.
                if (!SetBankReceiptBank(cashItem.BankDTO.BankCode, tradingBankInstrument))
                {
                    AddMessage("InvalidBankCode", cashItem.BankDTO.BankCode);
                    return false;
                }
                // These flags are set on the instrument before the trader is assigned.
                tradingBankInstrument.SuppressExceedsCreditLimitException = true;
                tradingBankInstrument.NoTransactionsWarningProcessed = true;
                if (!SetBankReceiptTrader(cashItem.Account, tradingBankInstrument))
                {
                    AddMessage("InvalidTrader", cashItem.Account);
                    return false;
                }
                // This also gives CashDate a default of the current time when it is null. The
                // duplicate check further down relies on that date.
                SetBankInstrumentDetails(cashItem, tradingBankInstrument);
                // This runs after the trader is assigned because it reads the instrument's
                // TraderCurrency. It may fill ExchangeRate and TraderChequeValue on the DTO, and
                // the net value calculation below uses them.
                if (!ValidateAndPopulateCurrency(tradingBankInstrument, cashItem))
                {
                    return false;
                }

                if (cashItem.CashAmount.HasValue)
                {
                    if (cashItem.CashAmount.Value < 0)
                    {
                        AddMessage("NegativeValueNotAllowed");
                        return false;
                    }
                    // Too many decimals is a warning, not an error. If the warning is accepted,
                    // the amount is rounded: 10.123 becomes 10.12.
                    if (IsMoreThan2DecimalPlaces(cashItem.CashAmount.Value))
                    {
                        if (!IgnoreWarning(cashItem, "MoreThanTwoDecimalsNotAllowed"))
                        {
                            return false;
                        }
                        cashItem.CashAmount = (double)NumberHelper.Round(cashItem.CashAmount.Value, 2);
                    }

                }

                // This is reached with a null value only when no cheque currency conversion took
                // place. In the other case, ValidateAndPopulateCurrency has already failed on a
                // missing value.
                if (!cashItem.TraderChequeValue.HasValue)
                {
                    cashItem.TraderChequeValue = 0;
                }

                // A rate above 1 divides and a rate of 1 or less multiplies, each rounded to 2
                // places. An amount of 100 gives 80.00 with a rate of 1.25 and also 80.00 with a
                // rate of 0.8.
                if (cashItem.ExchangeRate.HasValue)
                {
                    if (cashItem.ExchangeRate.Value > 1)
                    {
                        tradingBankInstrument.NetValue = NumberHelper.Round
                            (Convert.ToDecimal(cashItem.CashAmount.Value) / (decimal)cashItem.ExchangeRate.Value, 2);
                    }
                    if (cashItem.ExchangeRate.Value <= 1)
                    {
                        tradingBankInstrument.NetValue = NumberHelper.Round
                            (Convert.ToDecimal(cashItem.CashAmount.Value)
                            * (decimal)cashItem.ExchangeRate.Value, 2);
                    }
                }
                else if (cashItem.CashAmount.HasValue)
                {
                    // With no rate, the cash amount is used as it is. If there is neither a rate
                    // nor an amount, NetValue is left unset.
                    tradingBankInstrument.NetValue = Convert.ToDecimal(cashItem.CashAmount.Value);
                }



                if (cashItem.SettlementDiscount.HasValue)
                {
                    // A zero discount leaves the instrument's DiscountValue untouched. Any other
                    // value is rounded to 2 places.
                    if (cashItem.SettlementDiscount != 0)
                    {
                        tradingBankInstrument.DiscountValue =
                            (decimal)NumberHelper.Round(cashItem.SettlementDiscount.Value, 2);
                    }
                }


                if (!AddBankCharges(tradingBankInstrument, cashItem)) 
                {
                    return false;
                }

                // CashDate has been defaulted in SetBankInstrumentDetails, so the duplicate check
                // runs with the given date or with the current time.
                if (cashItem.CashDate != null)
                {
                    if (IsReferenceExist(tradingBankInstrument.Trader.TradingAccountID, cashItem.Reference,
                            cashItem.CashDate != null ? cashItem.CashDate.Value : DateTimeProvider.Now))
                    {
                        // A duplicate is a warning. The message is formatted with the reference
                        // and the account code.
                        if (!IgnoreWarning(cashItem, DuplicateEntryMessage, new[] { cashItem.Reference, cashItem.Account })) return false;
                    }
                }


                // SageObject is assigned before Validate and Update, so the DTO keeps the
                // instrument even when those throw and false is returned.
                cashItem.SageObject = tradingBankInstrument;

                try
                {
                    tradingBankInstrument.Validate();
                    tradingBankInstrument.Update();
                }
                catch (SageAccountingException ex)
                {
                    // Only SageAccountingException is turned into a message. Any other exception
                    // propagates to the caller.
                    AddMessage("Generic", ex.Message);
                    return false;
                }
            }
            else
            {
                AddMessage("CashBookNotEnabled");
                return false;
            }
            return true;
        }

        /// <summary>
        /// This is called once per validation, after the required-data and access checks. If bank
        /// charges are supplied, the instrument it returns must already hold at least one
        /// NominalAnalysisItem.
        /// </summary>
        protected abstract TradingBankInstrument CreateTradingBankInstrument();

        /// <summary>
        /// A null result is reported by the caller as InvalidTrader.
        /// </summary>
        protected abstract Trader FindTrader(string account);

        protected abstract string RequiredReferenceMessage { get; }

        /// <summary>
        /// Any filters already on the returned collection are cleared by IsReferenceExist before it
        /// adds its own.
        /// </summary>
        protected abstract PostedTradingAccountEntries GetEntries();

        /// <summary>
        /// This receives the TradingAccountID of the trader assigned to the instrument.
        /// </summary>
        protected abstract Filter GetTraderFilterForAccount(DbKey accont);

        public bool IsMoreThan2DecimalPlaces(double value)
        {
            // The value is compared with itself rounded to 2 places. For 1.234 the difference is
            // 0.004, so the result is true; for 1.23 it is false.
            return ((value - NumberHelper.Round(value, 2)) != 0);
        }

        /// <summary>
        /// Each charge with a positive amount and a non-blank account reference becomes one nominal
        /// analysis line. Charges that are null, zero, negative or without an account are skipped
        /// silently. An empty list returns true and leaves the items untouched.
        /// </summary>
        private bool AddBankCharges(TradingBankInstrument tradingBankInstrument, T copyFrom)
        {
            bool ok = true;
            bool firstTime = true;
            
            foreach (BankChargeDTO bankCharge in copyFrom.BankCharges)
            {
                if (bankCharge.Charges != null)
                {
                    if (bankCharge.Charges > 0 && !string.IsNullOrWhiteSpace(bankCharge.AccountReference))
                    {
                        // Blank cost centre and department values are normalised to empty strings
                        // before the nominal lookup, and the DTO is updated too.
                        if (string.IsNullOrWhiteSpace(bankCharge.CostCentre))
                            bankCharge.CostCentre = string.Empty;

                        if (string.IsNullOrWhiteSpace(bankCharge.Department))
                            bankCharge.Department = string.Empty;

                        NominalSpecification nominalSpecification =
                            _nominalAccountSDAO.GetNominalSpecification(bankCharge.AccountReference,
                                bankCharge.CostCentre, bankCharge.Department);

                        if (nominalSpecification == null)
                        {
                            AddMessage("InvalidNominalSpecification");
                            ok = false;
                            // The loop goes on after an invalid nominal, so every bad charge adds
                            // a message, and the method then returns false.
                            continue;
                        }

                        NominalAnalysisItem nominalAnalysisItem;
                        // The first valid charge fills the instrument's existing first analysis
                        // line, and each later one adds a new line. firstTime changes only once a
                        // valid charge has been reached.
                        if (firstTime)
                        {
                            nominalAnalysisItem = tradingBankInstrument.NominalAnalysisItems[0];
                            firstTime = false;
                        }
                        else
                        {
                            nominalAnalysisItem =
                                (NominalAnalysisItem)tradingBankInstrument.NominalAnalysisItems.AddNew(); ;
                        }
                      
                        // A blank narrative leaves whatever narrative the analysis line already
                        // has.
                        if (!string.IsNullOrWhiteSpace(bankCharge.Narrative))
                        {
                            nominalAnalysisItem.Narrative = bankCharge.Narrative;
                        }
                        nominalAnalysisItem.Amount =(decimal) bankCharge.Charges;
                        nominalAnalysisItem.NominalSpecification = nominalSpecification;
                    }
                }
                
            }
            return ok;
        }

        /// <summary>
        /// Item1 starts true and is cleared by a bank code, a non-zero cash amount or a reference.
        /// The account code adds a message when missing but never clears the flag. Messages are
        /// collected in field order.
        /// </summary>
        private (bool, List<string>) CheckCashItemRequiredData(TraderAllocationDTO objectToValidate)
        {
            LogAndDebugMessage("Checking required data");

            (bool, List<string>) result = (true, new List<string>());
            
            if (string.IsNullOrEmpty(objectToValidate.BankDTO.BankCode))
            {
                result.Item2.Add("BankCodeRequired");
            }
            else
            {
                // Any cash-related field being present means the item is not allocations-only.
                result.Item1 = false;
            }
            if (string.IsNullOrEmpty(objectToValidate.Account))
            {
                result.Item2.Add("AccountCodeRequired");
            }
            
            if (objectToValidate.CashAmount == null || objectToValidate.CashAmount.Value == 0)
            {
                result.Item2.Add("CashAmountRequired");
            }
            else
            {
                result.Item1 = false;
            }
            if (string.IsNullOrEmpty(objectToValidate.Reference))
            {
                result.Item2.Add("ReferenceRequired");
            }
            else
            {
                result.Item1 = false;
            }
            return result;
        }
        /// <summary>
        /// Set the receipt bank to be the one defined by the data entry.
        /// </summary>
        private bool SetBankReceiptBank(string bankCode, TradingBankInstrument tradingBankInstrument)
        {
            LogAndDebugMessage($"Setting receipt bank to:{bankCode}");
            if (string.IsNullOrEmpty(bankCode))
            {
                AddMessage("BankCodeRequired");
                return false;
            }

            Banks banks = BanksFactory.Factory.CreateNew();
            // The bank is matched on its Reference, and the first match is used.
            banks.Query.Filters.Add(new Filter("Reference", bankCode));
            banks.Find();
            if (banks.First != null)
            {
                tradingBankInstrument.Bank = banks.First;
                return true;
            }


            // No message is added here for an unknown code. The caller adds InvalidBankCode.
            return false;
        }

        private bool SetBankReceiptTrader(string account, TradingBankInstrument tradingBankInstrument)
        {
            // Find Trader of the same Currency Type as the Bank
            Trader trader = FindTrader(account);

            // Set the Receipt Trader and return OK
            if (trader != null)
            {
                tradingBankInstrument.Trader = trader;
                return true;
            }

            return false;
        }

        private void SetBankInstrumentDetails(TraderAllocationDTO objectToValidate, TradingBankInstrument tradingBankInstrument)
        {
            if (objectToValidate.CashDate == null)
            {
                // The default is written back to the DTO, so later steps and callers see the
                // filled date.
                objectToValidate.CashDate = DateTimeProvider.Now;
            }
            // Set the two reference fields and the Date
            tradingBankInstrument.InstrumentDate = objectToValidate.CashDate.Value;
            tradingBankInstrument.InstrumentNo = objectToValidate.Reference;
            tradingBankInstrument.SecondReferenceNo = objectToValidate.SecondReference;
        }

        /// <summary>
        /// Check to see if there is another instance of this bank reference within the receipts.
        /// </summary>
        private bool IsReferenceExist(DbKey account, string reference, DateTime instrumentDate)
        {
            LogAndDebugMessage($"Looking for duplicate for account key:{account} reference:{reference} date:{instrumentDate}");
            PostedTradingAccountEntries tradingAccountEntries = GetEntries();
            tradingAccountEntries.Query.Filters.Clear();
            // Only the date part is compared, so entries at any time on the same day match.
            tradingAccountEntries.Query.Filters.Add(new Filter("InstrumentDate", instrumentDate.Date));
            tradingAccountEntries.Query.Filters.Add(new Filter("InstrumentNo", reference));
            // The entry type is always cash received, whatever the derived class.
            tradingAccountEntries.Query.Filters.Add(new Filter("EntryType", TradingAccountEntryTypeEnum.EntryTypeCashReceived));
            tradingAccountEntries.Query.Filters.Add(GetTraderFilterForAccount(account));
            tradingAccountEntries.Find();
            // Any single matching entry counts as a duplicate.
            bool hasDuplicate = !(tradingAccountEntries.First == null);
            LogAndDebugMessage("Duplicate check result:" + hasDuplicate);
            return hasDuplicate;
        }

        
        private bool ValidateAndPopulateCurrency(TradingBankInstrument tradingBankInstrument, T cashItem)
        {
            // This reads the currency of the trader already assigned to the instrument.
            bool baseCurrency = tradingBankInstrument.TraderCurrency.ThisIsBaseCurrency;
            
            // For a foreign currency trader with no cheque currency, the trader's currency ISO code
            // is used.
            if (string.IsNullOrWhiteSpace(cashItem.ChequeCurrency) && !baseCurrency)
            {
                cashItem.ChequeCurrency = tradingBankInstrument.TraderCurrency.CurrencyISOCode.Code;
            }

            // Only a null code falls back to the instrument's current cheque currency, which
            // leaves the currencies matching. A blank but non-null code goes on to the comparison
            // below.
            if(cashItem.ChequeCurrency == null)
            {
                cashItem.ChequeCurrency = tradingBankInstrument.ChequeCurrency.CurrencyISOCode.Code;
            }

            // Null codes compare as empty strings. When the codes match, no exchange rate or
            // trader cheque value is handled here.
            if ((tradingBankInstrument.ChequeCurrency.CurrencyISOCode.Code ?? "") !=
                (cashItem.ChequeCurrency ?? ""))
            {
                FinancialCurrency financialCurrency = _currencySDAO.GetFinancialCurrency(cashItem.ChequeCurrency);

                if (financialCurrency == null)
                {
                    AddMessage("InvalidFinancialCurrency");
                    return false;
                }

                tradingBankInstrument.ChequeCurrency = financialCurrency;

                if (!cashItem.ExchangeRate.HasValue)
                {
                    // With no rate supplied, the instrument's cheque-to-account rate is written
                    // back to the DTO before the derived class applies it.
                    cashItem.ExchangeRate = (double)tradingBankInstrument.ChequeToAccountCurrencyRate.CurrencyToRate;
                    SetBankInstrumentExchangeRate(tradingBankInstrument, cashItem);

                }
                else
                {
                    // The derived class applies the DTO rate to the instrument whether it was
                    // supplied or defaulted. Its return value is not checked.
                    SetBankInstrumentExchangeRate(tradingBankInstrument, cashItem);
                    
                }

                if (!cashItem.TraderChequeValue.HasValue)
                {
                    // The suggested value is written back to the DTO before failing, so the caller
                    // can see what the value would have been.
                    cashItem.TraderChequeValue = tradingBankInstrument.DocumentToAccountCurrencyRate.CurrencyFromRate;
                    AddMessage("TraderChequeCurrencyRequired");
                    return false;
                }

                if (cashItem.TraderChequeValue.HasValue)
                {
                    // A zero value keeps the instrument's own TraderChequeValue.
                    if (cashItem.TraderChequeValue.Value != 0.000000m)
                    {
                        tradingBankInstrument.TraderChequeValue = cashItem.TraderChequeValue.Value;
                    }
                }
            } 
            return true;
        }

        /// <summary>
        /// This is formatted with the reference and the account code when a duplicate cash receipt
        /// is found.
        /// </summary>
        protected abstract string DuplicateEntryMessage { get; }

        /// <summary>
        /// It is called only when the cheque currency differs from the instrument's, after the new
        /// cheque currency is set and the DTO ExchangeRate is filled.
        /// </summary>
        protected abstract bool SetBankInstrumentExchangeRate(TradingBankInstrument tradingBankInstrument, T copyFrom);
    }
}
