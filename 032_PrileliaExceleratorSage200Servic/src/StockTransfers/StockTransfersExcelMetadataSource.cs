/*
 * Builds the spreadsheet metadata for stock transfers from scratch. GetMetaData first declares the
 * display groups, some nested under a parent group. It then registers header fields through
 * AddHeaderDetail for the source location, the destination location and the references, followed
 * by detail fields for the stock item and traceable stock. Next it sets PreviousVersionRangeName
 * on each detail field, adds the company field and names the key range. Nothing is cached: each
 * call returns a new ExcelBasicMetaData object.
 */
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using System;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Services.StockTransfers
{
    public class StockTransfersExcelMetadataSource : MetaDataSourceBase
    {
        /// <summary>
        /// Passes both dependencies to MetaDataSourceBase; GetMetaData below makes no version check
        /// of its own.
        /// </summary>
        public StockTransfersExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) : base(optionsConfigurationService, versionFunc){}
        
        
        /// <summary>
        /// Registers a property of StockTransferDTO as a header field in the given group and marks
        /// it as allowed to be a header. It returns the field so callers can chain another
        /// Configure for their own settings. Detail fields further down are added with
        /// MetaDataFields.Add directly and so do not pass through this marking.
        /// </summary>
        private ExcelBasicMetaDataField AddHeaderDetail(ExcelBasicMetaData metadata,
            Expression<Func<StockTransferDTO, object>> expr, string displayGroup)
            => metadata.MetaDataFields.Add(expr, headDetailInd: HeadDetailInd.Header, displayGroup: displayGroup)
                .Configure(field => field.CanBeHeader = true);

        public override ExcelBasicMetaData GetMetaData()
        {
            // Unlike the sales order source, this does not start from base.GetMetaData(), so every
            // group and field the sheet needs must be added below.
            var metaData = new ExcelBasicMetaData();

            // Clearing removes any groups the new object already holds, so the list ends up with
            // the eleven groups added below, in this order.
            metaData.GroupHeadingsList.Clear();

            // Groups given two arguments are top level. Where a third argument is given, it is the
            // key of the parent group, so Stocking Levels and Bin sit under Stock Location. Each
            // parent is added before its children.
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.StockItem, "Stock Item"));
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.StockLocation, "Stock Location"));
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.LocationLevels, "Stocking Levels", GroupNames.StockLocation));
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.LocationBin, "Bin", GroupNames.StockLocation));
            
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.TransferredTo, "Transferred To"));
            // These captions repeat those of the Stock Location children, but their keys differ,
            // so the destination levels and bin stay separate groups.
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.TransferredToLevels, "Stocking Levels", GroupNames.TransferredTo));
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.TransferredToBin, "Bin", GroupNames.TransferredTo));
            
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.References, "References"));

            
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.TraceableStock, "Traceable Stock"));
            // Batch and serial groups nest under Traceable Stock. The detail fields below put
            // BatchSerialNumber and SellBy in the parent and the rest in one child or the other.
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.BatchTraceable, "Batch Traceable", GroupNames.TraceableStock));
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(GroupNames.SerialTraceable, "Serial Traceable", GroupNames.TraceableStock));
           
            #region Header

            // Source location fields navigate StockLocation, and the destination fields further
            // down navigate TransferredTo through the same property names. Each RangeHeading
            // therefore carries a Location or Transferred To prefix to tell the two sets apart.
            AddHeaderDetail(metaData, x => x.StockLocation.Warehouse, GroupNames.StockLocation)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Money;
                    field.RangeHeading = "Stock Location";
                });
            // Stock balance figures come through StockBalanceDto, while reorder, minimum and
            // maximum levels sit on the location itself. All seven go into the Stocking Levels
            // child of Stock Location and are set Numeric.
            AddHeaderDetail(metaData, x => x.StockLocation.StockBalanceDto.OnOrder, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location On Order";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.StockBalanceDto.Allocated, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Allocated Stock";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.StockBalanceDto.FreeStock, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Free Stock";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.StockBalanceDto.TotalInStock, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Total Stock";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.ReorderLevel, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Reorder Level";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.MinimumLevel, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Minimum Level";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.MaximumLevel, GroupNames.LocationLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Maximum Level";
                });

            // Bin figures come through BinDTO and go into the Bin child group rather than Stocking
            // Levels.
            AddHeaderDetail(metaData, x => x.StockLocation.BinDTO.Bin, GroupNames.LocationBin)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Money;
                    field.RangeHeading = "Location Bin";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.BinDTO.Allocated, GroupNames.LocationBin)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Allocated Stock";
                });
            AddHeaderDetail(metaData, x => x.StockLocation.BinDTO.FreeStock, GroupNames.LocationBin)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Location Free Stock";
                });
            
            // Mirrors the Stock Location block for the destination: the same eleven paths under
            // TransferredTo, in the same order, spread over the Transferred To group and its two
            // children.
            AddHeaderDetail(metaData, x => x.TransferredTo.Warehouse, GroupNames.TransferredTo)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Money;
                    field.RangeHeading = $"Transferred To"; 
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.StockBalanceDto.OnOrder, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = $"Transferred To On Order";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.StockBalanceDto.Allocated, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Allocated Stock";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.StockBalanceDto.FreeStock, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Free Stock";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.StockBalanceDto.TotalInStock, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Total Stock";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.ReorderLevel, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Reorder Level";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.MinimumLevel, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Minimum Level";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.MaximumLevel, GroupNames.TransferredToLevels)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Maximum Level";
                });

            AddHeaderDetail(metaData, x => x.TransferredTo.BinDTO.Bin, GroupNames.TransferredToBin)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Money;
                    field.RangeHeading = "Transferred To Bin";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.BinDTO.Allocated, GroupNames.TransferredToBin)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Allocated Stock";
                });
            AddHeaderDetail(metaData, x => x.TransferredTo.BinDTO.FreeStock, GroupNames.TransferredToBin)
                .Configure(field =>
                {
                    field.SpecialProperties = ExcelSpecialProperties.Numeric;
                    field.RangeHeading = "Transferred To Free Stock";
                });

            // The reference fields keep only what AddHeaderDetail sets, header and allowed as
            // header, with no SpecialProperties or RangeHeading of their own.
            AddHeaderDetail(metaData, x => x.TransferDate, GroupNames.References);
            AddHeaderDetail(metaData, x => x.Reference, GroupNames.References);
            AddHeaderDetail(metaData, x => x.SecondReference, GroupNames.References);

            #endregion

            #region Detail

            // Detail fields mix two types: StockCode, StockItemName and StockUnit are read from
            // StockTransferDTO and the rest from StockTransferDetailDTO, each picked by the type
            // argument of Add. They bypass AddHeaderDetail, so CanBeHeader is not set on them
            // here.
            metaData.MetaDataFields.Add<StockTransferDTO>(x => x.StockCode, HeadDetailInd.Detail, GroupNames.StockItem)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Money);
            metaData.MetaDataFields.Add<StockTransferDTO>(x => x.StockItemName, HeadDetailInd.Detail, GroupNames.StockItem);
            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.Quantity, HeadDetailInd.Detail, GroupNames.StockItem);
            metaData.MetaDataFields.Add<StockTransferDTO>(x => x.StockUnit, HeadDetailInd.Detail, GroupNames.StockItem)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);

            // BatchSerialNumber and SellBy go in the Traceable Stock parent group,
            // QuantityAvailable goes in Batch Traceable, and the last four go in Serial Traceable.
            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.BatchSerialNumber, HeadDetailInd.Detail, GroupNames.TraceableStock);
            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.SellBy, HeadDetailInd.Detail, GroupNames.TraceableStock)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);

            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.QuantityAvailable, HeadDetailInd.Detail, GroupNames.BatchTraceable)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);

            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.Supplier, HeadDetailInd.Detail, GroupNames.SerialTraceable)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);
            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.Received, HeadDetailInd.Detail, GroupNames.SerialTraceable)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);
            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.UseBy, HeadDetailInd.Detail, GroupNames.SerialTraceable)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);
            metaData.MetaDataFields.Add<StockTransferDetailDTO>(x => x.Allocated, HeadDetailInd.Detail, GroupNames.SerialTraceable)
                .Configure(field => field.SpecialProperties = ExcelSpecialProperties.Numeric);

            #endregion

            #region Support previous version range names

            // Each lookup uses the same type argument and expression as its Add call above, so
            // this region depends on those fields being registered already and must stay after the
            // Detail region. All eleven detail fields, and only they, get a
            // PreviousVersionRangeName.
            metaData.MetaDataFields.Item<StockTransferDTO>(x => x.StockCode).PreviousVersionRangeName = "Stock Code";
            metaData.MetaDataFields.Item<StockTransferDTO>(x => x.StockItemName).PreviousVersionRangeName = "Stock Item Name";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.Quantity).PreviousVersionRangeName = "Quantity";
            metaData.MetaDataFields.Item<StockTransferDTO>(x => x.StockUnit).PreviousVersionRangeName = "Stock Unit";

            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.BatchSerialNumber).PreviousVersionRangeName = "Batch Serial Number";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.SellBy).PreviousVersionRangeName = "SellyBy";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.QuantityAvailable).PreviousVersionRangeName = "Quantity Available";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.Supplier).PreviousVersionRangeName = "Supplier";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.Received).PreviousVersionRangeName = "Received";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.UseBy).PreviousVersionRangeName = "Use By";
            metaData.MetaDataFields.Item<StockTransferDetailDTO>(x => x.Allocated).PreviousVersionRangeName = "Allocated";

            #endregion

            // The company field is taken from StockTransferBaseDTO with HeadDetailInd.Unknown
            // rather than Header or Detail. It is browsed through the sage_company column, and
            // AddMirrorDownload is switched off for it.
            var id = metaData.MetaDataFields.Add<StockTransferBaseDTO>(x => x.Company, HeadDetailInd.Unknown, displayName: "Sage Company")
                .Configure(field => {
                    field.BrowseColumn = "sage_company";
                    field.AddMirrorDownload = false;
                });

            // The key range name is the full property path of StockTransferDetailDTO.Quantity, so
            // it names the same property as the Quantity detail field; renaming that property
            // changes both.
            metaData.KeyRange = ExUtils.GetFullPropertyName<StockTransferDetailDTO>(x => x.Quantity);

            return metaData;
        }
    }
}
