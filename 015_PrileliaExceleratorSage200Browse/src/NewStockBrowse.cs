/*
 * Stock item browses that download stock fields into order-line ranges. The non-generic
 * NewStockBrowse is a multi-selecting, metadata-driven browse that requires the Code field, lays
 * out five default columns and sends an inactive-products flag with each query. The generic
 * subclass ties it to an order item DTO type. It maps that type's properties to stock fields,
 * decides which ranges count as present on the sheet, and lets Name and ItemDescription stand in
 * for each other both when checking ranges and when writing an empty description.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Browse;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Range names are the full property names of TOrderItem from ExUtils.GetFullPropertyName and
    /// are checked against the sheet's range group cache.
    /// </summary>
    public class NewStockBrowse<TOrderItem> : NewStockBrowse where TOrderItem : OrderStandardItemDTO
    {
        /// <summary>
        /// getDataFunc is passed twice, serving as both the main data function and the selection
        /// data function.
        /// </summary>
        public NewStockBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, getDataFunc, browseExceleratorBaseParams, settingsFileName)
        {
            // Replaces the base range check with one that lets Name and ItemDescription stand in
            // for each other.
            IsRangeOnSheetFunc = InternalIsRangeOnSheetFunc;
        }

        private bool InternalIsRangeOnSheetFunc(string range)
        {
            // A null range compares as empty, but the cache lookups below still receive the
            // original range.
            string rangeField = range ?? "";

            // Warehouse returns true early when its range exists; otherwise the final branch looks
            // it up again and yields false.
            if (rangeField == (ExUtils.GetFullPropertyName<TOrderItem>(x => x.Warehouse) ?? "")
                && this.RangeGroupStatusCache.GetData().PropertyExists(range))
            {
                return true;
            }

            string itemDescriptionField = ExUtils.GetFullPropertyName<TOrderItem>(x => x.ItemDescription);
            string nameField = ExUtils.GetFullPropertyName<TOrderItem>(x => x.Name);

            // For Name or ItemDescription, either range existing is enough, so asking about Name
            // on a sheet that holds only the ItemDescription range returns true; any other range
            // needs its own entry in the cache.
            return rangeField == (nameField ?? "")
                || rangeField == (itemDescriptionField ?? "")
                    ? this.RangeGroupStatusCache.GetData().PropertyExists(itemDescriptionField) || this.RangeGroupStatusCache.GetData().PropertyExists(nameField)
                    : this.RangeGroupStatusCache.GetData().PropertyExists(range);
        }

        protected override bool RemoveOnSelected
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Keys are sheet range names and values are stock browse fields. SellingPriceUnit and Unit
        /// both map to StockUnitName, and a new dictionary is built on every get.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                return new Dictionary<string, string>
                {
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.Code),
                        StockItemSchema.Code
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.ItemDescription),
                        "Description"
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.Name),
                        StockItemSchema.Name
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.TaxCodeShort),
                        StockItemSchema.TaxCode
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.TaxCode),
                        StockItemSchema.TaxCodeDescription
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.SellingPriceUnit),
                        StockItemSchema.StockUnitName
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.Unit),
                        StockItemSchema.StockUnitName
                    },
                    {
                        ExUtils.GetFullPropertyName<TOrderItem>(x => x.Warehouse),
                        "DefaultWarehouse"
                    }
                };
            }
        }

        /// <summary>
        /// Writes the value unchanged, except that an empty ItemDescription takes the Name field's
        /// value when Name is among the visible fields.
        /// </summary>
        protected override void InternalPutValue(int lineIndex, string rangeName, object value, object resultset)
        {
            bool nameShouldDefaultDescription = false;
            string nameField = null;
            string itemDescriptionField = ExUtils.GetFullPropertyName<TOrderItem>(x => x.ItemDescription);
            if ((rangeName ?? "") == (itemDescriptionField ?? ""))
            {
                // Null, empty and whitespace-only values all count as missing, because the value
                // is turned into text first.
                if (string.IsNullOrWhiteSpace(value != null ? value.ToString() : null))
                {
                    nameField = ExUtils.GetFullPropertyName<TOrderItem>(x => x.Name);
                    // Name must be visible, because its value is found by its position in the row.
                    nameShouldDefaultDescription = CurrentVisibleFields.Contains(RangesAndFieldsToPopulate[nameField]);
                }
            }
            if (nameShouldDefaultDescription)
            {
                // The row is a list ordered like CurrentVisibleFields. For example, with visible
                // fields Code, Name and Description and a blank Description, IndexOf(Name) is 1,
                // so row[1] is written into the description range.
                base.InternalPutValue(lineIndex, rangeName, ((IList<object>)resultset)[CurrentVisibleFields.IndexOf(this.RangesAndFieldsToPopulate[nameField])], resultset);
            }
            else
            {
                base.InternalPutValue(lineIndex, rangeName, value, resultset);
            }
        }
    }

    public class NewStockBrowse : BrowseMetadataFeedBased
    {
        /// <summary>
        /// Sent as the flag of ActiveBrowseGetDataArgs on each query; nothing in this class sets
        /// it, so it stays false unless a subclass changes it.
        /// </summary>
        protected bool InactiveProducts;

        public NewStockBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs, List<object>> getFastSelDataFunc, Func<BrowseGetDataArgs, List<object>> getAllSelDataFunc, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, getFastSelDataFunc, getAllSelDataFunc, ifAllMethodToInvoke, browseExceleratorBaseParams, settingsFileName)
        {
            // Only the first two constructors set HelpPage; the selection-function overload, which
            // the generic subclass uses, leaves it as the base class left it.
            HelpPage = "https://help.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
        }

        public NewStockBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, settingsFileName)
        {
            HelpPage = "https://help.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
        }

        public NewStockBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs, List<object>> getSelDataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, metadataFunc, getSelDataFunc, browseExceleratorBaseParams, settingsFileName)
        {
        }

        /// <summary>
        /// Several stock items can be chosen at once by default.
        /// </summary>
        protected override bool DefaultMultiSelection
        {
            get
            {
                return true;
            }
        }

        protected override List<string> MandatoryFields
        {
            get
            {
                // Appending Code keeps the stock code among the mandatory fields on top of
                // whatever the base class requires.
                List<string> list = base.MandatoryFields;
                list.AddRange(new string[]
                {
                    StockItemSchema.Code
                });
                return list;
            }
        }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Ranks five fields 1 to 5 for the default layout; SetDefaultFieldsToList matches them
            // against allFields.
            Dictionary<string, int> dictionary = new Dictionary<string, int>
            {
                {
                  "Code",
                  1
                },
                {
                  "Name",
                  2
                },
                {
                  "ProductGroupCode",
                  3
                },
                {
                  "ConfirmedQuantityInStock",
                  4
                },
                {
                  "QuantityAllocatedSOP",
                  5
                }
            };
            return SetDefaultFieldsToList(allFields, dictionary);
        }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            // InactiveProducts is read when the lambda runs, so a change applies to the next
            // query.
            ViewModel.CreateBrowseDataArgs = (List<string> justFields) => { return new ActiveBrowseGetDataArgs(InactiveProducts, justFields); };
        }
    }
}
