/*
 * Stock browse service that passes stock queries, unit lookups and warehouse lookups to two
 * injected DAOs. Analysis code values are read directly from Sage's analysis code mapping for the
 * stock item class. The base stock column metadata, including a custom BOM Type column, is built
 * once into a static cache shared by all instances. The POP and SOP variants copy that base list,
 * append their own tax and nominal columns, and cache the result per instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.Browse;
using Sage.MMS.View.Data.Stock;
using Sage.Accounting.Common;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    public class STBrowseServices : BrowseServicesBase, ISTBrowseServices
    {
        private IWarehouseSDAO _warehouseSDAO;
        private readonly IStockSDAO _stockSDAO;
        /// <summary>
        /// Used as the lookup key for the stock item analysis code mappings. The field is public,
        /// static and writable, so changing it affects every instance.
        /// </summary>
        public static string StockItemClassName = "Sage.Accounting.Stock.StockItem";

        public STBrowseServices(IWarehouseSDAO warehouseSDAO, IStockSDAO stockSDAO)
        {
            _warehouseSDAO = warehouseSDAO ?? throw new ArgumentNullException(nameof(warehouseSDAO));
            _stockSDAO = stockSDAO ?? throw new ArgumentNullException(nameof(stockSDAO));
        }

        public List<object> StockByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _stockSDAO.StockByFieldsAsObjects(dataArgs);
        }

        public List<CodeAndNameDTO> GetStockItemUnits(string stockCode)
        {
            CheckLicence();
            return _stockSDAO.GetStockUnits(stockCode);
        }

        public List<CodeAndNameDTO> GetWarehouses(string stockCode)
        {
            CheckLicence();
            return _warehouseSDAO.Warehouses(stockCode);
        }

        public List<CodeAndNameDTO> GetWarehouses()
        {
            CheckLicence();
            return _warehouseSDAO.Warehouses();
        }

        public List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            // Accepts only 1 to 20 inclusive. An index such as 0 or 21 throws before the mapping
            // collection is read.
            if (index > 20 || index < 1) throw new Exception("Invalid analysis code index");

            var codesCollections = AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(StockItemClassName);
            // Converts the 1-based index to a zero-based position: index 1 reads element 0, and
            // index 20 reads element 19.
            var mapped = codesCollections[index - 1];

            // Every entry carries the analysis code's own name as Code and one of its values as
            // Name. For example, a code named Colour with values Red and Blue gives (Colour, Red)
            // and (Colour, Blue).
            return mapped.AnalysisCode.Values.Cast<AnalysisCodeValue>().Select(item => new CodeAndNameDTO(
                mapped.AnalysisCode.Name,
                item.Value)).ToList();
        }

        /// <summary>
        /// Static, so a single built list is shared by every instance of the class.
        /// </summary>
        private static List<BrowseMetadata> _stockMetadata = null;

        public List<BrowseMetadata> GetStockMetadata()
        {
            return GetStockMetadataFunc();
        }

        public static List<BrowseMetadata> GetStockMetadataFunc()
        {
            if (_stockMetadata != null) return _stockMetadata;
            // Maps the BomType schema field to StockAdditionalBrowseData, which supplies the
            // metadata for that column.
            var customFields = new Dictionary<string, Func<object, BrowseMetadata>>
            {
                { StockItemSchema.BomType, StockAdditionalBrowseData }
            };
            // Assigning and returning in one expression stores the materialised list, so later
            // calls take the early return above.
            return _stockMetadata = new MetadataProvider()
                .GetMetadata(new StockItemsView(), new[] { StockItemSchema.Code, StockItemSchema.Name }, true, null, customFields)
                .ToList();
        }

        private static BrowseMetadata StockAdditionalBrowseData(object obj)
        {
            // Metadata is produced only when the key's string form equals the BomType field. The
            // ?? "" on both sides makes null strings compare as empty. The obj argument must be
            // non-null, because ToString is called on it.
            if ((obj.ToString() ?? "") == (StockItemSchema.BomType ?? ""))
            {
                return new BrowseMetadata
                {
                    Name = StockItemSchema.BomType,
                    FriendlyName = "BOM Type",
                    DataType = typeof(string).ToString(),
                    Category = "BOM"
                };
            }

            // Any other key yields null.
            return null;
        }

        private List<BrowseMetadata> _popStockMetadata;
        public List<BrowseMetadata> GetPOPStockMetadata()
        {
            if (_popStockMetadata != null) return _popStockMetadata;
            // ToList copies the shared static list, so the columns appended below do not alter
            // GetStockMetadata's result.
            var popMetadata = GetStockMetadataFunc().ToList();
            // Columns are appended after the base stock columns. The first two add tax codes, and
            // the last three add the stock nominal code, department and cost centre.
            popMetadata.Add(new BrowseMetadata(StockItemSchema.TaxCode, "Short Tax Code"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.TaxCodeDescription, "Tax Code"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.StockNominalCode, "Stock Nominal Code"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.StockNominalDepartment, "Stock Department"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.StockNominalCostCentre, "Stock Cost Centre"));
            _popStockMetadata = popMetadata;
            return popMetadata;
        }

        private List<BrowseMetadata> _sopStockMetadata;
        public List<BrowseMetadata> GetSOPStockMetadata()
        {
            if (_sopStockMetadata != null) return _sopStockMetadata;
            // Copied like the POP variant, but the list built here ends with the sales nominal
            // code, department and cost centre instead of the stock ones.
            var popMetadata = GetStockMetadataFunc().ToList();
            popMetadata.Add(new BrowseMetadata(StockItemSchema.TaxCode, "Short Tax Code"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.TaxCodeDescription, "Tax Code"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.SalesNominalCode, "Sales Nominal Code"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.SalesNominalDepartment, "Sales Department"));
            popMetadata.Add(new BrowseMetadata(StockItemSchema.SalesNominalCostCentre, "Sales Cost Centre"));
            // Cached per instance, so later calls return this same list and skip rebuilding it.
            _sopStockMetadata = popMetadata;
            return popMetadata;
        }
    }
}
