/*
 * Nominal transaction analysis codes: lists them as code/name pairs, checks whether a code exists,
 * or fetches the Sage object for a code.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.Finance.Server.NominalLedger
{
    public interface INominalTransactionAnalysisSDAO : ISageBaseDAO
    {
        List<CodeAndNameDTO> GetNominalTransactionAnalysis();

        bool Exist(string code);

        NominalTransactionAnalysisCode GetNominalTransactionAnalysis(string code);

    }
}
