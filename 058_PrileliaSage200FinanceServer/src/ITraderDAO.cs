using System.Collections.Generic;
using System.Data.Common;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Types;


namespace Prilelia.Sage200.Finance.Server
{
    /// <summary>
    /// Supplies methods to return lists of business DTO objects. The DTOS will only contain 
    /// the data as specified by DataServiceArgs
    /// </summary>
    /// <typeparam name="TDTO">TraderDTO or derived class</typeparam>
    /// <since>2.3.0</since>
    public interface ITraderDAO<TDTO> : IMasterDAO<TDTO> where TDTO:TraderDTO
    {
        /// <returns>List of CodeAndName DTO for the roles</returns>
        /// <param name="isSales">Whether to retrieve SDR roles or PDR roles</param>
        List<CodeAndNameDTO> GetRoles(bool isSales);

        /// <returns>List of AnalysisCodeMappingDTO</returns>
        List<AnalysisCodeMappingDTO> GetAnalysisCodeLabels();

        /// <returns>List ofCodeAndName DTO</returns>
        List<CodeAndNameDTO> GetActiveStatus();
    }
}
