/*
 * Holds the keys of the display groups used by the stock transfer metadata. The metadata source
 * uses these constants both as group keys and as parent references for nested groups, so changing
 * one value changes both sides together.
 */
namespace Prilelia.Excelerator.Sage200.Services.StockTransfers
{
    public class GroupNames
    {
        public const string StockItem = "StockItem";
        public const string StockLocation = "StockLocation";
        public const string LocationBin = "LocationBin";
        public const string LocationLevels = "LocationLevels";
        public const string TransferredTo = "TransferredTo";
        public const string TransferredToBin = "TransferredToBin";
        public const string TransferredToLevels = "TransferredToLevels";
        public const string References = "References";
        public const string TraceableStock = "TraceableStock";
        public const string BatchTraceable = "BatchTraceable";
        public const string SerialTraceable = "SerialTraceable";
    }
}
