/*
 * Maps one row of the special material table into a SpecialMaterialDTO, copying descriptive text,
 * three analysis groups and the unit, labour, overhead and subcontract costs by column name.
 * SpecialMaterialDAO passes a new instance of it to its query, and ComponentValidator reads the
 * descriptions and unit from the result.
 */
using System.Data;
using Prilelia.API.Framework.Data;
using Prilelia.IxleVo.Finance.Types.BOM;
using Spring.Data.Generic;

namespace Prilelia.IxleVo.BOM
{
    internal class SMMapper : IRowMapper<SpecialMaterialDTO>
    {
        public SpecialMaterialDTO MapRow(IDataReader reader, int rowNum)
        {
            // Requires the reader to be a NullMappingDataReader; any other IDataReader type makes
            // the cast throw InvalidCastException.
            NullMappingDataReader dataReader = (NullMappingDataReader)reader;
            // Each property reads one column; the costs use GetDouble and every other field uses
            // GetString.
            SpecialMaterialDTO specialDTO = new SpecialMaterialDTO
            {
                Code = dataReader.GetString("code"),
                Description = dataReader.GetString("description"),
                LongDescription = dataReader.GetString("long_description"),
                UnitDescription = dataReader.GetString("unit_description"),
                AnalysisGroupA = dataReader.GetString("analysis_group_a"),
                AnalysisGroupB = dataReader.GetString("analysis_group_b"),
                AnalysisGroupC = dataReader.GetString("analysis_group_c"),
                UnitCost = dataReader.GetDouble("unit_cost"),
                TemporaryMaterial = dataReader.GetString("temporary_material"),
                ExtraDescription1 = dataReader.GetString("extra_description1"),
                ExtraDescription2 = dataReader.GetString("extra_description2"),
                ExtraDescription3 = dataReader.GetString("extra_description3"),
                ExtraDescription4 = dataReader.GetString("extra_description4"),
                LabourCost = dataReader.GetDouble("labour_cost"),
                OverheadCost = dataReader.GetDouble("overhead_cost"),
                SubContractCost = dataReader.GetDouble("subcontract_cost"),
                Spare = dataReader.GetString("spare"),
            };

            return specialDTO;
        }
    }
}
