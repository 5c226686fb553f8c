/*
 * Reads and writes bill-of-materials headers and lines in two tables. Line rows are tied to their
 * header by assembly warehouse plus product code. Each query builds positional "?" parameters,
 * passes its SQL through ConvertParameterString, and maps rows with row mappers. GetData merges
 * header and line rows into header DTOs through one dictionary shared across query batches. Insert
 * writes the header and then each line, and each line takes its key from the parent header. Delete
 * and GetDeletedDetails work on the same warehouse and product key.
 */
using Prilelia.API.Common;
using Prilelia.API.Framework.Data;
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common.Data;
using Prilelia.IxleVo.Common.Types;
using Prilelia.IxleVo.Distribution.Common.Data;
using Prilelia.IxleVo.Distribution.Common.Data.ST;
using Prilelia.IxleVo.Distribution.Types;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types;
using Prilelia.IxleVo.Finance.Types.BOM;
using Spring.Data;
using Spring.Data.Common;
using Spring.Data.Generic;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.Serialization;
using System.Text;

namespace Prilelia.IxleVo.BOM
{
    public class BOMDAO : SageBaseDAO, IBOMDAO
    {
        /// <summary>
        /// Supplies the stock records used by GetComponentProductDetails, so it must be set before
        /// that method is called.
        /// </summary>
        [IgnoreDataMember]
        public IStockDAO StockDAO;

        public BOMDAO() : base(SageModules.Distribution) { }

        protected string HeaderTableName
        {
            get { return FullTableName("bmasshm"); }
        }

        protected string DetailTableName
        {
            get { return FullTableName("bmassdm"); }
        }

        /// <summary>
        /// Returns one header DTO per bill whose trimmed warehouse-plus-product key matches a
        /// StockCode in codes, with its lines attached by BOMHeaderMapper. Codes are queried in the
        /// groups that codes.Split(200) yields, each group with its own parameter set. All groups
        /// feed the same dictionary, so the result holds the headers from every group.
        /// </summary>
        public List<BOMHeaderDTO> GetData( List<StockCodeBrowseDTO> codes)
        {
            Dictionary<string, BOMHeaderDTO> headers = new Dictionary<string, BOMHeaderDTO>();

            foreach (var splitCodes in codes.Split(200))
            {
                IDbParametersBuilder builder = CreateDbParametersBuilder();
                // One string parameter per code, named code0, code1 and so on; the numbering
                // restarts for each group.
                for (int n = 0; n < splitCodes.Count; n++)
                    builder.Create().Name("code" + n).Type(DbType.String);
                IDbParameters codeParams = builder.GetParameters();
                // A null StockCode is sent as an empty string.
                for (int n = 0; n < splitCodes.Count; n++)
                    codeParams.SetValue("code" + n, splitCodes[n].StockCode ?? string.Empty);

                // One "?" per code: three codes give "?,?,?", matching the parameters in order.
                var codesString = string.Join(",", splitCodes.Select(c => { return "?"; }));
                // The aliases keep the header drawing number apart from the line drawing number
                // and line description, because both tables have drawing_number and description
                // columns. The left join still returns a header that has no lines, as a single
                // row. Ordering by key and then sequence_number brings each bill's lines together
                // in line order. The trimmed concatenation is compared, so StockCode must be
                // warehouse followed by product: warehouse "01" with product "WIDGET  " matches
                // "01WIDGET".
                var sql = "select drawingNumber=bm.drawing_number, componentref=bd.drawing_number,componentDescription=bd.description,bd.*, bm.* " +
                          "from " + this.HeaderTableName + " bm " +
                         " left join " + DetailTableName + " bd on bm.warehouse + bm.product_code = bd.assembly_warehouse + bd.product_code " +
                          " where rtrim(bm.warehouse + bm.product_code) in (" + codesString.ToString() + ") " +
                          " order by bm.warehouse + bm.product_code, bd.sequence_number";
                sql = ConvertParameterString(sql, codeParams);

                // The query's return value is discarded; results reach the caller only through the
                // headers dictionary that the mapper fills.
                AdoTemplate.QueryWithRowMapper(CommandType.Text, sql, new BOMHeaderMapper(headers, 
                                                                                          new BOMDetailMapper()
                                                                                         ), codeParams);
            }

            // Dictionary value order is not guaranteed, so callers should not rely on the SQL
            // ordering for the order of headers.
            return headers.Values.ToList();
        }

        /// <summary>
        /// Maps every row of the unit table to a code and long-description pair through
        /// UnitsMapper.
        /// </summary>
        public List<CodeAndNameDTO> GetUnits()
        {
            string sqlCmd = "select unit_code, long_desc from " + this.FullTableName("stunitdm");

            return AdoTemplate.QueryWithRowMapper<CodeAndNameDTO>(CommandType.Text, sqlCmd, new UnitsMapper()).ToList();
        }

        /// <summary>
        /// Writes the header row first, then one row per line in list order, with a fresh parameter
        /// set and SQL string for each row. Nothing here checks for an existing row, so a caller
        /// replacing a bill deletes it first, as BOMAPI.SaveList does for items that are not new.
        /// </summary>
        public void Insert(BOMHeaderDTO bomItem)
        {
            IDbParameters params1 = CreateHeaderParameters();
            var addnewItemSQL = ConvertParameterString(HeaderInsertSQL(), params1);
            SetHeaderParameters(params1, bomItem);
            // The result of ExecuteScalar is not used; the call only runs the insert.
            this.AdoTemplate.ExecuteScalar(CommandType.Text, addnewItemSQL, params1);

            foreach (BOMDetailDTO det in bomItem.BOMDetailList)
            {
                // Must come before SetDetailParameters, which reads the line's assembly warehouse
                // and product code from this header.
                det.BOMHeaderDTO = bomItem;

                IDbParameters paramsDet = CreateDetailParameters();
                var addnewDetailSQL = ConvertParameterString(DetailInsertSQL(), paramsDet);
                SetDetailParameters(paramsDet, det);
                this.AdoTemplate.ExecuteScalar(CommandType.Text, addnewDetailSQL, paramsDet);
            }
        }

        /// <summary>
        /// Fills parameters by name, so each name must match one created in CreateHeaderParameters,
        /// including the capitalised "Warehouse". Every value passes through GetValueOrDefault
        /// before it is bound.
        /// </summary>
        protected void SetHeaderParameters(IDbParameters headerParams, BOMHeaderDTO dto)
        {

            headerParams.SetValue("alpha_code", dto.AlphaCode.GetValueOrDefault());
            headerParams.SetValue("batch_size", (dto.BatchSize.GetValueOrDefault()));
            headerParams.SetValue("decimal_places", dto.DecimalPlaces.GetValueOrDefault());
            headerParams.SetValue("description", dto.Description.GetValueOrDefault());
            headerParams.SetValue("drawing_number", dto.DrawingNumber.GetValueOrDefault());
            headerParams.SetValue("instruction1", dto.Instruction1.GetValueOrDefault());
            headerParams.SetValue("instruction2", dto.Instruction2.GetValueOrDefault());
            headerParams.SetValue("instruction3", dto.Instruction3.GetValueOrDefault());
            headerParams.SetValue("instruction4", dto.Instruction4.GetValueOrDefault());
            headerParams.SetValue("next_circuit_no", (dto.NextCircuitNumber.GetValueOrDefault()));
            headerParams.SetValue("phantom_assembly", dto.PhantomAssembly.GetValueOrDefault());
            headerParams.SetValue("product_code", dto.Product.GetValueOrDefault());
            headerParams.SetValue("reject_percent", (dto.RejectPercent.GetValueOrDefault()));
            headerParams.SetValue("revision", dto.RevisionNumber.GetValueOrDefault());
            headerParams.SetValue("revision_date", (dto.RevisionDate.GetValueOrDefault()));
            headerParams.SetValue("second_drawing_ref", dto.SecondDrawingNumber.GetValueOrDefault());
            headerParams.SetValue("second_revision", dto.SecondRevisionNumber.GetValueOrDefault());
            headerParams.SetValue("security_class", dto.SecurityClass.GetValueOrDefault());
            headerParams.SetValue("security_reference", dto.SecurityReference.GetValueOrDefault());
            headerParams.SetValue("spare", dto.Spare.GetValueOrDefault());
            headerParams.SetValue("spare_1", (dto.Spare_1.GetValueOrDefault()));
            headerParams.SetValue("spare_2", (dto.Spare_2.GetValueOrDefault()));
            headerParams.SetValue("spare_3", (dto.Spare_3.GetValueOrDefault()));
            headerParams.SetValue("spare_4", (dto.Spare_4.GetValueOrDefault()));
            headerParams.SetValue("unit_description", dto.Unit.GetValueOrDefault());
            headerParams.SetValue("Warehouse", dto.Warehouse.GetValueOrDefault());
        }
        /// <summary>
        /// Needs dto.BOMHeaderDTO to be set: the key columns assembly_warehouse and product_code
        /// come from the parent header, not from the line.
        /// </summary>
        protected void SetDetailParameters(IDbParameters detailParams, BOMDetailDTO dto)
        {

            detailParams.SetValue("assembly_warehouse", dto.BOMHeaderDTO.Warehouse.GetValueOrDefault());
            detailParams.SetValue("bkflush_indicator", dto.BkflushIndicator.GetValueOrDefault());
            detailParams.SetValue("circuit_number", (dto.CircuitNumber.GetValueOrDefault()));
            detailParams.SetValue("component_code", dto.ComponentCode.GetValueOrDefault());
            detailParams.SetValue("component_unit", dto.ComponentUnit.GetValueOrDefault());
            detailParams.SetValue("component_whouse", dto.ComponentWarehouse.GetValueOrDefault());
            detailParams.SetValue("decimal_places", dto.DecimalPlaces.GetValueOrDefault());
            detailParams.SetValue("description", dto.ComponentDescription.GetValueOrDefault());
            detailParams.SetValue("drawing_number", dto.ComponentReference.GetValueOrDefault());
            detailParams.SetValue("expiry_date", (dto.ExpiryDate.GetValueOrDefault()));
            detailParams.SetValue("issue_factor", (dto.IssueFactor.GetValueOrDefault()));
            detailParams.SetValue("issue_number", dto.ComponentIssueNo.GetValueOrDefault());

            // Any line type other than Subassembly or MarkerorRemark is stored as "P", the same
            // code used for Product.
            switch (dto.LineType)
            {
                case EnumLineType.Product: detailParams.SetValue("kind", "P"); break;
                case EnumLineType.Subassembly: detailParams.SetValue("kind", "S"); break;
                case EnumLineType.MarkerorRemark: detailParams.SetValue("kind", "C"); break;
                default: detailParams.SetValue("kind", "P"); break;
            }

            detailParams.SetValue("percentage_bom", dto.PercentageBOM.GetValueOrDefault());
            detailParams.SetValue("product_code", dto.BOMHeaderDTO.Product.GetValueOrDefault());
            // These two are constants rather than line values: qty_percentage_bom is always 0 and
            // route_sequence_no is always empty.
            detailParams.SetValue("qty_percentage_bom", (0));
            detailParams.SetValue("revision_number", dto.ComponentRevisionNumber.GetValueOrDefault());
            detailParams.SetValue("route_sequence_no", "");
            detailParams.SetValue("scrap_percentage", (dto.ScrapPercentage.GetValueOrDefault()));
            detailParams.SetValue("sequence_number", dto.SequenceNumber.GetValueOrDefault());
            detailParams.SetValue("spare", dto.Spare.GetValueOrDefault());
            detailParams.SetValue("spare_1", (dto.Spare_1.GetValueOrDefault()));
            detailParams.SetValue("spare_2", (dto.Spare_2.GetValueOrDefault()));
            detailParams.SetValue("spare_3", (dto.Spare_3.GetValueOrDefault()));
            detailParams.SetValue("spare_4", (dto.Spare_4.GetValueOrDefault()));
            detailParams.SetValue("spare_5", (dto.Spare_5.GetValueOrDefault()));
            detailParams.SetValue("stage", dto.ComponentStage.GetValueOrDefault());
            detailParams.SetValue("unit_weight", dto.UnitWeight.GetValueOrDefault());
            detailParams.SetValue("usage_quantity", (dto.UsageQuantity.GetValueOrDefault()));

        }

        /// <summary>
        /// The placeholders are positional, so column order decides which value fills each "?".
        /// CreateHeaderParameters creates its parameters in the same order, so a new column needs
        /// its parameter added at the same position.
        /// </summary>
        protected string HeaderInsertSQL()
        {
            return "INSERT INTO " + this.HeaderTableName +
                "(alpha_code,batch_size,decimal_places,description,drawing_number,instructions1,instructions2,instructions3,instructions4,next_circuit_no,phantom_assembly,product_code,reject_percent,revision,revision_date,second_drawing_ref,second_revision,security_class,security_reference,spare,spare_1,spare_2,spare_3,spare_4,unit_description,warehouse) VALUES " +
                "(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)";
        }

        /// <summary>
        /// Follows the same positional rule as the header insert: the column list and
        /// CreateDetailParameters keep one order.
        /// </summary>
        protected string DetailInsertSQL()
        {
            return "INSERT INTO " + this.DetailTableName +
                " (assembly_warehouse,bkflush_indicator,circuit_number,component_code,component_unit,component_whouse,decimal_places,description,drawing_number,expiry_date,issue_factor,issue_number,kind,percentage_bom,product_code,qty_percentage_bom,revision_number,route_sequence_no,scrap_percentage,sequence_number,spare,spare_1,spare_2,spare_3,spare_4,spare_5,stage,unit_weight,usage_quantity) VALUES" +
                "(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)";
        }

        /// <summary>
        /// Types and sizes are fixed per column: Warehouse is a two-character string and batch_size
        /// is a double. Values are bound later by SetHeaderParameters.
        /// </summary>
        protected IDbParameters CreateHeaderParameters()
        {

            IDbParametersBuilder builder = CreateDbParametersBuilder();

            builder.Create().Name("alpha_code").Type(DbType.String).Size(10);
            builder.Create().Name("batch_size").Type(DbType.Double);
            builder.Create().Name("decimal_places").Type(DbType.String).Size(4);
            builder.Create().Name("description").Type(DbType.String).Size(40);
            builder.Create().Name("drawing_number").Type(DbType.String).Size(20);
            builder.Create().Name("instruction1").Type(DbType.String).Size(30);
            builder.Create().Name("instruction2").Type(DbType.String).Size(30);
            builder.Create().Name("instruction3").Type(DbType.String).Size(30);
            builder.Create().Name("instruction4").Type(DbType.String).Size(30);
            builder.Create().Name("next_circuit_no").Type(DbType.Int32);
            builder.Create().Name("phantom_assembly").Type(DbType.String).Size(1);
            builder.Create().Name("product_code").Type(DbType.String).Size(20);
            builder.Create().Name("reject_percent").Type(DbType.Double);
            builder.Create().Name("revision").Type(DbType.String).Size(4);
            builder.Create().Name("revision_date").Type(DbType.Date);
            builder.Create().Name("second_drawing_ref").Type(DbType.String).Size(20);
            builder.Create().Name("second_revision").Type(DbType.String).Size(4);
            builder.Create().Name("security_class").Type(DbType.String).Size(1);
            builder.Create().Name("security_reference").Type(DbType.String).Size(10);
            builder.Create().Name("spare").Type(DbType.String).Size(14);
            builder.Create().Name("spare_1").Type(DbType.Double);
            builder.Create().Name("spare_2").Type(DbType.Double);
            builder.Create().Name("spare_3").Type(DbType.Double);
            builder.Create().Name("spare_4").Type(DbType.Double);
            builder.Create().Name("unit_description").Type(DbType.String).Size(10);
            builder.Create().Name("Warehouse").Type(DbType.String).Size(2);

            return builder.GetParameters();
        }
        /// <summary>
        /// Built fresh for every line in Insert, so no values carry over from the previous line.
        /// </summary>
        protected IDbParameters CreateDetailParameters()
        {
            IDbParametersBuilder builder = CreateDbParametersBuilder();

            builder.Create().Name("assembly_warehouse").Type(DbType.String).Size(2);
            builder.Create().Name("bkflush_indicator").Type(DbType.String).Size(10);
            builder.Create().Name("circuit_number").Type(DbType.Int32);
            builder.Create().Name("component_code").Type(DbType.String).Size(20);
            builder.Create().Name("component_unit").Type(DbType.String).Size(10);
            builder.Create().Name("component_whouse").Type(DbType.String).Size(2);
            builder.Create().Name("decimal_places").Type(DbType.String).Size(1);
            builder.Create().Name("description").Type(DbType.String).Size(40);
            builder.Create().Name("drawing_number").Type(DbType.String).Size(3);
            builder.Create().Name("expiry_date").Type(DbType.Date);
            builder.Create().Name("issue_factor").Type(DbType.Double);
            builder.Create().Name("issue_number").Type(DbType.String).Size(4);
            builder.Create().Name("kind").Type(DbType.String).Size(1);
            builder.Create().Name("percentage_bom").Type(DbType.Double);
            builder.Create().Name("product_code").Type(DbType.String).Size(20);
            builder.Create().Name("qty_percentage_bom").Type(DbType.Double);
            builder.Create().Name("revision_number").Type(DbType.String).Size(1);
            builder.Create().Name("route_sequence_no").Type(DbType.String).Size(1);
            builder.Create().Name("scrap_percentage").Type(DbType.Double);
            builder.Create().Name("sequence_number").Type(DbType.String).Size(4);
            builder.Create().Name("spare").Type(DbType.String).Size(14);
            builder.Create().Name("spare_1").Type(DbType.Double);
            builder.Create().Name("spare_2").Type(DbType.Double);
            builder.Create().Name("spare_3").Type(DbType.Double);
            builder.Create().Name("spare_4").Type(DbType.Double);
            builder.Create().Name("spare_5").Type(DbType.Double);
            builder.Create().Name("stage").Type(DbType.String).Size(4);
            builder.Create().Name("unit_weight").Type(DbType.Double);
            builder.Create().Name("usage_quantity").Type(DbType.Double);

            return builder.GetParameters();
        }

        /// <summary>
        /// A null warehouse or product is bound as an empty string rather than as a null parameter.
        /// </summary>
        private IDbParameters CreateKeyParameters(string warehouse, string product)
        {
            IDbParametersBuilder builder = CreateDbParametersBuilder();
            builder.Create().Name("warehouse").Type(DbType.String);
            builder.Create().Name("product_code").Type(DbType.String);
            IDbParameters keyParams = builder.GetParameters();
            keyParams.SetValue("warehouse", warehouse ?? string.Empty);
            keyParams.SetValue("product_code", product ?? string.Empty);
            return keyParams;
        }

        /// <summary>
        /// Returns the revision of the header whose warehouse and product match exactly. When no
        /// row matches, ExecuteScalar yields null, which is returned as is.
        /// </summary>
        public string GetCurrentRevisionNumber(string warhouse, string product)
        {

            IDbParameters keyParams = CreateKeyParameters(warhouse, product);
            var sqlCmd = "select revision from " + this.HeaderTableName
               + " where warehouse = ? and product_code = ?";
            sqlCmd = ConvertParameterString(sqlCmd, keyParams);

            return (string)AdoTemplate.ExecuteScalar(CommandType.Text, sqlCmd, keyParams);
        }

        /// <summary>
        /// Fills the header from its stock record only when a stock row exists and Description is
        /// still null. Otherwise the header comes back unchanged. The same instance is modified and
        /// returned.
        /// </summary>
        public BOMHeaderDTO GetComponentProductDetails(BOMHeaderDTO header)
        {
            // Takes the first stock row, or null when no stock record matches.
            var stck = this.StockDAO.GetData(header.Warehouse, header.Product).FirstOrDefault();
            if (stck != null && header.Description == null)
            {
                // The BMHEADDESC setting picks the source: "LONG" uses the long description, and
                // any other value uses the short one.
                if (SageConfig.GetString("BMHEADDESC") == "LONG")
                    header.Description = stck.LongDescription;
                else
                    header.Description = stck.Description;

                header.AlphaCode = stck.Alpha;
                header.Unit = stck.UnitCode;

                // A stock item without its own quantity decimal places falls back to the STQTYDEC
                // setting.
                if(stck.QuantityDecimalPlaces != null)
                    header.DecimalPlaces = stck.QuantityDecimalPlaces;
                else
                    header.DecimalPlaces = SageConfig.GetString("STQTYDEC");

                header.DrawingNumber = stck.DrawingNumber;
            }
            return header;
        }


        /// <summary>
        /// Deletes the header and then its lines by trailing-space-trimmed key; it returns false
        /// when either delete throws.
        /// </summary>
        public bool Delete(string warehouse, string product)
        {

            // The two commands get separate parameter sets, and both use the key with trailing
            // spaces removed, so "WIDGET   " becomes "WIDGET". TrimEnd runs before the try, so a
            // null warehouse or product throws instead of returning false.
            IDbParameters headerKeyParams = CreateKeyParameters(warehouse.TrimEnd(), product.TrimEnd());
            IDbParameters detailKeyParams = CreateKeyParameters(warehouse.TrimEnd(), product.TrimEnd());
            string sql = ConvertParameterString(string.Format("delete from {0} where warehouse = ? and product_code = ? ", HeaderTableName), headerKeyParams);
            string sqlDetail = ConvertParameterString(string.Format("delete from {0} where assembly_warehouse = ? and product_code = ? ", DetailTableName), detailKeyParams);
            try
            {
                // The header is deleted first, so a failure on the lines delete returns false
                // after the header delete has already run.
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sql, headerKeyParams);
                AdoTemplate.ExecuteNonQuery(CommandType.Text, sqlDetail, detailKeyParams);
            }
            catch (Exception)
            {
                return false;
            }

            return true;

        }

        /// <summary>
        /// Returns, joined by commas, the component codes of stored lines that no incoming line
        /// shares, or an empty string when none are missing. For example, stored A, B and C checked
        /// against incoming A, C and D give "B".
        /// </summary>
        public string GetDeletedDetails(BOMHeaderDTO header)
        {
            string concat = string.Empty;

            IDbParameters keyParams = CreateKeyParameters(header.Warehouse, header.Product);
            var sqlCmd = "select componentref=drawing_number, * from " + this.DetailTableName
                + " where assembly_warehouse = ? and product_code = ?";
            sqlCmd = ConvertParameterString(sqlCmd, keyParams);
            // The alias mirrors GetData, so BOMDetailMapper sees the same componentref column
            // here.
            var detailsFromDB = AdoTemplate.QueryWithRowMapper<BOMDetailDTO>(CommandType.Text, sqlCmd, new BOMDetailMapper(), keyParams).ToList();

            // Every stored line is compared, so a removal offset by an equal number of additions
            // is still reported.
            if(detailsFromDB.Count() > 0)
            {
                foreach (var det in detailsFromDB)
                {
                    if(header.BOMDetailList.Where(x=>x.ComponentCode == det.ComponentCode).FirstOrDefault() == null)
                    {
                        // Blank stored codes are left out, and a code stored on two missing lines
                        // is listed twice.
                        if (!string.IsNullOrWhiteSpace(det.ComponentCode))
                            concat += det.ComponentCode + ",";
                    }

                }

                // Drops only the final separator, so "B,E," becomes "B,E".
                if (concat.Length > 0)
                    concat = concat.Remove(concat.Length - 1, 1); //remove last comma

            }

            return concat;
        }
    }

    internal class UnitsMapper : IRowMapper<CodeAndNameDTO>
    {

        public CodeAndNameDTO MapRow(IDataReader reader, int rowNum)
        {
            // The reader must be a NullMappingDataReader for this cast to succeed; any other
            // reader type throws InvalidCastException.
            NullMappingDataReader dc = (NullMappingDataReader)reader;

            CodeAndNameDTO dto = new CodeAndNameDTO();

            // Code comes from unit_code and Name from long_desc, the two columns selected by
            // GetUnits.
            dto.Code = dc.GetString("unit_code");
            dto.Name = dc.GetString("long_desc");

            return dto;
        }
    }
}
