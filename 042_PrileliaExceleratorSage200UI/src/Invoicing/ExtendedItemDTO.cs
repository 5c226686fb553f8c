/*
 * Wraps a sales order header DTO with a selection flag and a print-status string, for a list where
 * rows are picked and printed.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.UI.Invoicing
{
    public class ExtendedItemDTO
    {
        public readonly SalesOrderDTOBase SalesOrderDTO;

        public ExtendedItemDTO(SalesOrderDTOBase salesOrderDTO)
        {          
            SalesOrderDTO = salesOrderDTO;
        }
        public bool IsSelected { get; set; }

        public string DocumentPrintStatus { get; set; }
    }
}
