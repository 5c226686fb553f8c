/*
 * Runs a stock-item browse over the stock browse services for a stock transfer sheet. Before
 * display, BeforeSearch reads the source and destination warehouse and bin from row 1 of the
 * StockTransferDTO mapping, and the browse will not open unless a source warehouse and bin are
 * given. Those four locations are passed into every data request, so each item row carries free
 * and allocated quantities for both bins. Selected rows are then written back to the
 * StockTransferDTO fields listed in RangesAndFieldsToPopulate.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base.MetaData;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses
{
    public class StockItemBrowse : Prilelia.Excelerator.UI.BrowseCore.BrowseMetadataFeedBased
    {
        /// <summary>
        /// Holds the field list last built by InternalGetAvailableFields, which includes the bin
        /// quantity columns.
        /// </summary>
        List<BrowseMetadata> _stockMetadata;
        readonly bool _removeOnSelected;

        #region to be injected / not injected that requires external logic via caller of form
        /// <summary>
        /// BeforeSearch fills these from the sheet. The argument factories in InitialiseViewModel
        /// read them only when a request is built, so the values at request time are the ones used.
        /// </summary>
        public string FromWarehouse { get; set; }
        public string FromBin { get; set; }
        public string ToLocation { get; set; }
        public string ToBin { get; set; }
        #endregion

        /// <summary>
        /// Lists the stock items through the stock browse services; before the browse opens the
        /// row's locations are read (BeforeSearch).
        /// </summary>
        public StockItemBrowse(ISTBrowseServices stBrowseServices, Prilelia.Excelerator.Types.Browse.IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(stBrowseServices.StockByFieldsAsObjects, stBrowseServices.GetStockMetadata, browseExceleratorBaseParams, settingsFileName)
        {
            // BeforeSearch runs as the BeforeDisplay hook; its exception for a blank source
            // warehouse or bin stops the browse from opening.
            BeforeDisplay = BeforeSearch;
        }

        protected override bool DefaultMultiSelection => true;

        protected override bool RemoveOnSelected => _removeOnSelected;

        protected override async Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            // The base call gives the server's stock fields; ToList gives a new list, so the
            // entries added below go only into this browse's copy.
            var infFields = await base.InternalGetAvailableFields(serviceArgs);
            infFields = infFields.ToList();

            infFields.Add(new BrowseMetadata(StockItemSchema.FromBinFreeQty, "From Bin Free Qty"));
            infFields.Add(new BrowseMetadata(StockItemSchema.FromBinAllocQty, "From Bin Alloc Qty"));
            infFields.Add(new BrowseMetadata(StockItemSchema.ToBinFreeQty, "To Bin Free Qty"));
            infFields.Add(new BrowseMetadata(StockItemSchema.ToBinAllocQty, "To Bin Alloc Qty"));
            infFields.Add(new BrowseMetadata(StockItemSchema.ToBinAllocQty, "To Bin Alloc Qty"));
            _stockMetadata = infFields;
            var returnTask = Task.Run(() => _stockMetadata);
            return _stockMetadata;
        }

        /// <summary>
        /// Code is the one field that must always be fetched, since it identifies each selected
        /// item.
        /// </summary>
        protected override List<string> MandatoryFields => new List<string>
        {
            StockItemSchema.Code,
        };

        /// <summary>
        /// The numbers set column order, so Code is first and ToBinAllocQty is seventh;
        /// SetDefaultFieldsToList applies this map to allFields.
        /// </summary>
        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            var fields = new Dictionary<string, int>
            {
                { StockItemSchema.Code, 1 },
                { StockItemSchema.Name, 2 },
                { StockItemSchema.StockUnitName, 3 },
                { StockItemSchema.FromBinFreeQty, 4 },
                { StockItemSchema.FromBinAllocQty, 5 },
                { StockItemSchema.ToBinFreeQty, 6 },
                { StockItemSchema.ToBinAllocQty, 7 },
            };

            return SetDefaultFieldsToList(allFields, fields);
        }

        /// <summary>
        /// Keys are StockTransferDTO property paths and values are browse field names; for example,
        /// a chosen row's FromBinFreeQty value goes to StockLocation.BinDTO.FreeStock.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate => new Dictionary<string, string>
        {
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.StockCode), "Code" },
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.StockItemName), "Name" },
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.StockUnit), "StockUnitName" },
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.StockLocation.BinDTO.FreeStock), "FromBinFreeQty" },
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.StockLocation.BinDTO.Allocated), "FromBinAllocQty" },
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.TransferredTo.BinDTO.FreeStock), "ToBinFreeQty" },
            { ExUtils.GetFullPropertyName<StockTransferDTO>(x => x.TransferredTo.BinDTO.Allocated), "ToBinAllocQty" },
        };
        
        /// <summary>
        /// Selected rows are fetched with the same GetDataFunc as the list itself, run inside
        /// Task.Run.
        /// </summary>
        protected override Func<BrowseGetDataArgs, Task<List<object>>> GetSelectedDataFunc => getDataArgs => 
            Task.Run(() => GetDataFunc(getDataArgs));

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            ViewModel.AlwaysGetSelectedData = true;
            // The lambda reads FromWarehouse, FromBin, ToLocation and ToBin each time it runs, so
            // it picks up values set by BeforeSearch after initialisation.
            ViewModel.CreateBrowseDataArgs = (flds) => new StockDataServiceArgs(new WarehouseBin(FromWarehouse, FromBin), new WarehouseBin(ToLocation, ToBin)) { GetTheseFields = flds };
            ViewModel.CreateGetSelectedDataArgs = (codes, flds) =>
            {
                var fromWarehouseBin = new WarehouseBin(FromWarehouse, FromBin);
                var toWarehouseBin = new WarehouseBin(ToLocation, ToBin);
                var f = flds;
                // f refers to the same list object as flds, so these five names are added to the
                // caller's list itself; this makes sure the unit and bin quantities come back for
                // the selected items.
                f.AddRange(new[] { "StockUnitName", "FromBinFreeQty", "FromBinAllocQty", "ToBinFreeQty", "ToBinAllocQty" });

                return new StockDataServiceArgs(codes)
                {
                    FromLocation = fromWarehouseBin,
                    ToLocation = toWarehouseBin,
                    GetTheseFields = f
                };
            };
            // At initialisation the caption may show empty warehouse and bin; BeforeSearch sets it
            // again once the sheet values are read.
            SetHeadingMsg();
        }


        protected void SetHeadingMsg()
        {
            Caption = $"Stock Items for warehouse {this.FromWarehouse}, bin {this.FromBin}";
        }

        /// <summary>
        /// Returns true only when both source values are non-blank; the destination may be blank
        /// and is then stored as null. For example, warehouse "A" with an empty bin cell leaves
        /// FromBin null, so the method throws.
        /// </summary>
        bool BeforeSearch(Prilelia.Excelerator.UI.BrowseCore.BrowseBaseNew<BrowseSettings> c)
        {
            var warehouse = SpreadsheetIOAPI.GetValue<StockTransferDTO>(1, x => x.StockLocation.Warehouse);
            // A null cell gives null rather than an empty string, and IsNullOrWhiteSpace below
            // treats both the same.
            FromWarehouse = warehouse != null ? warehouse.ToString() : null;
            var bin = SpreadsheetIOAPI.GetValue<StockTransferDTO>(1, x => x.StockLocation.BinDTO.Bin);
            FromBin = bin != null ? bin.ToString() : null;
            var toWarehouse = SpreadsheetIOAPI.GetValue<StockTransferDTO>(1, x => x.TransferredTo.Warehouse);
            ToLocation = toWarehouse != null ? toWarehouse.ToString() : null;
            var toBin = SpreadsheetIOAPI.GetValue<StockTransferDTO>(1, x => x.TransferredTo.BinDTO.Bin);
            ToBin = toBin != null ? toBin.ToString() : null;

            if (string.IsNullOrWhiteSpace(FromWarehouse) == false && string.IsNullOrWhiteSpace(FromBin) == false)
            {
                SetHeadingMsg();
                return true;
            }

            throw new Exception("Please enter warehouse and bin");
        }
    }
}
