/*
 * Extends the analysis-code contract with a method returning an account string.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public interface IOrderAnalysis: IAnalysisCodes
    {
        string GetAccount();
    }
}
