/*
 * Lists the code-and-name pairs for one analysis code slot, selected by a short index.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.SalesLedger
{
    public interface IAnalysisCodesSDAO : ISageBaseDAO
    {
        List<CodeAndNameDTO> GetAnalysisCodes(short index);
    }
}
