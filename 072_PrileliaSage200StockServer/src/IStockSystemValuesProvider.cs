namespace Prilelia.Sage200.Stock.Server
{
    /// <summary>
    /// Company-wide stock settings that the stock validators and DAOs read from Sage.
    /// </summary>
    public interface IStockSystemValuesProvider
    {
        bool IsIrishCountryCode();

        bool IsBOMOrManufacturingEnabled();
    }
}
