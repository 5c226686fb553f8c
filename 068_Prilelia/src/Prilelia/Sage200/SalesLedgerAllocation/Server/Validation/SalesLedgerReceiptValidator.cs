/*
 * Supplies the sales-ledger pieces that a generic cash-item validator needs to check sales
 * receipts. It provides the message keys, a customer lookup by account reference, a new sales bank
 * receipt instrument, a posted sales entries collection and a filter on the customer account key.
 * It also optionally applies an exchange rate taken from the incoming allocation.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.ObjectStore;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesLedgerReceiptValidator : CashItemValidatorBase<SalesAllocationDTO>
    {
        public SalesLedgerReceiptValidator(IValidatorServiceAggregate validatorServiceAggregate,
            INominalAccountSDAO nominalAccountSDAO, ICurrencySDAO currencySDAO) : base(validatorServiceAggregate, nominalAccountSDAO, currencySDAO)
        { }

        protected override string RequiredReferenceMessage => "SalesReceiptReferenceRequired";


        protected override string DuplicateEntryMessage => "DuplicateReceiptReference";

        /// <summary>
        /// Hides the base member with a static lookup. It queries customers whose Reference equals
        /// the given value and returns the first match found.
        /// </summary>
        internal static new Customer FindCustomer(string accountReference)
        {
            var customers = CustomersFactory.Factory.CreateNew();
            customers.Query.Filters.Add(new Filter("Reference", accountReference));
            customers.Find();
            return customers.First;
        }


        protected override TradingBankInstrument CreateTradingBankInstrument()
        {
            return SalesBankReceiptInstrumentFactory.Factory.CreateNew();
        }


        protected override Trader FindTrader(string account)
        {
            LogAndDebugMessage("Finding trader:" + account);
            // Receipts are always matched to customers, so the trader is a Customer.
            return FindCustomer(account);
        }

        protected override PostedTradingAccountEntries GetEntries()
        {
            return PostedSalesAccountEntriesFactory.Factory.CreateNew();
        }

        protected override Filter GetTraderFilterForAccount(DbKey account)
        {
            // Matches posted sales entries on the customer account key column.
            return new Filter("SLCustomerAccountID", account);
        }

        /// <summary>
        /// Every path returns true. The instrument's rates are left unchanged for base-currency
        /// accounts and when the supplied rate is missing or zero. Otherwise the supplied rate, for
        /// example 1.25, is set after ResetFlags and before CalculateCurrencyRates, so the copied
        /// cheque-to-account rates are derived from it.
        /// </summary>
        protected override bool SetBankInstrumentExchangeRate(TradingBankInstrument tradingBankInstrument, SalesAllocationDTO copyFrom)
        {
            if (tradingBankInstrument.Trader.TradingAccount.Currency.ThisIsBaseCurrency) return true;
            if (!copyFrom.ExchangeRate.HasValue) return true;
            if (copyFrom.ExchangeRate.Value == 0) return true;

            tradingBankInstrument.CurrencyCoordinator.ResetFlags();
            tradingBankInstrument.CurrencyCoordinator.DefinedCurrencyToRate = (decimal)copyFrom.ExchangeRate.Value;
            tradingBankInstrument.ChequeToAccountCurrencyRate.CopyRates(tradingBankInstrument.CurrencyCoordinator.CalculateCurrencyRates());
            return true;
        }
    }
}
