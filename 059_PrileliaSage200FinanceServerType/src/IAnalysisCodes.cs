/*
 * Gives a record's analysis codes and whether they apply at header level.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    public interface IAnalysisCodes
    {
        AnalysisCodesDTO AnalysisCodesDTO { get; set; }
        bool IsHeaderAnalysis { get; }
    }
}
