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
        Empty
    }
}
