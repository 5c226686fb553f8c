/*
 * Lets code holding a financial nominal account DTO read and replace it.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public interface INominalAnalysisHolder
    {
        FinancialNominalAccountDTO NominalAccountDTO { get; set; }
    }
}
