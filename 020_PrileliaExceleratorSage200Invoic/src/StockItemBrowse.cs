/*
 * Provides a stock browse for order lines of type TOrderItem. It decides which line ranges count
 * as present on the sheet. It maps line properties to the stock columns that are copied in when an
 * item is picked, and it sets the default columns. Item code and description are handled as a
 * pair: if either range exists, both count as present. A blank description is filled from the
 * selected row's Name column. The view model always fetches the selected rows, using
 * StockDataServiceArgs with "None" for browsing and with the chosen codes for selection.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    public class StockItemBrowse<TOrderItem> : NewStockBrowse where TOrderItem : OrderStandardItemDTO
    {
        /// <summary>
        /// Passes getDataFunc to the base twice, so browsing and fetching the selected rows use the
        /// same source.
        /// </summary>
        public StockItemBrowse(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
            Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams exceleratorBaseParams,
            string settingsFileName) : base(getDataFunc, metadataFunc, getDataFunc, exceleratorBaseParams, settingsFileName)
        {
            // Both constructors install the same sheet check, so the choice of constructor changes
            // only the selected-data source.
            IsRangeOnSheetFunc = InternalIsRangeOnSheetFunc;
        }

        public StockItemBrowse(
            Func<BrowseGetDataArgs, List<object>> getDataFunc,
            Func<List<DTO.Base.MetaData.BrowseMetadata>> metadataFunc,
            Func<BrowseGetDataArgs, List<object>> getSelDataFunc,
            Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams exceleratorBaseParams,
            string settingsFileName) : base(getDataFunc, metadataFunc, getSelDataFunc, exceleratorBaseParams, settingsFileName)
        {
            IsRangeOnSheetFunc = InternalIsRangeOnSheetFunc;
        }

        /// <summary>
        /// Checks against the cached range group status; a null range and null property names are
        /// compared as empty strings.
        /// </summary>
        private bool InternalIsRangeOnSheetFunc(string range)
        {
            var rangeGroup = RangeGroupStatusCache.GetData();

            if ((range ?? "") == (ExUtils.GetFullPropertyName<TOrderItem>(x => x.Warehouse) ?? "") && rangeGroup.PropertyExists(range))
            {
                return true;
            }

            // The "item code" range here is the line's Name property, not its Code property.
            var itemDescription = ExUtils.GetFullPropertyName<TOrderItem>(x => x.ItemDescription);

            var itemCode = ExUtils.GetFullPropertyName<TOrderItem>(x => x.Name);

            if ((range ?? "") == (itemCode ?? "") || (range ?? "") == (itemDescription ?? ""))
            {
                // For example, a sheet that has only the Name column still reports the description
                // range as present, and the reverse also holds.
                return rangeGroup.PropertyExists(itemDescription) || rangeGroup.PropertyExists(itemCode);
            }

            return rangeGroup.PropertyExists(range);
        }

        protected override bool RemoveOnSelected => false;

        /// <summary>
        /// A new dictionary is built on every access, keyed by the full line property name. Add
        /// throws on a repeated key, so each line property may appear only once, while one stock
        /// column may feed several keys.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                var depFields = new Dictionary<string, string>();

                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.Code), StockItemSchema.Code);
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.ItemDescription), "Description");
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.Name), StockItemSchema.Name);

                // The short tax code takes the stock TaxCode column, and the line's TaxCode takes
                // the tax description.
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.TaxCodeShort), StockItemSchema.TaxCode);
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.TaxCode), StockItemSchema.TaxCodeDescription);


                // Both the selling price unit and the unit are filled from the same stock unit
                // name.
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.SellingPriceUnit), StockItemSchema.StockUnitName);
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.Unit), StockItemSchema.StockUnitName);


                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.NominalAccountDTO.AccountReference), "SalesNominalCode");
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.NominalAccountDTO.Department), "SalesDepartment");
                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.NominalAccountDTO.CostCentre), "SalesCostCentre");
                

                depFields.Add(ExUtils.GetFullPropertyName<TOrderItem>(x => x.Warehouse), "DefaultWarehouse");
                

                return depFields;
            }
        }
        /// <summary>
        /// Wraps the synchronous data function in Task.Run so the fetch runs on the thread pool.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSourceData =>
            getDataArgs => Task.Run(() => GetDataFunc(getDataArgs));

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<DTO.Base.MetaData.BrowseMetadata> allFields)
        {
            // The numbers give column positions: Code is shown first, Name second, and so on up to
            // TraceableTypeName sixth.
            var defaultFields = new Dictionary<string, int>
            {
                ["Code"] = 1,
                ["Name"] = 2,
                ["ProductGroupCode"] = 3,
                ["ConfirmedQuantityInStock"] = 4,
                ["QuantityAllocatedSOP"] = 5,
                ["TraceableTypeName"] = 6
            };

            return SetDefaultFieldsToList(allFields, defaultFields);
        }
        /// <summary>
        /// resultset must be an IList whose entries line up with CurrentVisibleFields, because the
        /// Name value is read by that index.
        /// </summary>
        protected override void InternalPutValue(int lineIndex, string rangeName, object value, object resultset)
        {
            if ((rangeName ?? "") == (ExUtils.GetFullPropertyName<TOrderItem>(x => x.ItemDescription) ?? ""))
            {
                // A null, empty or whitespace description is replaced only when the Name column is
                // visible. For example, with visible fields [Code, Name, ...] the value written is
                // resultset[1]. Otherwise the blank value is passed on unchanged.
                if (string.IsNullOrWhiteSpace(value?.ToString()))
                {
                    var fieldName = ExUtils.GetFullPropertyName<TOrderItem>(x => x.Name);

                    if (CurrentVisibleFields.Contains(RangesAndFieldsToPopulate[fieldName]))
                    {
                        base.InternalPutValue(lineIndex, rangeName,
                            ((IList) resultset)[CurrentVisibleFields.IndexOf(RangesAndFieldsToPopulate[fieldName])], resultset);
                        return;
                    }
                }
            }

            base.InternalPutValue(lineIndex, rangeName, value, resultset);
        }

        protected override void InitialiseViewModel()
        {
            // The base setup runs first; the three assignments below then replace its view model
            // settings for data fetching.
            base.InitialiseViewModel();

            base.ViewModel.AlwaysGetSelectedData = true;
            base.ViewModel.CreateBrowseDataArgs = (flds) => new StockDataServiceArgs("None") { GetTheseFields = flds };
            // Selection passes the chosen codes together with the requested fields, whereas
            // browsing always passes "None".
            base.ViewModel.CreateGetSelectedDataArgs = (codes, flds) => new StockDataServiceArgs(codes) { GetTheseFields = flds };
        }
    }
}
