using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.ObjectStore;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation
{
    /// <summary>
    /// The cash item of a purchase allocation: the payment made to the supplier, posted from the
    /// bank before its allocations are made.
    /// </summary>
    public class PurchaseLedgerItemValidator : CashItemValidatorBase<PurchaseAllocationDTO>
    {
        public PurchaseLedgerItemValidator(IValidatorServiceAggregate validatorServiceAggregate,
            INominalAccountSDAO nominalAccountSDAO, ICurrencySDAO currencySDAO) : base(validatorServiceAggregate, nominalAccountSDAO, currencySDAO)
        { }

        protected override string RequiredReferenceMessage => "PaymentReferrenceRequired";

        protected override string DuplicateEntryMessage => "DuplicatePaymentReference";

        /// <summary>
        /// The supplier with the account reference, or null.
        /// </summary>
        internal static Supplier FindSupplier(string accountReference)
        {
            var suppliers = SuppliersFactory.Factory.CreateNew();
            suppliers.Query.Filters.Add(new Filter("Reference", accountReference));
            suppliers.Find();
            return suppliers.First;
        }

        protected override TradingBankInstrument CreateTradingBankInstrument()
        {
            return PurchaseBankPaymentInstrumentFactory.Factory.CreateNew();
        }

        protected override Trader FindTrader(string account)
        {
            LogAndDebugMessage("Finding trader:" + account);
            return FindSupplier(account);
        }

        protected override PostedTradingAccountEntries GetEntries()
        {
            return PostedPurchaseAccountEntriesFactory.Factory.CreateNew();
        }

        protected override Filter GetTraderFilterForAccount(DbKey account)
        {
            return new Filter("PLSupplierAccountID", account);
        }

        /// <summary>
        /// A supplier in another currency takes the rate given for the payment; a base currency
        /// supplier, or no or a zero rate, leaves the payment's own rate.
        /// </summary>
        protected override bool SetBankInstrumentExchangeRate(TradingBankInstrument tradingBankInstrument, PurchaseAllocationDTO copyFrom)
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
