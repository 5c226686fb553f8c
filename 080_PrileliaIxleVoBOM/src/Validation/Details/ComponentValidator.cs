/*
 * Validates a BOM detail line and fills in missing fields according to its line type. Stock lines
 * are looked up through StockDAO, special material lines through SpecialMaterialDAO, and comment
 * lines have their quantity fields cleared. After that pass, every non-comment line must have a
 * positive usage quantity when one is given, and a non-zero BOM percentage. Helpers that complete
 * set the percentage to 100. A stock lookup that fails or returns early, or a failed special
 * material lookup, leaves the percentage as loaded, so a zero there surfaces as
 * InvalidPercentageBOM.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Common.Types;
using Prilelia.IxleVo.Distribution.Common.Data.ST;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types;
using Prilelia.IxleVo.Finance.Types.BOM;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.IxleVo.BOM.Validation.Details
{
    public class ComponentValidator : SEDTOValidatorNew<BOMDetailDTO>
    {
        public IStockDAO StockDAO { get; set; }

        public ISpecialMaterialDAO SpecialMaterialDAO { get; set; }

        protected override bool InternalValidate(BOMDetailDTO objectToValidate)
        {
            // The helpers' boolean results are discarded; they report problems only through
            // AddMessage. The return value rests on the two checks that follow, and other line
            // types pass through the switch unchanged.
            switch (objectToValidate.LineType)
            {
                case EnumLineType.ST: GetComponentProductDetails(objectToValidate); break;
                case EnumLineType.SM: GetSpecialMaterialDetails(objectToValidate); break;
                case EnumLineType.CM: SetCommentDetails(objectToValidate); break;
            };

            // A null quantity passes; only a supplied value of zero or less fails, e.g. -1.
            if (objectToValidate.LineType != EnumLineType.CM && objectToValidate.UsageQuantity.HasValue && objectToValidate.UsageQuantity.Value <= 0)
            {
                AddMessage("InvalidQuantity");
                return false;
            }

            // Comment lines are exempt because SetCommentDetails sets their percentage to 0.
            if (objectToValidate.LineType != EnumLineType.CM && objectToValidate.PercentageBOM == 0)
            {
                AddMessage("InvalidPercentageBOM");
                return false;
            }

            return true;
        }

        private bool GetComponentProductDetails(BOMDetailDTO detail)
        {
            // A component may not be the assembly itself, matched on both warehouse and product
            // code.
            if (detail.ComponentWarehouse == detail.AssemblyWarehouse &&
                detail.ComponentCode == detail.ProductCode)
            {
                AddMessage("InvalidComponentProduct", detail.ComponentWarehouse, detail.ComponentCode);
                return false;
            }

            List<string> products = new List<string>();
            string warehouse = string.Empty;
            if (detail.ComponentWarehouse != null)
            {
                // Stock keys use a two-character warehouse prefix, so "A" becomes "A " before the
                // component code is appended.
                warehouse = detail.ComponentWarehouse.PadRight(2);
            }

            // This comparison uses the unpadded warehouse and returns before any lookup or default
            // filling.
            if (detail.ComponentWarehouse == "d")
            {
                return true;
            }

            products.Add(warehouse + detail.ComponentCode);
            var result = StockDAO.GetData(products).ToList();
            // With a warehouse given, the stock record must exist. With none, a missing record is
            // accepted and nothing is filled in.
            if (!string.IsNullOrWhiteSpace(warehouse))
            {
                if (result.Count == 0 || result[0] == null)
                {
                    AddMessage("InvalidComponentProduct", detail.ComponentWarehouse, detail.ComponentCode);
                    return false;
                }
            }
            else if (result.Count == 0 || result[0] == null)
            {
                return true;
            }

            if (string.IsNullOrWhiteSpace(detail.ComponentDescription))
            {
                // The BMHEADDESC setting chooses the long or short stock description; only a blank
                // description is replaced.
                if (SageConfig.GetString("BMHEADDESC") == "LONG")
                {
                    detail.ComponentDescription = result[0].LongDescription;
                }
                else
                {
                    detail.ComponentDescription = result[0].Description;
                }
            }

            if (string.IsNullOrWhiteSpace(detail.ComponentUnit))
            {
                detail.ComponentUnit = result[0].UnitCode;
            }

            if (!detail.UnitWeight.HasValue)
            {
                detail.UnitWeight = result[0].Weight;
            }

            // Decimal places fall back to the STQTYDEC setting when the stock record has none.
            if (string.IsNullOrWhiteSpace(result[0].QuantityDecimalPlaces))
            {
                detail.DecimalPlaces = SageConfig.GetString("STQTYDEC");
            }
            else
            {
                detail.DecimalPlaces = result[0].QuantityDecimalPlaces;
            }

            detail.PercentageBOM = (double?)100.0;
            return true;
        }

        private bool GetSpecialMaterialDetails(BOMDetailDTO detail)
        {
            // The special material table is queried by code only, and only when a component
            // warehouse is given. With none, the line still gets the defaults below.
            if (!string.IsNullOrWhiteSpace(detail.ComponentWarehouse))
            {
                var result = SpecialMaterialDAO.GetSpecialMaterials(new List<string> { detail.ComponentCode }).FirstOrDefault();
                if (result == null)
                {
                    AddMessage("InvalidComponentCode", detail.ComponentCode);
                    return false;
                }

                if (string.IsNullOrWhiteSpace(detail.ComponentDescription))
                {
                    if (SageConfig.GetString("BMHEADDESC") == "LONG")
                    {
                        detail.ComponentDescription = result.LongDescription;
                    }
                    else
                    {
                        detail.ComponentDescription = result.Description;
                    }
                }

                if (string.IsNullOrWhiteSpace(detail.ComponentUnit))
                {
                    detail.ComponentUnit = result.UnitDescription;
                }
            }

            if (!detail.UnitWeight.HasValue)
            {
                detail.UnitWeight = 0.0;
            }

            detail.DecimalPlaces = SageConfig.GetString("STQTYDEC");
            detail.PercentageBOM = (double?)100.0;
            return true;
        }

        private void SetCommentDetails(BOMDetailDTO detail)
        {
            detail.UsageQuantity = 0.0;
            detail.ComponentUnit = null;
            detail.ComponentFormula = "0";
            detail.ComponentReference = null;
            detail.IssueNumber = null;
            detail.ComponentStage = null;
            detail.DecimalPlaces = "0";
            detail.PercentageBOM = 0.0;
            detail.UnitWeight = 0.0;
        }

    }
}
