/*
 * Folds the rows of a joined header-and-detail query into one BOMHeaderDTO per warehouse and
 * product, each with its list of details. The caller supplies a dictionary that persists across
 * rows. The first row for a key builds the header from header columns and stores it. Every row,
 * first or not, appends one detail that the injected detail mapper builds from the same row.
 * MapRow therefore returns the same header instance for each row of a group, so the per-row
 * results repeat headers, while the dictionary holds each header once.
 */
using System.Collections.Generic;
using System.Data;
using Prilelia.API.Framework.Data;
using Prilelia.IxleVo.Finance.Types.BOM;
using Spring.Data.Generic;

namespace Prilelia.IxleVo.BOM
{
    internal class BOMHeaderMapper : IRowMapper<BOMHeaderDTO>
    {
        /// <summary>
        /// Shared with the caller and filled in place; entries are keyed by warehouse followed by
        /// product code.
        /// </summary>
        private Dictionary<string, BOMHeaderDTO> _values;
        private readonly IRowMapper<BOMDetailDTO> _detailMapper;

        public BOMHeaderMapper(Dictionary<string, BOMHeaderDTO> values, IRowMapper<BOMDetailDTO> detailMapper)
        {
            _values = values;
            _detailMapper = detailMapper;
        }

        public BOMHeaderDTO MapRow(IDataReader reader, int rowNum)
        {
            NullMappingDataReader dataReader = (NullMappingDataReader)reader;
            string productCode = dataReader.GetString("product_code");
            // The key is a plain concatenation with no separator or padding, e.g. Warehouse "01"
            // and product "A100" give "01A100".
            string key = dataReader.GetString("Warehouse") + productCode;
            BOMHeaderDTO headerDTO;

            // Header columns are read only on the first row for a key. Later rows for that key
            // contribute details alone, so any differing header values on them are ignored.
            if (!_values.TryGetValue(key, out headerDTO))
            {
                headerDTO = new BOMHeaderDTO();
                headerDTO.AlphaCode = dataReader.GetString("alpha_code");
                headerDTO.BatchSize = dataReader.GetDouble("batch_size");
                headerDTO.DecimalPlaces = dataReader.GetString("decimal_places");
                headerDTO.Description = dataReader.GetString("description");
                headerDTO.DrawingNumber = dataReader.GetString("drawingNumber");
                headerDTO.Instruction1 = dataReader.GetString("instructions1");
                headerDTO.Instruction2 = dataReader.GetString("instructions2");
                headerDTO.Instruction3 = dataReader.GetString("instructions3");
                headerDTO.Instruction4 = dataReader.GetString("instructions4");
                headerDTO.NextCircuitNumber = dataReader.GetInteger("next_circuit_no");
                headerDTO.PhantomAssembly = dataReader.GetString("phantom_assembly");
                headerDTO.Product = dataReader.GetString("product_code");
                headerDTO.RejectPercent = dataReader.GetDouble("reject_percent");
                headerDTO.RevisionNumber = dataReader.GetString("revision");
                headerDTO.RevisionDate = dataReader.GetDate("revision_date");
                headerDTO.SecondDrawingNumber = dataReader.GetString("second_drawing_ref");
                headerDTO.SecondRevisionNumber = dataReader.GetString("second_revision");
                headerDTO.SecurityClass = dataReader.GetString("security_class");
                headerDTO.SecurityReference = dataReader.GetString("security_reference");
                headerDTO.Spare = dataReader.GetString("spare");
                headerDTO.Spare_1 = dataReader.GetDouble("spare_1");
                headerDTO.Spare_2 = dataReader.GetDouble("spare_2");
                headerDTO.Spare_3 = dataReader.GetDouble("spare_3");
                headerDTO.Spare_4 = dataReader.GetDouble("spare_4");
                headerDTO.Unit = dataReader.GetString("unit_description");
                headerDTO.Warehouse = dataReader.GetString("Warehouse");
                _values.Add(key, headerDTO);
            }

            // Runs for every row, so details are appended in row order and a header with N rows
            // ends up with N details.
            headerDTO.BOMDetailList.Add(MapDetail(headerDTO, reader, rowNum));
            return headerDTO;
        }

        private BOMDetailDTO MapDetail(BOMHeaderDTO headerDTO, IDataReader reader, int rowNum)
        {
            return _detailMapper.MapRow(reader, rowNum);
        }
    }
}
