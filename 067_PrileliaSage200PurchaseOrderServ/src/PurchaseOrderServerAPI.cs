using System;
using System.Collections.Generic;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.POP.Group;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Sage.Accounting.POP.Views;
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    /// <summary>
    /// Provides access for a Client to Purchase Orders within Sage 200 Accounting
    /// </summary>
    public class PurchaseOrderServerAPI : PurchaseOrderServerAPIBase, IPurchaseOrderAPI
    {
        /// <summary>
        /// Kept here as well as in the base, because GetMainEntityByDocumentNumbers calls
        /// GetPurchaseOrders on this instance directly.
        /// </summary>
        private readonly IPurchaseOrderSDAO _purchaseOrderSDAO;

        /// <summary>
        /// Initializes a new instance of the <see cref="PurchaseOrderServerAPI"/> class
        /// </summary>
        /// <param name="apiServiceAggregate">The API Service aggregate</param>
        /// <param name="supplierDAO">Supplier data access object</param>
        /// <param name="purchaseOrderSDAO">Purchase order  data access object</param>
        /// <param name="stockSDAO">Stock data access object</param>
        /// <param name="purchaseOrderValidatorGroup">Purchase order validation group</param>
        /// <param name="deleteLineValidator">Handles delete line methods</param>
        public PurchaseOrderServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            ISupplierDAO supplierDAO,            
            IPurchaseOrderSDAO purchaseOrderSDAO,
            IStockSDAO stockSDAO,         
            PurchaseOrderValidatorGroupBase purchaseOrderValidatorGroup,
            IDTOValidator deleteLineValidator,
            ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IPrintingService printingService)
            : base(apiServiceAggregate, supplierDAO, purchaseOrderSDAO, stockSDAO, purchaseOrderValidatorGroup, deleteLineValidator, taxCodesAndTypesSDAO, printingService)
        {
            _purchaseOrderSDAO = purchaseOrderSDAO;
        }


        protected override Prilelia.DTO.Base.ModuleTypeEnum CurrentModule
        {
            get
            {
                // Tells the shared base logic which module this API serves.
                return ModuleTypeEnum.PurchaseOrders;
            }
        }

        protected override string GetProgressMessage(PurchaseOrderDTOBase dto, int currentRecord, int totalOrders)
        {
            // For account ABC while saving the third of ten orders, this gives "Saving purchase
            // order for an account ABC (3/10)".
            return String.Format("Saving purchase order for an account {0} ({1}/{2})", dto.Account, currentRecord, totalOrders);
        }
        protected override LicenceService LicenceServiceFactory()
	    {
            // The base helper picks between the two licence classes. The Ex licence is listed
            // first and the standard one second.
            return InternalLicenceServiceFactory<PurchaseOrderExLicence, PurchaseOrderLicence>();
	    }

        /// <summary>
        /// Get the Purchase order by external ID
        /// </summary>
        /// <param name="fieldName">FieldName</param>
        /// <param name="value">Value</param>
        /// <returns>PurchaseOrderDTO details</returns>
        public override OrderDTO GetPurchaseOrderByExternalId(string fieldName, string value)
        {
            // Goes through the base class's PurchaseOrderSDAO property, not the field kept here.
            return PurchaseOrderSDAO.GetPurchaseOrderDetailsByExternalID(fieldName, value);
        }

        /// <summary>
        /// Gets the order header details for the specified order numbers
        /// </summary>
        /// <param name="orderDataServiceArgs">The order data service args.</param>
        public override List<OrderDTO> GetMainEntityByDocumentNumbers(OrderDataServiceArgs orderDataServiceArgs)
        {
            // Instances are registered and reset before the access check, so the check runs
            // against the current state.
            RegisterInstancesAndReset();

            if (!ModuleAccessCheck.CanEnquire())
            {
                throw new Sage200AccessException("You cannot view sales orders.");
            }

            // A null code list gives null, not an empty list. Callers must handle both results.
            if (orderDataServiceArgs.GetTheseCodes == null)
            {
                return null;
            }

            return _purchaseOrderSDAO.GetPurchaseOrders(orderDataServiceArgs);
        }
    }
}
