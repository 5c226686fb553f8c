/*
 * Concrete purchase order spreadsheet workflow: it fixes the generic order, detail and base DTO
 * types of POExceleratorBase and supplies only the transaction description, leaving download,
 * price calculation and printing to the base classes.
 */
using Autofac;
using System.Data.SqlClient;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Excelerator.Types;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class Excelerator:
        POExceleratorBase<PurchaseOrderDTO, PurchaseOrderDetailDTO, PurchaseOrderBaseDTO>
    {
        public Excelerator(IOrderExceleratorServiceAggregate serviceAggregate):base(serviceAggregate)
        {
        }

        /// <summary>
        /// Description this subclass reports for its transaction type; every other behaviour comes
        /// from the base.
        /// </summary>
        protected override string TransactionTypeDesc
        {
            get
            {
                return "Purchase Order";
            }
        }
    }
}
