using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Maps the nominal account ranges of a line type to the nominal account browse's columns.
    /// </summary>
    public class NominalCodeRangeToFieldMappings
    {
        /// <summary>
        /// A new dictionary on every call, so callers may change it freely.
        /// </summary>
        public Dictionary<string, string> GetNominalCodeViewMappings<T>() where T : INominalAnalysisHolder
        {
            return new Dictionary<string, string>
            {
                { ExUtils.GetFullPropertyName<T>(x => x.NominalAccountDTO.AccountReference), "AccountNumber" },
                { ExUtils.GetFullPropertyName<T>(x => x.NominalAccountDTO.Department), "AccountDepartment" },
                { ExUtils.GetFullPropertyName<T>(x => x.NominalAccountDTO.CostCentre), "AccountCostCentre" },
                { ExUtils.GetFullPropertyName<T>(x => x.NominalAccountDTO.Name), "AccountName" }
            };
        }
    }
}
