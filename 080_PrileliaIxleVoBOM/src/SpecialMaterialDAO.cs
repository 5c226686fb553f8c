/*
 * Fetches special material records for a list of codes from the bmmatm table of the EN module with
 * one text query, mapping each row through SMMapper.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Prilelia.IxleVo.Common.Data;
using Prilelia.IxleVo.Common.Types;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.IxleVo.BOM
{
    public class SpecialMaterialDAO : SageBaseDAO, ISpecialMaterialDAO
    {
        public SpecialMaterialDAO() : base(SageModules.EN) { }

        protected string TableName
        {
            get
            {
                return FullTableName("bmmatm");
            }
        }

        List<SpecialMaterialDTO> ISpecialMaterialDAO.GetSpecialMaterials(List<string> codes)
        {
            // Each code is wrapped in single quotes with embedded quotes doubled, and null becomes
            // empty; e.g. A1 and O'K give 'A1','O''K'.
            string specialMaterials = string.Join(",", codes.Select(i => "'" + (i ?? string.Empty).Replace("'", "''") + "'"));
            string sql = string.Format("select * from {0} where code in ({1})", TableName, specialMaterials);
            return AdoTemplate.QueryWithRowMapper<SpecialMaterialDTO>(CommandType.Text, sql, new SMMapper()).ToList();
        }
    }
}
