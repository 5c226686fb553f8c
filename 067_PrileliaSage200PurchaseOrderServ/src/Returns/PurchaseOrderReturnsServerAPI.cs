/*
 * Specialises the shared purchase-order server API for purchase returns. It fixes the module and
 * description, and sends lookups, browse and print requests to the return DAO. Sage objects are
 * treated as POPReturn when prices are recalculated. The public read methods check module access
 * before calling the DAO. Requests without a code list yield null rather than an empty list.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server.Returns
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using Prilelia.API.Common.Validation;
    using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Models;
    using Prilelia.Sage200.Finance.Server;
    using Prilelia.Sage200.Finance.Server.POP;
    using Prilelia.Sage200.Finance.Server.PurchaseLedger;
    using Prilelia.Sage200.Finance.Server.Stock;
    using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
    using Prilelia.Sage200.Finance.Server.Validation.POP.Group;
    using Prilelia.Sage200.PurchaseOrder.Server.Returns.Validation;
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.Sage200.Types;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
    using Prilelia.Sage200.Server;
    using Prilelia.API.Common.Licence;
    using Prilelia.DTO.Base.Interfaces;
    using Prilelia.Sage200.Finance.Server.Types;
    using Sage.Accounting.POP;

    [DataContract]
    public class PurchaseOrderReturnsServerAPI : PurchaseOrderServerAPIBase, Finance.Types.IPurchaseReturnsAPI
    {
        /// <summary>
        /// Return-specific DAO, held alongside the general purchase-order DAO that goes to the base
        /// class.
        /// </summary>
        private readonly IPurchaseOrderReturnSDAO _purchaseOrderReturnDAO;

        public PurchaseOrderReturnsServerAPI(
            IAPIServiceAggregate apiServiceAggregate,
            ISupplierDAO supplierDAO,
            IPurchaseOrderSDAO purchaseOrderSDAO,
            IStockSDAO stockSDAO,
            PurchaseOrderValidatorGroupBase purchaseOrderValidatorGroup,
            IPurchaseOrderReturnSDAO purchaseOrderReturnDAO,
            IDTOValidator deleteLineValidator,
            ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO,
            IPrintingService printingService)
            : base(apiServiceAggregate, supplierDAO, purchaseOrderSDAO, stockSDAO, purchaseOrderValidatorGroup, deleteLineValidator, taxCodesAndTypesSDAO, printingService)
        {
            // Fails at construction, so a missing registration shows up on resolve rather than on
            // the first lookup.
            if (purchaseOrderReturnDAO == null) throw new ArgumentNullException("purchaseOrderReturnDAO");
            this._purchaseOrderReturnDAO = purchaseOrderReturnDAO;
        }

        protected override ModuleTypeEnum CurrentModule { get { return ModuleTypeEnum.PurchaseReturns; } }

        protected override string OrderTypeDesc { get { return "Purchase Return"; } }

        /// <summary>
        /// Prefers the Sage object already attached to the DTO and loads by DocumentNo only when
        /// none is attached. An attached object that is not a POPReturn makes the cast throw
        /// InvalidCastException.
        /// </summary>
        public override POPOrderReturn GetSageObjectForCalculatePrices(OrderDTO dto)
        {
            if (dto.SageObject != null)
                return (POPReturn)dto.SageObject;
            return this._purchaseOrderReturnDAO.FindPurchaseOrderReturn(dto.DocumentNo);
        }

        /// <summary>
        /// The cast requires a POPReturn, such as GetSageObjectForCalculatePrices returns. Any
        /// other POPOrderReturn throws before CalculateValues runs.
        /// </summary>
        public override void ConfirmForCalculatePrices(POPOrderReturn purchaseOrder)
        {
            ((POPReturn)purchaseOrder).CalculateValues();
        }

        /// <summary>
        /// Access is checked against the view purchase order form, not against the returns module,
        /// because the rows read are purchase orders.
        /// </summary>
        public List<OrderDTO> GetPurchaseOrdersAsReturnsByDocumentNumbers(BrowseGetDataArgs dataArgs)
        {
            this.RegisterInstancesAndReset();

            if (!this.CanPOEnquiry())
                throw new Sage200AccessException("You cannot view purchase orders.");
            // A null code list returns null, so callers must null-check the result.
            if (dataArgs.GetTheseCodes == null)
                return null;
            return this._purchaseOrderReturnDAO.GetPurchaseOrdersAsReturns(dataArgs);
        }

        private bool CanPOEnquiry()
        {
            this.RegisterInstancesAndReset();
            return this.ModuleAccessCheck.IsAllowed("Sage.MMS.POP.ViewPurchaseOrderForm");
        }

        /// <summary>
        /// Keeps the order of documentNos. The first number the DAO cannot find throws and discards
        /// the items gathered so far, so a partial list is never returned. Empty input gives an
        /// empty list.
        /// </summary>
        public override List<Sage.Accounting.POP.POPPrintOrderItem> GetPrintPOPOrder(List<string> documentNos)
        {
            if (!this.ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view Purchase returns.");

            var popOrderList = new List<POPPrintOrderItem>();


            foreach (var documentNo in documentNos)
            {
                var popOrder = this._purchaseOrderReturnDAO.FindPrintPOPReturn(documentNo);
                if (popOrder == null)
                    throw new Exception("Invalid return number:" + documentNo);
                popOrderList.Add(popOrder);
            }

            return popOrderList;
        }

        /// <summary>
        /// Resets, checks enquiry access, returns null for a missing code list, then reads returns
        /// through the return DAO.
        /// </summary>
        public override List<OrderDTO> GetMainEntityByDocumentNumbers(Finance.Types.Browse.OrderDataServiceArgs orderDataServiceArgs)
        {
            this.RegisterInstancesAndReset();

            if (!this.ModuleAccessCheck.CanEnquire())
                throw new Sage200AccessException("You cannot view sales orders.");

            if (orderDataServiceArgs.GetTheseCodes == null)
                return null;

            return this._purchaseOrderReturnDAO.GetPurchaseReturns(orderDataServiceArgs);
        }

        /// <summary>
        /// Example: account ABC01, record 3 of 10 gives "Saving Purchase return for an account
        /// ABC01 (3/10)".
        /// </summary>
        protected override string GetProgressMessage(PurchaseOrderDTOBase dto, int currentRecord, int totalOrders)
        {
            return string.Format("Saving Purchase return for an account {0} ({1}/{2})", dto.Account, currentRecord, totalOrders);
        }

        protected override LicenceService LicenceServiceFactory()
        {
            return this.InternalLicenceServiceFactory<PurchaseReturnsExLicence, PurchaseReturnsLicence>();
        }

        /// <summary>
        /// Lookup by external id is not offered for returns; any field name and value yields null.
        /// </summary>
        public override OrderDTO GetPurchaseOrderByExternalId(string fieldName, string value)
        {
            return null;
        }
    }
}
