using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Excelerator.Sage200.Services.CB
{
    /// <summary>
    /// Cash book receipts Excel Metadata source.
    /// </summary>
    public class CBReceiptsStandardExcelMetaDataSource : CBReceiptsStandardExcelMetaDataSource<CBReceiptBaseDTO, CBReceiptDTO, CBReceiptDetailDTO>
    {
    }
}
