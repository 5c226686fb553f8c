namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Empty is its own member and is not the default, which is Sales at 0.
    /// </summary>
    public enum TaxCodeFilter
    {
        Sales,
        Purchase,
        Both,
        Empty,

        // The same filters under the names that the callers use.
        SaleLedgerOnly = Sales,
        SalesInvoice = Sales,
        SalesTaxRate = Sales,
        SalesCreditTaxCode = Sales,
        PurchaseLedgerOnly = Purchase,
        Purchases = Purchase,
        UseDefinedSage200Rate = Empty,
        All = Empty,
        AllInUse = Empty,
        ExpenseOrTotalOrAdjust = Both
    }
}
