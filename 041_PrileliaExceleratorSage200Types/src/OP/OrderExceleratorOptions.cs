/*
 * Option key strings for order settings. Several of the stored key texts differ from the member
 * names, so match on the values.
 */
namespace Prilelia.Excelerator.Sage200.Types.OP
{
    public static class OrderExceleratorOptions
    {
        /// <summary>
        /// The stored key text is "BlankValue", the same text as the master options key.
        /// </summary>
        public const string BlankRangeExists = "BlankValue";
        /// <summary>
        /// The stored key text carries a "Download" prefix.
        /// </summary>
        public const string IgnoreCompleteOrdersOptionKey = "DownloadIgnoreCompleteOrders";
        public const string IgnoreZeroValueLineOptionKey = "IgnoreZeroValueLine";
        public const string DeleteExistingLinesOptionKey = "DeleteExistingLines";
        public const string IgnoreWithoutDetailsOptionKey = "IgnoreWithoutDetails";
        public const string ValidateDuplicateOrExistingCustomerOrderNumberOptionKey = "ValidateDuplicateOrExistingCustomerOrderNumber";
        /// <summary>
        /// The stored key text refers to complete POs in returns orders.
        /// </summary>
        public const string IgnoreUncompletedOrdersInReturnsOptionKey = "DownloadIgnoreCompletePOsInReturnsOrders";
        public const string CopyDespatchedReceivedQtyToReturnQtyKey = "CopyDispatchedQtyToReturnQty";
        /// <summary>
        /// The stored key text refers specifically to sales orders.
        /// </summary>
        public const string RemoveCommentsWhenDownloadingOrdersKey = "RemoveCommentsWhenDownloadingSalesOrders";
    }
}
