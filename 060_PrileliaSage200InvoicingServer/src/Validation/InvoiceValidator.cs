/*
 * Validates an invoice or credit note DTO through the shared sales order validator, adding
 * document type handling and credit-note permissions. The type defaults to Invoice when blank and
 * must be Invoice or CreditNote before base validation runs. New documents are created as the
 * matching Sage type after a permission check. Existing ones are looked up by number and type and
 * can be amended only when printed or live, and credit notes also need amend permission.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Invoicing.Server.Validation
{
    public class InvoiceValidator : SalesOrderValidator<InvoiceDTO>
    {
        private readonly IInvoicingSDAO _invoiceSDAO;
        private IInvoicingModuleAccessCheck _invoicingModuleAccessCheck;
        /// <summary>
        /// Holds the last DTO that passed the type check; it is set again on each validation call.
        /// </summary>
        private InvoiceDTO _dto;

        public InvoiceValidator(IValidatorServiceAggregate validatorServiceAggregate, ISOPDAOBase sopdaoBase, ICustomerDAO customerDAO, IWarehouseSDAO warehouseSDAO, ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId, bool validateConsistentOrderNo, IInvoicingSDAO invoiceSDAO, IInvoicingModuleAccessCheck invoicingModuleAccessCheck) : base(validatorServiceAggregate, sopdaoBase, customerDAO, warehouseSDAO, taxAndTypeCodesSDAO, salesOrderByExternalId, validateConsistentOrderNo)
        {
            _invoiceSDAO = invoiceSDAO;
            _invoicingModuleAccessCheck = invoicingModuleAccessCheck;
        }

        protected override bool InternalValidate(InvoiceDTO objectToValidate)
        {
            var invoice = objectToValidate;
            // The default is written back to the caller's DTO, so later steps and the saved
            // document see Invoice.
            if (string.IsNullOrWhiteSpace(invoice.DocumentType))
                invoice.DocumentType = "Invoice";
            
            // The comparison is case-sensitive: "invoice" fails here, unlike the browse type
            // mapping in the data access.
            if (invoice.DocumentType != "Invoice" && invoice.DocumentType != "CreditNote")
            {
                AddMessage("InvalidDocumentType", invoice.DocumentType);
                return false;
            }
            _dto = objectToValidate;
            return base.InternalValidate(objectToValidate);
        }

        protected override SOPOrderReturn CreateSOPObject(InvoiceDTO dto)
        {
            var invoice = dto;
            if (invoice.DocumentType == "CreditNote")
            {
                // Lacking permission throws instead of recording a message, so validation stops.
                if (!_invoicingModuleAccessCheck.CanAddCreditNote())
                    throw new Sage200AccessException("You cannot create SOP Credit Note.");

                return new SOPCreditNoteReturn();
            }
            else if (invoice.DocumentType == "Invoice")
            {
                if (!ModuleAccessCheck.CanAdd())
                    throw new Sage200AccessException("You cannot create SOP Invoices.");

                return new SOPInvoiceOrder();
            }

            // Other types give no object; InternalValidate already rejects them when it runs
            // first.
            return null;
        }

        protected override SOPOrderReturn FindExistingItem(SalesOrderDTOBase dto)
        {
            var sopOrderReturn = _invoiceSDAO.FindSalesInvoice(dto.DocumentNo, ((InvoiceDTO)dto).DocumentType);
            if (sopOrderReturn == null)
                return null;
            // The document is savable only when it is printed or live; any other status, e.g.
            // complete, makes it unsavable.
            dto.IsSavable = sopOrderReturn.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusPrinted || sopOrderReturn.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusLive;
            return sopOrderReturn;
        }

        protected override bool CanAmend(SOPOrderReturn order, SalesOrderDTOBase dto)
        {
            // Credit notes need both a savable status and amend permission, while invoices rely on
            // status alone.
            if (((InvoiceDTO)dto).DocumentType == "CreditNote")
                return dto.IsSavable && _invoicingModuleAccessCheck.CanAmendCreditNote();
            else
                return dto.IsSavable;
        }

        /// <summary>
        /// No external-id lookup is done for invoices.
        /// </summary>
        protected override ExternalIdResult<SOPOrder> FindByExternalId(InvoiceDTO objectToValidate)
        {
            return null;
        }
    }
}
