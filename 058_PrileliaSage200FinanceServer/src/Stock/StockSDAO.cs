/*
 * Reads stock items from Sage 200 and turns them into browse DTOs, code-and-name lists or rows of
 * plain objects. The upload path, StockByFieldsAsObjects, builds a StockItemsViews query from the
 * request arguments and can narrow it to items held in a source warehouse or bin. It hands the
 * query to inherited paging helpers with CreateStockResultSet as the row builder, and then writes
 * bin quantities into the rows through PopulateStats. CreateStockResultSet fills each row from the
 * view's fields through MappingFunction, then overwrites some slots with values read from the
 * linked StockItem. The other public methods each run one filtered Sage query and copy the results
 * into DTOs.
 */
namespace Prilelia.Sage200.Finance.Server.Stock
{
    using Prilelia.Sage200.Finance.Server.StockTransfer;
    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
    using Prilelia.Sage200.Finance.Server.Types.Stock;
    using Prilelia.Sage200.Finance.Types.Browse;
    using Prilelia.Sage200.Server.Utility;
    using DTO.Base;
    using DTO.Base.Models;
    using Sage.Accounting.Stock;
    using Sage.Accounting.TaxModule;
    using Sage.Common.Data;
    using Sage.Common.DataAccess;
    using Sage.Common.EnumerableOperations;
    using Sage.Common.Expressions;
    using Sage.Common.Helper;
    using Sage.MMS.View.Data.Stock;
    using Sage.MMS.XtraReports.BusinessViews;
    using Sage.ObjectStore;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Prilelia.Sage200.Types.DAO;
    using Microsoft.VisualBasic.CompilerServices;

    /// <summary>
    /// Data access for stock items, built on InternalStockSDAO, which supplies FilterStock,
    /// ProcessSelectedCodes, ProcessLargeDataSet and the product group and unit helpers used here.
    /// </summary>
    public class StockSDAO : InternalStockSDAO, IStockSDAO, ISageBaseDAO
    {
        private const string CacheName = "Sage200CompanyCache";
        /// <summary>
        /// Cached per instance by GetSOPUserPermission, so the permission lookup runs at most once
        /// for the life of this object.
        /// </summary>
        private Sage.Accounting.SOP.SOPUserPermission sopPermission = null;

        public StockSDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {
        }

        //ADO
        public virtual List<StockBrowseDTO> Stocks()
        {
            // Delegates to the paged reader, so every stock item is loaded into memory before the
            // list is returned.
            return this.StocksWithPaging();
        }

        /// <summary>
        /// Throws when no warehouse has the given name. The bin is checked only when a bin name is
        /// given, by querying the bin-item view on both the warehouse name and the bin name.
        /// </summary>
        private void CheckLocationExists(string warehouseName, string binName)
        {
            var warehouses = new Sage.Accounting.Stock.Warehouses();
            warehouses.Query.Filters.Add(new Filter("Name", warehouseName));

            if (warehouses.IsEmpty)
            {
                throw new Exception("Invalid warehouse: " + warehouseName);
            }

            if (!string.IsNullOrWhiteSpace(binName))
            {
                var bins = new Sage.Accounting.Stock.Views.BinItemWarehouseViews();
                bins.Query.Filters.Add(new Filter("Name", warehouseName));
                bins.Query.Filters.Add(new Filter("BinName", binName));

                if (bins.IsEmpty)
                {
                    throw new Exception("Invalid Bin:" + binName);
                }
            }
        }

        #region Upload excel methods        
        //ADO
        public List<object> StockByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            // Returns one List<object> row per stock item, with slots in the order of
            // dataArgs.GetTheseFields, or null when a code restriction leaves nothing to fetch.
            // Steps: optional traceable-type or source-location restriction, widening of the field
            // list, optional active filter, code filtering, row building, and finally bin
            // quantities for the source and destination locations.
            var stockView = new StockItemsViews();
            List<object> allSerialBatchCodesFromWarehouse = null;
            var stkDataArgs = dataArgs as StockDataServiceArgs;
            if (stkDataArgs != null)
            {
                // First check traceable type, if this is populated
                if (!string.IsNullOrWhiteSpace(stkDataArgs.TraceableType))
                {
                    // Unknown traceable text throws here. Blank or "None" maps to None.
                    var traceableTypeEnum = ConvertDTOToTraceableTypeEnum(stkDataArgs.TraceableType);
                    stockView.Query.Filters.Add(new Filter("TraceableTypeName", traceableTypeEnum));
                }
                    // Perform secondary bin/location validation 
                else if (stkDataArgs.FromLocation != null)
                {
                    var warehouseName = stkDataArgs.FromLocation.Warehouse;
                    var binName = stkDataArgs.FromLocation.Bin;
                    // When the warehouse name is blank, no joins are added and Find is not called
                    // before this collection is read below.
                    var stockItems = new Sage.Accounting.Stock.StockItems();

                    if (!string.IsNullOrWhiteSpace(warehouseName))
                    {
                        this.CheckLocationExists(warehouseName, binName);

                        // Each string holds four comma-separated parts that are passed to Join in
                        // order, as a left join. The chain links BinItem to StockItem, BinItem to
                        // WarehouseItem, and WarehouseItem to Warehouse.
                        var stockJoin = new[]
                            {
                                "BinItem,StockItem,ItemID,ItemID",
                                "BinItem,WarehouseItem,WarehouseItemID,WarehouseItemID",
                                "WarehouseItem,Warehouse,WarehouseID,WarehouseID"
                            }
                            .Select(str =>
                            {
                                var parts = str.Split(',');
                                return new Join(parts[0], parts[1], parts[2], parts[3]) { Type = JoinType.Left };
                            }).ToList();

                        if (!string.IsNullOrWhiteSpace(binName))
                        {
                            // The bin filter goes on the BinItem-to-StockItem join, so only items
                            // with a bin of that name match.
                            stockJoin[0].Filters.Add(new Filter("BinName", binName));
                        }

                        //find all these stock items that confirm this criteria
                        stockJoin[2].Filters.Add(new Filter("[Warehouse].[Name]", warehouseName));

                        foreach (var joins in stockJoin)
                        {
                            stockItems.Joins.Add(joins);
                        }

                        stockItems.Find();
                    }

                    stockItems.Query.Sorts.Add(new Sort("Code"));
                    //using a distinct list here for the sake of paranoia: the final batch/serial items found may not be distinct. We need this list to be distinct.
                    allSerialBatchCodesFromWarehouse = stockItems.Cast<StockItem>().Select(item => item).Distinct(new StockTransfer.StockItemDAO.StockEqualityComparer()).Select(x => (object)x.Code).ToList();
                }
            }

            // True only when the caller passed an empty, non-null code list. Every such request
            // returns null further down, after the sort and active filter have been skipped.
            var onlyReturnsActive = dataArgs.GetTheseCodes != null && dataArgs.GetTheseCodes.Count == 0;

            if (!onlyReturnsActive)
            {
                stockView.Query.Sorts.Add(new Sort("Code"));
            }

            var activeBrowseDataArgs = dataArgs as Prilelia.Sage200.Finance.Types.Browse.ActiveBrowseGetDataArgs;

            List<Field> viewFields = null;
            List<string> fieldsToRead = null;
            // fieldsToRead is a copy of the request that also holds the columns needed internally.
            // GetTheseFields stays the list that shapes the returned rows.
            if (dataArgs.GetTheseFields != null)
            {
                fieldsToRead = new List<string>(dataArgs.GetTheseFields);
                // StockItemID is always read because PopulateStats looks up bin holdings by this
                // id.
                if (!fieldsToRead.Contains("StockItemID"))
                {
                    fieldsToRead.Add("StockItemID");
                }

                // The caller's own field list is changed here, so StockItemID also becomes a slot
                // in every returned row. It is appended to both lists in the same step, so it sits
                // at the same index in each; for example, ["Code","FromBinFreeQty"] puts it at
                // index 2 in both.
                if (!dataArgs.GetTheseFields.Contains("StockItemID"))
                {
                    dataArgs.GetTheseFields.Add("StockItemID");
                }

                // DescriptionOrName is not a single view column. CreateStockResultSet picks
                // Description or Name using UseDescriptionOnDocs, so all three are read.
                if (dataArgs.GetTheseFields.Contains(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.DescriptionOrName))
                {
                    if (!fieldsToRead.Contains(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.UseDescriptionOnDocs))
                    {
                        fieldsToRead.Add(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.UseDescriptionOnDocs);
                    }

                    if (!fieldsToRead.Contains(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.Description))
                    {
                        fieldsToRead.Add(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.Description);
                    }

                    if (!fieldsToRead.Contains(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.Name))
                    {
                        fieldsToRead.Add(Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.Name);
                    }
                }

                var sview = new Sage.MMS.View.Data.Stock.StockItemsView();
                // Only view fields whose names appear in fieldsToRead are added as query columns.
                // Requested names with no matching view field get no column and are filled later
                // from the StockItem.
                viewFields = sview.Fields.Where(f => fieldsToRead.Contains(f.Name)).ToList();
                var mappingDictionary = new Dictionary<Field, Func<Field, StockItemsView, Object>>();
                foreach (var viewField in viewFields)
                {
                    mappingDictionary.Add(viewField, Prilelia.Sage200.Server.Utility.ExtensionMethods.GetValueFromField);
                    stockView.Query.Columns.Add(new Column(viewField));
                }
            }

            if (!onlyReturnsActive)
            {
                //Try to apply an active filter if it exists 
                if (SageVersionProvider.SageVersion > 19 && activeBrowseDataArgs != null)
                {
                    if (!activeBrowseDataArgs.GetInactive)
                    {
                        stockView.Query.Filters.Add(new Filter("StockItemStatusName", FilterOperator.Equal, StockItemStatusEnum.Active));
                    }
                }
            }

            // With no code list, the warehouse codes become the restriction. With both, the result
            // is their intersection, e.g. requested ["A","B"] and warehouse ["B","C"] give ["B"].
            // With only a code list, it is used as given. With neither, no code filter is applied.
            var fetchingCodes = false;
            List<object> filteredCodes = null;
            if (dataArgs.GetTheseCodes == null &&
                allSerialBatchCodesFromWarehouse != null)
            {
                filteredCodes = new List<object>();
                filteredCodes.AddRange(allSerialBatchCodesFromWarehouse);
                fetchingCodes = true;
            }
            else if (dataArgs.GetTheseCodes != null &&
                allSerialBatchCodesFromWarehouse != null)
            {
                filteredCodes =
                    allSerialBatchCodesFromWarehouse.Where(x => dataArgs.GetTheseCodes.Contains(x))
                        .ToList();
                fetchingCodes = true;
            }
            else if (dataArgs.GetTheseCodes != null)
            {
                fetchingCodes = true;
                filteredCodes = dataArgs.GetTheseCodes;
            }

            if (fetchingCodes)
            {
                // An empty restriction returns null instead of falling through to an unfiltered
                // query, so a warehouse with no matching items yields no rows rather than all
                // items.
                if (filteredCodes != null && filteredCodes.Count > 0)
                {
                    var inFilter = InFilter.CreateNew("Code", InOperator.In, filteredCodes.ToArray());
                    stockView.Query.Filters.Add(inFilter);
                }
                else
                {
                    return null;
                }
            }

            List<object> myObjects = null;
            // Wraps CreateStockResultSet for the paging helpers. The limited-data-set flag is true
            // exactly when specific codes were requested, and it changes how DescriptionOrName is
            // filled.
            Func<object, List<string>, List<object>> createResultSetFunction =
                (view, fields) =>
                this.CreateStockResultSet(view, fields, fieldsToRead, dataArgs.GetTheseCodes != null && dataArgs.GetTheseCodes.Count > 0);

            if (dataArgs.GetTheseCodes != null)
            {
                // Requests for specific codes return here, keyed by the first slot of each row and
                // the Code column. This path does not fill the bin quantity columns below.
                return this.ProcessSelectedCodes(dataArgs, stockView, createResultSetFunction, x => x[0].ToString(), dataArgs.GetTheseFields, "Code");
            }

            myObjects = this.ProcessLargeDataSet(dataArgs, stockView, createResultSetFunction, dataArgs.GetTheseFields);

            // Null rows are dropped before the quantity pass, which casts each row to a list.
            myObjects = myObjects.Where(x => x != null).ToList();

            if (stkDataArgs != null)
            {
                // Get the offsets to the stock qtys in the available fields
                int offbinfree = activeBrowseDataArgs.GetTheseFields.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.FromBinFreeQty ?? ""));
                int offbinalloc = activeBrowseDataArgs.GetTheseFields.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.FromBinAllocQty ?? ""));

                // Where is the stock item id in requested fields
                int stockItemOffset = fieldsToRead.FindIndex(x => (x ?? "") == "StockItemID");

                // Bin queries run only when the source location is set and at least one source
                // quantity column was requested. The callback receives allocated first, then free.
                if (stkDataArgs.FromLocation != null && (offbinalloc > -1 || offbinfree > -1))
                {
                    // If we have requested at least one type of stock, populate the result value here
                    this.PopulateStats(myObjects, stkDataArgs.FromLocation.Warehouse,
                        stkDataArgs.FromLocation.Bin, stockItemOffset,
                        (dto, all, free) =>
                        {
                            var items = (List<object>) dto;
                            if (offbinfree >= 0)
                            {
                                items[offbinfree] = free;
                            }

                            if (offbinalloc >= 0)
                            {
                                items[offbinalloc] = all;
                            }
                        });
                }

                // Destination quantities follow the same rules using the ToLocation warehouse and
                // bin and their own column offsets.
                if (stkDataArgs.ToLocation != null)
                {
                    int offtobinfree = activeBrowseDataArgs.GetTheseFields.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.ToBinFreeQty ?? ""));
                    int offtobinalloc = activeBrowseDataArgs.GetTheseFields.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.ToBinAllocQty ?? ""));

                    if (offtobinalloc > -1 || offtobinfree > -1)
                    {
                        // If we have requested at least one type of stock, populate the result value here
                        this.PopulateStats(myObjects, stkDataArgs.ToLocation.Warehouse,
                            stkDataArgs.ToLocation.Bin, stockItemOffset,
                            (dto, all, free) =>
                            {
                                var items = (List<object>) dto;
                                if (offtobinfree >= 0)
                                {
                                    items[offtobinfree] = free;
                                }

                                if (offtobinalloc >= 0)
                                {
                                    items[offtobinalloc] = all;
                                }
                            });
                    }
                }
            }

            return myObjects;
        }

        /// <summary>
        /// For each row, finds the bin holding of that row's stock item in the named warehouse and
        /// bin, and passes its allocated quantity and free-less-reserved quantity to setStats. A
        /// null warehouse or bin name skips every row, and rows with no matching bin item keep
        /// their values. One query is issued per row.
        /// </summary>
        private void PopulateStats(List<object> items, string warehouseName, string bin, int idOffset, Action<object, decimal?, decimal?> setStats)
        {
            if (warehouseName == null || bin == null)
            {
                return;
            }

            items.ForEach(dto =>
            {
                var binsView = new BinItems();
                var stockJoin = new[]
                {
                    "BinItem,WarehouseItem,WarehouseItemID,WarehouseItemID",
                    "WarehouseItem,Warehouse,WarehouseID,WarehouseID"
                }
                    .Select(str =>
                    {
                        var parts = str.Split(',');
                        return new Join(parts[0], parts[1], parts[2], parts[3]) { Type = JoinType.Left };
                    }).ToList();

                // The warehouse name filter sits on the join that reaches the Warehouse table, as
                // in the source-location query above.
                stockJoin[1].Filters.Add(new Filter("[Warehouse].[Name]", warehouseName));

                foreach (var joins in stockJoin)
                {
                    binsView.Joins.Add(joins);
                }

                var dtoarr = (List<object>) dto;
                binsView.Query.Filters.Add(new Filter("BinName", bin));
                // idOffset must point at the StockItemID slot of the row, which is matched against
                // the bin item's ItemID.
                binsView.Query.Filters.Add(new Filter("ItemID", dtoarr[idOffset]));

                if (binsView.IsEmpty)
                {
                    return;
                }

                var binItem = binsView.First;

                setStats(dto, binItem.Holding.QuantityAllocated, binItem.Holding.FreeStockAvailableLessReserved);
            });
        }

        /// <summary>
        /// Loads the SOP permission record of the active user on first use and returns the same
        /// object on every later call from this instance.
        /// </summary>
        private Sage.Accounting.SOP.SOPUserPermission GetSOPUserPermission()
        {
            if (this.sopPermission == null)
            {
                this.sopPermission = new Sage.Accounting.SOP.SOPUserPermissions().FetchByNumber(Sage.Accounting.Application.ActiveUserNumber);
            }

            return this.sopPermission;
        }

        /// <summary>
        /// Builds one row with a slot per entry in fieldsToReturn plus one extra slot. View fields
        /// whose names match a requested column are converted through MappingFunction. Several
        /// columns are then overwritten from the underlying StockItem, and the view is disposed
        /// before the row is returned as a list.
        /// </summary>
        private List<object> CreateStockResultSet(object view, List<string> fieldsToReturn, List<string> fieldsRead, bool isLimitedDataSet)
        {
            var mdo = (MetaDataObject)view;
            var line = new object[fieldsToReturn.Count + 1];
            foreach (var fld in mdo.Fields)
            {
                var index = fieldsToReturn.FindIndex(x => (x ?? "") == (fld.Name ?? ""));
                if ((index) >= 0)
                {
                    line[(index)] = this.MappingFunction(fld, mdo);
                }
            }

            /**
             * MASSIVE HACK DO NOT READ
             * MASSIVE HACK DO NOT READ
             * MASSIVE HACK DO NOT READ
             * MASSIVE HACK DO NOT READ
             */
            var stkView = (StockItemsView)view;
            // Code and description share one TaxCode read, which is disposed once both slots are
            // written.
            var taxCodeRef = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.TaxCode ?? ""));
            var taxCodeDescRef = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.TaxCodeDescription ?? ""));
            if (taxCodeRef >= 0 || taxCodeDescRef >= 0)
            {
                var taxcode = stkView.StockItem.TaxCode;
                if (taxCodeRef >= 0)
                {
                    line[taxCodeRef] = taxcode.Code;
                }

                if (taxCodeDescRef >= 0)
                {
                    line[taxCodeDescRef] = taxcode.Name;
                }

                taxcode.Dispose();
            }

            var countryRef = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.CountryOfOrigin ?? ""));
            if (countryRef >= 0)
            {
                line[(countryRef)] = stkView.StockItem.CountryOfOrigin.Code;
            }

            var usesSUref = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.UsesSupplementaryUnit ?? ""));
            if (usesSUref >= 0)
            {
                line[(usesSUref)] = stkView.StockItem.UsesSupplementaryUnit;
            }

            var suConversionRatioRef = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.SupplementaryUnitConversionRatio ?? ""));
            if (suConversionRatioRef >= 0)
            {
                line[(suConversionRatioRef)] = stkView.StockItem.SupplementaryUnitConversionRatio;
            }

            var descref = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.Description ?? ""));
            if (descref >= 0)
            {
                line[descref] = stkView.StockItem.Description;
            }

            // The slot is set only when the item has a warehouse record whose name equals the
            // user's full-order-entry warehouse. Otherwise it keeps whatever was written above, or
            // null.
            var defwhref = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.DefaultWarehouse ?? ""));
            if (defwhref >= 0)
            {
                foreach (var warehouse in stkView.StockItem.Warehouses)
                {
                    if ((((Sage.Accounting.Stock.WarehouseItem) warehouse).Warehouse.Name ?? "") == (GetSOPUserPermission().FullOrderEntryWarehouse.Name ?? ""))
                    {
                        line[(defwhref)] = GetSOPUserPermission().FullOrderEntryWarehouse.Name;
                    }
                }
            }

            var descOrNameRef = fieldsToReturn.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.DescriptionOrName ?? ""));
            // For full data sets, DescriptionOrName always shows the item description.
            if (descOrNameRef >= 0 && isLimitedDataSet == false)
            {
                line[descOrNameRef] = stkView.StockItem.Description;
            }
            
            // For limited data sets, the column index is looked up in fieldsRead rather than
            // fieldsToReturn. The choice needs UseDescriptionOnDocs to have been read: Description
            // when it is set, Name otherwise.
            var limitedNameRef = fieldsRead.FindIndex(x => (x ?? "") == (Prilelia.Sage200.Finance.Server.Types.BrowseSchema.StockItemSchema.DescriptionOrName ?? ""));
            if (limitedNameRef >= 0 && isLimitedDataSet)
            {
                var useDocs = fieldsRead.FindIndex(x => x == "UseDescriptionOnDocs");
                if (useDocs >= 0)
                {
                    line[limitedNameRef] = (stkView.UseDescriptionOnDocs) ? stkView.Description : stkView.Name;
                }
            }

            /**
             * MASSIVE HACK OVER NOW. YOU MAY LOOK NOW.
             */

            this.PopulateNominalCode(StockItemSchema.SalesNominalCode, StockItemSchema.SalesNominalCostCentre, StockItemSchema.SalesNominalDepartment, StockItemSchema.SalesNominalDescription, line, stkView, 1, fieldsToReturn);
            // Together with the sales call above, which reads position 1, these fill the stock,
            // issues and accrued-receipts columns from positions 0, 3 and 2 of the item's
            // NominalCodes collection.
            this.PopulateNominalCode(StockItemSchema.StockNominalCode, StockItemSchema.StockNominalCostCentre, StockItemSchema.StockNominalDepartment, StockItemSchema.StockNominalDescription, line, stkView, 0, fieldsToReturn);
            this.PopulateNominalCode(StockItemSchema.IssuesNominalCode, StockItemSchema.IssuesNominalCostCentre, StockItemSchema.IssuesNominalDepartment, StockItemSchema.IssuesNominalDescription, line, stkView, 3, fieldsToReturn);
            this.PopulateNominalCode(StockItemSchema.AccruedReceiptsNominalCode, StockItemSchema.AccruedReceiptsCostCentre, StockItemSchema.AccruedReceiptsDepartment, StockItemSchema.AccruedReceiptsDescription, line, stkView, 2, fieldsToReturn);

            // The view is disposed only after every override has read from it.
            mdo.Dispose();
            return line.ToList();
        }

        /// <summary>
        /// Writes the reference, cost centre, department and description of one nominal code into
        /// the row slots of the requested columns. The nominal specification is loaded only when
        /// the code, cost centre or department is requested, so a request for the description alone
        /// leaves its slot untouched.
        /// </summary>
        private void PopulateNominalCode(string nmField, string ccField, string dpField, string descField, object[] line, StockItemsView stkView, int index, List<string> fields)
        {

            var nmRef = fields.FindIndex(x => (x ?? "") == (nmField ?? ""));
            var ccRef = fields.FindIndex(x => (x ?? "") == (ccField ?? ""));
            var dpRef = fields.FindIndex(x => (x ?? "") == (dpField ?? ""));
            var descRef = fields.FindIndex(x => (x ?? "") == (descField ?? ""));
            if (nmRef >= 0 || ccRef >= 0 || dpRef >= 0)
            {
                var nsp = stkView.StockItem.NominalCodes[index].NominalCode.NominalSpecification;

                if (nmRef >= 0)
                {
                    line[(nmRef)] = nsp.Reference;
                }

                if (ccRef >= 0)
                {
                    line[(ccRef)] = nsp.CostCentre;
                }

                if (dpRef >= 0)
                {
                    line[(dpRef)] = nsp.Department;
                }

                if (descRef >= 0)
                {
                    line[(descRef)] = stkView.StockItem.NominalCodes[index].NominalCode.Description;
                }

                // The specification is disposed once its three values have been copied into the
                // row.
                nsp.Dispose();
            }

        }

        /// <summary>
        /// Turns enum values stored as numbers into their text names for a few fields. For example,
        /// TraceableTypeName "1" becomes "Serial". Numbers without a case break out of the inner
        /// switch and fall back to the raw field value, as do all other fields.
        /// </summary>
        protected override object MappingFunction(Field fld, IMetaDataObject view)
        {
            switch (fld.Name ?? "")
            {
                case "TraceableTypeName":
                    {
                        var str = fld.Value.ToString() ?? "";
                        switch (str)
                        {
                            case "0":
                                return "None";
                            case "1":
                                return "Serial";
                            case "2":
                                return "Batch";
                        }

                        break;
                    }

                case "AutoGenerateSerialOption":
                    {
                        return Utility.GetEnumText(GetAutoGenOptionEnumArg, fld.Value.ToString());
                    }

                case "StockItemStatusName":
                    {
                        // Both the numeric "0" and the text "Active" count as active. Any other
                        // value reports "Inactive".
                        if (fld.Value.ToString() == "0" || fld.Value.ToString() == "Active")
                        {
                            return "Active";
                        }

                        return "Inactive";
                    }

                case "ShelfLifeUnit":
                    {
                        // A null shelf-life unit is treated as "0" before lookup.
                        var str = fld.Value != null ? fld.Value.ToString() : "0";
                        return Utility.GetEnumText(GetShelfLifeEnumArg, str);
                    }

                case "LabelPrintingType":
                    {
                        var str = fld.Value.ToString() ?? "";
                        switch (str)
                        {
                            case "0":
                                return "NotRequired";
                            case "1":
                                return "PerItem";
                            case "2":
                                return "PerBatch";
                        }

                        break;
                    }
            }

            return fld.Value;
        }

        /// <summary>
        /// DTO-Sage conversions
        /// </summary>
        public static string ConvertTraceableToDTO(TraceableTypeEnum sageTraceableType)
        {
            // Uses the enum member name, so the result is the same as passing its text to the
            // string overload.
            return ConvertTraceableToDTO(sageTraceableType.ToString());
        }

        public static string ConvertTraceableToDTO(string sageTraceableType)
        {
            // The longer prefix is removed first. For example, "EnumTraceableTypeBatch" becomes
            // "Batch"; in the reverse order "TraceableType" would be removed first and leave
            // "EnumBatch".
            return sageTraceableType.Replace("EnumTraceableType", string.Empty)
                .Replace("TraceableType", string.Empty);
        }

        public static string ConvertDTOToTraceable(string dtoTraceableType)
        {
            // Input is trimmed and matched case-sensitively. Blank maps to None, and any other
            // unknown text throws with the original value in the message.
            switch (dtoTraceableType.Trim() ?? "")
            {
                case "":
                case "None":
                    return TraceableTypeEnum.None.ToString();
                case "Batch":
                    return TraceableTypeEnum.Batch.ToString();
                case "Serial":
                    return TraceableTypeEnum.Serial.ToString();
                default:
                    throw new Exception("Invalid traceable type " + dtoTraceableType);
            }
        }

        /// <summary>
        /// Same mapping as ConvertDTOToTraceable but returns the enum value, and throws on the same
        /// inputs.
        /// </summary>
        public static TraceableTypeEnum ConvertDTOToTraceableTypeEnum(string dtoTraceableType)
        {
            switch (dtoTraceableType.Trim() ?? "")
            {
                case "":
                case "None":
                    return TraceableTypeEnum.None;
                case "Batch":
                    return TraceableTypeEnum.Batch;
                case "Serial":
                    return TraceableTypeEnum.Serial;
                default:
                    throw new Exception("Invalid traceable type " + dtoTraceableType);
            }
        }
        #endregion

        /// <summary>
        /// Only the BomType column is filled, from the item's BOM type text. Every other field
        /// gives an empty string.
        /// </summary>
        private string PopulateFieldsNotInView(Field arg1, StockItemsView arg2)
        {
            if ((arg1.Name ?? "") == (StockItemSchema.BomType ?? ""))
            {
                return EnumHelper.EnumToText(arg2.StockItem.BOMItemType);
            }

            return string.Empty;
        }

        private string PopulateAdditionalFields(Field field, StockItemsView view)
        {
            return string.Empty;
        }

        /// <summary>
        /// Copies code, name, free stock and description from a stock item type view. Other DTO
        /// members keep their defaults.
        /// </summary>
        private StockBrowseDTO PopulateBrowseADto(Sage.Accounting.Stock.Views.StockItemTypeView view)
        {   var toReturn = new StockBrowseDTO
            {
                Code = view.Code,
                Name = view.Name,
                FreeStock = view.FreeStockQuantity,
                StockItemDescription = view.Description,
            };
            view = null;
            return toReturn;
        }

        /// <summary>
        /// Collects a browse DTO for every stock item. The query, the Code filter, GetKey and a
        /// page size of 10000 are passed to LargeDataSetEnumerableOperation, and Evaluate runs it.
        /// Each view it hands back is converted and appended, and the callback returns null because
        /// rows are gathered in the outer list.
        /// </summary>
        private List<StockBrowseDTO> StocksWithPaging()
        {
            List<StockBrowseDTO> stockItems = new List<StockBrowseDTO>();

            var stockView = new StockItemsViews();

            int pageSize = 10000;
            // Code greater than an empty string selects every item with a non-empty code, and the
            // same filter object is given to the paging operation.
            var filter = new Filter("Code", FilterOperator.GreaterThan, string.Empty);
            stockView.Query.Filters.Add(filter);
            var op = LargeDataSetEnumerableOperation.Op(stockView, filter, GetKey, pageSize, stockItemView =>
            {
                stockItems.Add(this.PopulateBrowseDto((StockItemsView)stockItemView));
                return null;
            });

            op.Evaluate();
            return stockItems;
        }

        /// <summary>
        /// The paging key is the stock code, matching the Code filter used by StocksWithPaging.
        /// </summary>
        protected override object GetKey(object stockItemView)
        {
            return ((StockItemsView)stockItemView).Code;
        }

        /// <summary>
        /// Reads every stock item in one enumeration, with paging set to WithoutTableVariable,
        /// rather than through the paging operation.
        /// </summary>
        public virtual List<StockBrowseDTO> StockViews()
        {
            return new StockItemsViews()
            {
                Query =
                {
                    AllowPaging = AllowPagingType.WithoutTableVariable
                }
            }.Cast<StockItemsView>()
                .Select(s =>
                {
                    return this.PopulateBrowseDto(s);
                }).ToList();
        }

        /// <summary>
        /// Unit cost depends on the costing method text. FIFO, Average and Actual use the average
        /// buying price, Standard uses the standard cost, and any other or missing method leaves
        /// UnitCost at its default. Status is the status field's value converted with the Visual
        /// Basic Conversions.ToString helper.
        /// </summary>
        private StockBrowseDTO PopulateBrowseDto(StockItemsView view)
        {

            StockBrowseDTO toReturn = new StockBrowseDTO();
            toReturn.Code = view.Code;
            toReturn.Name = view.Name;
            toReturn.ProductGroupCode = view.ProductGroupCode;

            var costingMethodEnum =
                Prilelia.Sage200.Server.Utility.ExtensionMethods.GetValueFromField(
                    view.Fields["CostingMethodName"], view) as string;
            if (costingMethodEnum != null)
            {
                switch (costingMethodEnum)
                {
                    case "FIFO":
                    case "Average":
                    case "Actual":
                        toReturn.UnitCost = view.AverageBuyingPrice;
                        break;
                    case "Standard":
                        toReturn.UnitCost = view.StandardCost;
                        break;
                }
            }

            toReturn.Unit = view.StockUnitName;
            toReturn.FreeStock = view.FreeStockQuantity;
            toReturn.StockItemDescription = view.Description;
            toReturn.Fulfilment = view.SOPOrderFulfilmentMethod.ToString();
            var status = Prilelia.Sage200.Server.Utility.ExtensionMethods.GetValueFromField(view.Fields["StockItemStatusName"], view);
            toReturn.Status = Conversions.ToString(status);
            view = null;
            return toReturn;
        }

        public StockBrowseDTO Stock(string code)
        {
            // Takes the first match from the inherited FilterStock and returns null when the code
            // matches nothing.
            var retval = FilterStock(code).First;
            return retval != null ? this.PopulateStockItem(retval, new StockBrowseDTO(), true) : null;
        }


        /// <summary>
        /// One entry per LabelPrintingOptionTypeEnum value. The code is the numeric value as text,
        /// and the name is the member name trimmed of leading characters from "Enum".
        /// </summary>
        public List<CodeAndNameDTO> GetLabelPrintingOptions()
        {
            return Enum.GetValues(typeof(Sage.Accounting.Stock.LabelPrintingOptionTypeEnum))
                .Cast<LabelPrintingOptionTypeEnum>()
                .Select(labelOption => new CodeAndNameDTO()
                {
                    Code = ((int)labelOption).ToString(),
                    Name = Enum.GetName(typeof(LabelPrintingOptionTypeEnum), labelOption).TrimStart("Enum".ToCharArray())
                })
                .ToList();
        }

        public List<CodeAndNameDTO> GetProductGroups()
        {
            return this.PopulateProductGroups();
        }

        public List<CodeAndNameDTO> GetStockUnits()
        {
            return this.PopulateStockUnits();
        }

        /// <summary>
        /// Looks the unit up in the process-level "StockUnits" cache under the unit name and loads
        /// it with the string overload on a miss. Whether it came from the cache is discarded, and
        /// a cached value that is not a Unit gives null.
        /// </summary>
        public Unit GetSageStockUnit(string unitName, Prilelia.DTO.Base.Interfaces.ICacheManager cacheManager)
        {
            var fromCache = false;
            var stockUnit =
                cacheManager.GetCacheItem(Prilelia.DTO.Base.Interfaces.CacheLevel.ProcessLevel, "StockUnits", unitName,
                    GetSageStockUnit, ref fromCache) as Unit;
            return stockUnit;
        }

        /// <summary>
        /// Queries units by exact name and returns the first one, or null when none match. The
        /// result is typed as object so it can serve as the cache loader.
        /// </summary>
        public object GetSageStockUnit(string unitName)
        {
            //read from DB
            var stockUnits = new Units();
            stockUnits.Query.Filters.Clear();
            stockUnits.Query.Filters.Add(new Filter("Name", unitName));
            stockUnits.Find();

            if (stockUnits.IsEmpty)
            {
                return null;
            }

            return stockUnits.First;
        }

        public StockItem GetStockItem(string code)
        {
            var stockItems = new StockItem();
            var query = new Query();
            query.Filters.Add(new Filter("Code", code));
            // Returns the first stock item whose code matches.
            return (StockItem)stockItems.Find(query).First;
        }

        public List<CodeAndNameDTO> GetStockUnits(string stockCode)
        {
            // An unknown code throws with the code quoted in the message.
            var stock = GetStockItem(stockCode);
            if (stock == null)
            {
                throw new Exception("Invalid stock code:'" + stockCode + "'");
            }

            var stockUnitViews = new Sage.Accounting.Stock.Views.StockItemUnitViews();
            stockUnitViews.Query.Filters.Add(new Filter("ItemID", stock.Item));
            var toReturn = new List<CodeAndNameDTO>();
            if (stockUnitViews.Count > 0)
            {

                // Unit names are de-duplicated with an ordinal comparison that treats null as an
                // empty string. Codes are left empty.
                foreach (Sage.Accounting.Stock.Views.StockItemUnitView stockUnit in stockUnitViews)
                {
                    if (!toReturn.Any(x => (x.Name ?? "") == (stockUnit.Name ?? "")))
                    {
                        toReturn.Add(new CodeAndNameDTO(string.Empty, stockUnit.Name));
                    }
                }
            }

            return toReturn;
        }

        /// <summary>
        /// Returns one DTO per known code, in input order. Unknown codes are skipped and repeated
        /// codes give repeated entries. The description is the item description when
        /// UseDescriptionOnDocs is set, otherwise the name.
        /// </summary>
        public List<StockBrowseDTO> GetStockItemDescription(List<String> codes)
        {
            var retval = new List<StockBrowseDTO>();

            foreach (var code in codes)
            {

                var singleRetval = new StockBrowseDTO();
                var si = FilterStock(code).First;
                if (si != null)
                {
                    singleRetval.Code = si.Code;
                    if (si.UseDescriptionOnDocs)
                    {
                        singleRetval.StockItemDescription = si.Description;
                    }
                    else
                    {
                        singleRetval.StockItemDescription = si.Name;
                    }

                    retval.Add(singleRetval);
                }
            }

            return retval;
        }

        /// <summary>
        /// Filters on the product group code and, when asked, on active status, and builds each DTO
        /// through PopulateBrowseDto, so unit cost is included.
        /// </summary>
        public List<StockBrowseDTO> GetStockItemsByProductGroup(string productGroup, bool ignoreInActiveProducts)
        {
            var toReturn = new List<StockBrowseDTO>();

            var viewStockItems = new StockItemsViews();
            viewStockItems.Query.Filters.Add(new Filter("ProductGroupCode", FilterOperator.Equal, productGroup));
            if (ignoreInActiveProducts)
            {
                viewStockItems.Query.Filters.Add(new Filter("StockItemStatusName", FilterOperator.Equal, StockItemStatusEnum.Active));
            }
            foreach (StockItemsView view in viewStockItems)
            {
                toReturn.Add(this.PopulateBrowseDto(view));
            }

            return toReturn;
        }

        /// <summary>
        /// Lists items with a record in the named warehouse, optionally only active ones by status
        /// id. The DTOs are built from the StockItem, so UnitCost is not set and Status is the
        /// status object's text.
        /// </summary>
        public List<StockBrowseDTO> GetStockItemsByWarehouse(string warehouseName, bool ignoreInActiveProducts)
        {
            var toReturn = new List<StockBrowseDTO>();

            var warehouseViews = new Sage.Accounting.Stock.Views.WarehouseStockItemViews();
            warehouseViews.Query.Filters.Add(new Filter("WarehouseName", warehouseName));
            if (ignoreInActiveProducts)
            {
                warehouseViews.Query.Filters.Add(new Filter("StockItemStatusID", Sage.Accounting.Stock.StockItemStatusDefaults.Active));
            }

            foreach (Sage.Accounting.Stock.Views.WarehouseStockItemView view in warehouseViews)
            {
                var stk = view.StockItem;
                var browseItem = new StockBrowseDTO
                {
                    Code = stk.Code,
                    Name = stk.Name,
                    ProductGroupCode = stk.ProductGroup.Code,
                    Unit = stk.StockUnitName,
                    FreeStock = stk.FreeStockQuantity,
                    StockItemDescription = stk.Description,
                    Fulfilment = stk.SOPOrderFulfilmentMethod.ToString(),
                    Status = stk.StockItemStatus.ToString()
                };
                toReturn.Add(browseItem);
            }

            return toReturn;
        }

        public List<StockBrowseDTO> GetStockItemsByProductGroupAndWarehouse(string productGroup, string warehouseName, bool ignoreInActiveProducts)
        {
            List<StockBrowseDTO> toReturn = new List<StockBrowseDTO>();

            // A blank product group or warehouse name returns an empty list without querying.
            if (new[] { productGroup, warehouseName }.Any(x => string.IsNullOrWhiteSpace(x)))
            {
                return toReturn;
            }

            var warehouseViews = new Sage.Accounting.Stock.Views.WarehouseStockItemViews();
            warehouseViews.Query.Filters.Add(new Filter("WarehouseName", warehouseName));
            // The product group is matched on the joined ProductGroup code column together with
            // the warehouse name.
            warehouseViews.Query.Filters.Add(new Filter("[ProductGroup].[Code]", productGroup));
            if (ignoreInActiveProducts)
            {
                warehouseViews.Query.Filters.Add(new Filter("StockItemStatusID", Sage.Accounting.Stock.StockItemStatusDefaults.Active));
            }

            foreach (Sage.Accounting.Stock.Views.WarehouseStockItemView view in warehouseViews)
            {
                var stk = view.StockItem;
                var browseItem = new StockBrowseDTO
                {
                    Code = stk.Code,
                    Name = stk.Name,
                    ProductGroupCode = stk.ProductGroup.Code,
                    Unit = stk.StockUnitName,
                    FreeStock = stk.FreeStockQuantity,
                    StockItemDescription = stk.Description,
                    Fulfilment = stk.SOPOrderFulfilmentMethod.ToString(),
                    Status = stk.StockItemStatus.ToString()
                };
                toReturn.Add(browseItem);
            }

            return toReturn;
        }
    }
}
