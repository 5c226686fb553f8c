/*
 * Attaches browse pickers to stock-transfer spreadsheet fields. The constructor receives one
 * browse object per field from the container. AddBrowseObjects looks up each field in the supplied
 * metadata list by a property-path expression and sets its BrowseObjectFunc. Each func captures an
 * instance field, so opening the same field repeatedly hands back the same browse object.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.StockTransfers.Browses;
using Prilelia.Excelerator.Sage200.StockTransfers.Browses.Location;
using Prilelia.Excelerator.Sage200.StockTransfers.Browses.TransferredTo;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers;

public class StockTransfersAddBrowseObjects : S200AddBrowseObjectsBase
{
    #region  Fields

    private LocationWarehouse _locationWarehouseBrowse;
    private TransferredToWarehouse _transferredToWarehouseBrowse;
    private LocationBin _locationBinBrowse;
    private TransferredToBin _transferredToBinBrowse;
    private BatchSerialNo _batchSerialBrowse;
    private StockItemBrowse _stockItemBrowse;
    private IDateBrowse _dateBrowse;

    #endregion

    public StockTransfersAddBrowseObjects(
        IS200AddBrowseObjectsParams addBrowseObjectsParams,
        LocationWarehouse locationWarehouseBrowse, 
        TransferredToWarehouse transferredToWarehouseBrowse,
        BatchSerialNo batchSerialBrowse,
        IDateBrowse dateBrowse,
        StockItemBrowse stockItemBrowse,
        LocationBin locationBinBrowse, 
        TransferredToBin transferredToBinBrowse) : base(addBrowseObjectsParams)
    {
        _locationWarehouseBrowse = locationWarehouseBrowse;
        // Constructor arguments passed as null throw ArgumentNullException here, so a missing
        // registration fails when this object is built rather than when a field is browsed.
        _transferredToWarehouseBrowse = transferredToWarehouseBrowse ?? throw new ArgumentNullException(nameof(transferredToWarehouseBrowse));
        _batchSerialBrowse = batchSerialBrowse ?? throw new ArgumentNullException(nameof(batchSerialBrowse));
        _dateBrowse = dateBrowse ?? throw new ArgumentNullException(nameof(dateBrowse));
        _stockItemBrowse = stockItemBrowse ?? throw new ArgumentNullException(nameof(stockItemBrowse));
        _locationBinBrowse = locationBinBrowse ?? throw new ArgumentNullException(nameof(locationWarehouseBrowse));
        _transferredToBinBrowse = transferredToBinBrowse ?? throw new ArgumentNullException(nameof(transferredToBinBrowse));
    }

    /// <summary>
    /// The bindings cover the source and destination warehouse and bin, the transfer date and the
    /// stock code on StockTransferDTO, plus the batch/serial number on StockTransferDetailDTO. Each
    /// assignment is independent, so the order of the lines does not matter.
    /// </summary>
    public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
    {
        // The lambda is a property path that identifies the metadata field. Here it is the
        // warehouse nested under the transfer's stock location.
        FindItem<StockTransferDTO>(x => x.StockLocation.Warehouse, exMetaDataList).BrowseObjectFunc = () => _locationWarehouseBrowse;
        FindItem<StockTransferDTO>(x => x.StockLocation.BinDTO.Bin, exMetaDataList).BrowseObjectFunc = () => _locationBinBrowse;
        FindItem<StockTransferDTO>(x => x.TransferredTo.Warehouse, exMetaDataList).BrowseObjectFunc = () => _transferredToWarehouseBrowse;
        FindItem<StockTransferDTO>(x => x.TransferredTo.BinDTO.Bin, exMetaDataList).BrowseObjectFunc = () => _transferredToBinBrowse;
        FindItem<StockTransferDTO>(x => x.TransferDate, exMetaDataList).BrowseObjectFunc = () => _dateBrowse;
        FindItem<StockTransferDetailDTO>(x => x.BatchSerialNumber, exMetaDataList).BrowseObjectFunc = () => _batchSerialBrowse;
        FindItem<StockTransferDTO>(x => x.StockCode, exMetaDataList).BrowseObjectFunc = () => _stockItemBrowse;
    }
}
