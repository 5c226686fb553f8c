namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Marks a nominal account that lines are analysed to.
    /// </summary>
    public interface INominalAnalysis
    {
    }
}
