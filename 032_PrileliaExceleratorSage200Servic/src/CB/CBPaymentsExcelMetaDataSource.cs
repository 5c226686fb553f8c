using Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments;

namespace Prilelia.Excelerator.Sage200.Services.CB
{
    /// <summary>
    /// Cash book payments Excel Metadata source.
    /// </summary>
    public class CBPaymentsExcelMetaDataSource : CBReceiptsStandardExcelMetaDataSource<CBPaymentBaseDTO, CBPaymentDTO, CBPaymentDetailDTO>
    {
    }
}
