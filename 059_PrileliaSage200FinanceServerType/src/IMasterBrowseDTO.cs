namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Marks a browse row of a master record (trader, stock item).
    /// </summary>
    public interface IMasterBrowseDTO
    {
    }
}
