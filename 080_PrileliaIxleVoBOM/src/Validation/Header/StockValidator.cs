/*
 * Requires a header product and warehouse, looks the product up in stock through StockDAO and
 * fills header fields from the first record returned. Description and alpha code are filled only
 * when blank, drawing number only when null, and decimal places only when the stock record has a
 * value. The unit is always overwritten with the stock unit code.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Common.Types;
using Prilelia.IxleVo.Distribution.Common.Data.ST;
using Prilelia.IxleVo.Distribution.Types.ST;
using Prilelia.IxleVo.Finance.Types;
using Prilelia.IxleVo.Finance.Types.BOM;
using System.Collections.Generic;

namespace Prilelia.IxleVo.BOM.Validation.Header
{
    public class StockValidator : SEDTOValidatorNew<BOMHeaderDTO>
    {
        public IStockDAO StockDAO { get; set; }

        protected override bool InternalValidate(BOMHeaderDTO objectToValidate)
        {
            bool result = true;

            if (!ValidateProductDetails(objectToValidate))
            {
                result = false;
            }

            return result;
        }

        private bool ValidateProductDetails(BOMHeaderDTO objectToValidate)
        {
            // If either field is blank, validation fails with one message before any lookup.
            if (string.IsNullOrWhiteSpace(objectToValidate.Product)
                || string.IsNullOrWhiteSpace(objectToValidate.Warehouse))
            {
                AddMessage("ProductWarehouseRequired");
                return false;
            }

            List<string> products = new List<string>();

            // Stock keys use a two-character warehouse prefix, e.g. warehouse "1" and product
            // "P100" give "1 P100".
            products.Add(objectToValidate.Warehouse.PadRight(2) + objectToValidate.Product);
            var result = System.Linq.Enumerable.ToList(StockDAO.GetData(products));

            if (result.Count == 0 || result[0] == null)
            {
                AddMessage("ProductNotFound", objectToValidate.Warehouse, objectToValidate.Product);
                return false;
            }

            if (string.IsNullOrWhiteSpace(objectToValidate.Description))
            {
                // The BMHEADDESC setting picks the long or short stock description.
                if (SageConfig.GetString("BMHEADDESC") == "LONG")
                {
                    objectToValidate.Description = result[0].LongDescription;
                }
                else
                {
                    objectToValidate.Description = result[0].Description;
                }
            }

            if (string.IsNullOrWhiteSpace(objectToValidate.AlphaCode))
            {
                objectToValidate.AlphaCode = result[0].Alpha;
            }

            objectToValidate.Unit = result[0].UnitCode;

            if (!string.IsNullOrWhiteSpace(result[0].QuantityDecimalPlaces))
            {
                objectToValidate.DecimalPlaces = result[0].QuantityDecimalPlaces;
            }
            // Checked against null rather than blank, so an empty drawing number supplied on the
            // header is kept.
            if (objectToValidate.DrawingNumber == null)
            {
                objectToValidate.DrawingNumber = result[0].DrawingNumber;
            }

            return true;
        }
    }
}
