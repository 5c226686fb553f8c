/*
 * Turns one row of a BOM detail query into a BOMDetailDTO by copying named columns through the
 * framework's null-mapping reader. BOMHeaderMapper delegates to it for each row of a joined
 * header-and-detail result, so every column read here must also be present in that result set.
 */
using System.Data;
using Prilelia.API.Framework.Data;
using Prilelia.IxleVo.Finance.Types.BOM;
using Spring.Data.Generic;

namespace Prilelia.IxleVo.BOM
{
    internal class BOMDetailMapper : IRowMapper<BOMDetailDTO>
    {
        /// <summary>
        /// Implemented explicitly, so it can be called only through an
        /// IRowMapper&lt;BOMDetailDTO&gt; reference, which is the type BOMHeaderMapper holds it as.
        /// </summary>
        BOMDetailDTO IRowMapper<BOMDetailDTO>.MapRow(IDataReader reader, int rowNum)
        {
            // The cast requires the caller's reader to be a NullMappingDataReader; any other
            // IDataReader throws InvalidCastException here. The rest of the method uses that
            // reader's name-based getters.
            NullMappingDataReader dataReader = (NullMappingDataReader)reader;
            BOMDetailDTO detailDTO = new BOMDetailDTO();
            detailDTO.AssemblyWarehouse = dataReader.GetString("assembly_warehouse");
            detailDTO.BkflushIndicator = dataReader.GetString("bkflush_indicator");
            detailDTO.CircuitNumber = dataReader.GetInteger("circuit_number");
            detailDTO.ComponentCode = dataReader.GetString("component_code");
            detailDTO.ComponentUnit = dataReader.GetString("component_unit");
            detailDTO.ComponentWarehouse = dataReader.GetString("component_whouse");
            detailDTO.ComponentStage = dataReader.GetString("stage");
            detailDTO.RevisionNumber = dataReader.GetString("revision_number");
            detailDTO.ComponentIssueNo = dataReader.GetString("issue_number");
            // The issue_factor column is read twice: as text into ComponentFormula here and as a
            // double into IssueFactor below. Likewise, revision_number, issue_number and stage
            // each feed two properties.
            detailDTO.ComponentFormula = dataReader.GetString("issue_factor");
            detailDTO.ComponentReference = dataReader.GetString("drawing_number");
            detailDTO.ComponentRevisionNumber = dataReader.GetString("revision_number");
            detailDTO.DecimalPlaces = dataReader.GetString("decimal_places");
            detailDTO.ComponentDescription = dataReader.GetString("description");
            detailDTO.ExpiryDate = dataReader.GetDate("expiry_date");
            detailDTO.IssueFactor = dataReader.GetDouble("issue_factor");
            detailDTO.IssueNumber = dataReader.GetString("issue_number");
            detailDTO.Kind = dataReader.GetString("kind");
            detailDTO.PercentageBOM = dataReader.GetDouble("percentage_bom");
            detailDTO.ProductCode = dataReader.GetString("product_code");
            detailDTO.QtyPercentageBOM = dataReader.GetDouble("qty_percentage_bom");
            detailDTO.RevisionNumber = dataReader.GetString("revision_number");
            detailDTO.RouteSequenceNumber = dataReader.GetString("route_sequence_no");
            detailDTO.ScrapPercentage = dataReader.GetDouble("scrap_percentage");
            detailDTO.SequenceNumber = dataReader.GetString("sequence_number");
            detailDTO.Spare = dataReader.GetString("spare");
            detailDTO.Spare_1 = dataReader.GetDouble("spare_1");
            detailDTO.Spare_2 = dataReader.GetDouble("spare_2");
            detailDTO.Spare_3 = dataReader.GetDouble("spare_3");
            detailDTO.Spare_4 = dataReader.GetDouble("spare_4");
            detailDTO.Stage = dataReader.GetString("stage");
            detailDTO.UnitWeight = dataReader.GetDouble("unit_weight");

            // Only a non-zero usage_quantity is copied. A stored zero leaves UsageQuantity as the
            // newly constructed DTO set it, rather than setting it to zero.
            if (dataReader.GetDouble("usage_quantity") != 0)
            {
                detailDTO.UsageQuantity = dataReader.GetDouble("usage_quantity");
            }

            detailDTO.ScrapPercentage = dataReader.GetDouble("scrap_percentage");
            return detailDTO;
        }
    }
}
