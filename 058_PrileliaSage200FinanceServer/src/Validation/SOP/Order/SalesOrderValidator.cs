/*
 * Validates sales orders and quotations by running the shared base validation and then writing
 * order-only fields onto the Sage order. These fields are allowed delivery-date warnings,
 * requested and promised delivery dates, and payment-with-order settings. Any Sage exception
 * raised along the way becomes a Generic message and a false result. It also supplies the base
 * class's hooks: looking up an existing document by number, creating a new SOPOrder after an
 * access check, external-id lookup, and the overwrite rule.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public class SalesOrderValidator<TSalesOrderDTOBase> : SalesOrderValidatorBase<TSalesOrderDTOBase>
        where TSalesOrderDTOBase : SalesOrderDTOBase
    {
        public SalesOrderValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            ISOPDAOBase salesOrderSDAO,
            ICustomerDAO customerDAO,
            IWarehouseSDAO warehouseSDAO,
            ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO,
            IItemByExternalId<SOPOrder> salesOrderByExternalId,
            bool validateConsistentOrderNo) : base(
            validatorServiceAggregate,
            salesOrderSDAO,
            customerDAO,
            warehouseSDAO,
            taxAndTypeCodesSDAO,
            salesOrderByExternalId,
            validateConsistentOrderNo)
        {
        }

        protected override bool InternalValidate(TSalesOrderDTOBase objectToValidate)
        {
            try
            {
                var returnValue = base.InternalValidate(objectToValidate);

                // When base validation fails, no order fields are touched.
                if (!returnValue)
                {
                    return returnValue;
                }

                var order = (SOPOrderReturn)objectToValidate.SageObject;

                //Allow setting delivery date before order date
                Sage.Accounting.Application.AllowableWarnings.Add(order, typeof(DeliveryDateIsEarlierThanOrderDateException));
                // Past delivery dates are allowed as well; both warnings are registered before the
                // dates are assigned below.
                Sage.Accounting.Application.AllowableWarnings.Add(order, typeof(DeliveryDateIsInThePastException));

                if (objectToValidate.RequestDeliveryDate != null)
                {
                    // Only the date part is kept, so a value at 15:30 becomes midnight of the same
                    // day.
                    order.RequestedDeliveryDate = objectToValidate.RequestDeliveryDate.Value.Date;
                }

                if (objectToValidate.PromiseDeliveryDate != null)
                {
                    order.PromisedDeliveryDate = objectToValidate.PromiseDeliveryDate.Value.Date;
                }

                // A payment failure still returns after the dates have already been written to the
                // order.
                if (!PopulatePayment(objectToValidate, order))
                {
                    returnValue = false;
                }

                return returnValue;
            }
            catch (SageAccountingException exception)
            {
                AddMessage("Generic", exception.Message);
                return false;
            }
        }

        /// <summary>
        /// Each Y/N flag is trimmed and upper-cased, so " y " counts as yes, while null, blank or
        /// anything else counts as no. The method returns false only when the payment method is
        /// missing or cannot be found; without payment with order it stops early and returns true.
        /// </summary>
        protected virtual bool PopulatePayment(SalesOrderDTOBase salesOrderDto, SOPOrderReturn sopOrder)
        {
            //If standard order will not enforce complete payment on order they can at the financial
            Sage.Accounting.Application.AllowableWarnings.Add(sopOrder, typeof(OrderHasAssociatedFullPaymentException));

            //Set header to pay with order 
            if (!string.IsNullOrWhiteSpace(salesOrderDto.RecordPaymentWithOrder)
                && salesOrderDto.RecordPaymentWithOrder.Trim().ToUpper() == "Y")
            {
                sopOrder.PaymentWithOrder = true;
            }
            else
            {
                sopOrder.PaymentWithOrder = false;
            }

            //If not pay with order then don’t worry about rest of payment form fields
            if (!sopOrder.PaymentWithOrder)
            {
                return true;
            }

            //Payment method is required field on SOP order payment
            if (string.IsNullOrWhiteSpace(salesOrderDto.PaymentMethod))
            {
                // Starts an empty parameter list, so PaymentMethodRequired carries no leftover
                // parameters.
                MessageParameters = new List<string>();
                AddMessage("PaymentMethodRequired");
                return false;
            }

            //Set Order Payment Type: Y = Full; N = Partial
            if (!string.IsNullOrWhiteSpace(salesOrderDto.FullPayment)
                && salesOrderDto.FullPayment.Trim().ToUpper() == "Y")
            {
                sopOrder.PaymentType = SOPOrderPaymentTypeEnum.Full;
            }
            else
            {
                sopOrder.PaymentType = SOPOrderPaymentTypeEnum.Partial;
            }

            //if partial then set amount
            if (salesOrderDto.Payment.HasValue && sopOrder.PaymentType == SOPOrderPaymentTypeEnum.Partial)
            {
                sopOrder.PaymentValue = salesOrderDto.Payment.Value;
            }

            //InvoiceLess payment immediately: Y/N
            if (!string.IsNullOrWhiteSpace(salesOrderDto.PaymentWithOrder)
                && salesOrderDto.PaymentWithOrder.Trim().ToUpper() == "Y")
            {
                sopOrder.InvoicePaymentImmediately = true;
            }
            else
            {
                sopOrder.InvoicePaymentImmediately = false;
            }

            //Payment Reference
            if (!string.IsNullOrWhiteSpace(salesOrderDto.PaymentReference))
            {
                sopOrder.PaymentReference = salesOrderDto.PaymentReference;
            }

            //Payment Method
            if (!string.IsNullOrWhiteSpace(salesOrderDto.PaymentMethod))
            {
                // An unknown code fails with InvalidPaymentMethod and the code as its parameter. A
                // found method also supplies the bank account.
                var paymentMethod = SalesOrderSDAO.FindPaymentMethod(salesOrderDto.PaymentMethod);
                if (paymentMethod == null)
                {
                    AddMessage("InvalidPaymentMethod", salesOrderDto.PaymentMethod);
                    return false;
                }

                sopOrder.PaymentMethod = paymentMethod;
                sopOrder.PaymentBankAccount = paymentMethod.PaymentBankAccount;
            }

            return true;
        }

        protected override SOPOrderReturn FindExistingItem(SalesOrderDTOBase orderDTO)
        {
            // The check uses the generic type argument, not the DTO's runtime type. It is an exact
            // match, so a type argument derived from QuotationDTO is looked up as a sales order.
            if (typeof(TSalesOrderDTOBase) == typeof(QuotationDTO))
            {
                return SalesOrderSDAO.FindQuotation(orderDTO.DocumentNo);
            }

            return SalesOrderSDAO.FindSalesOrder(orderDTO.DocumentNo);
        }

        protected override SOPOrderReturn CreateSOPObject(TSalesOrderDTOBase dto)
        {
            // Creation is refused by exception, not by message, when the module does not allow
            // adding.
            if (!ModuleAccessCheck.CanAdd())
            {
                throw new Sage200AccessException("Cannot create sales orders. ");
            }

            return new SOPOrder();
        }

        protected override ExternalIdResult<SOPOrder> FindByExternalId(TSalesOrderDTOBase objectToValidate)
        {
            // ValidationRequired is set before every lookup.
            _salesOrderByExternalId.ValidationRequired = true;
            return _salesOrderByExternalId.GetExistingItem(objectToValidate);
        }

        protected override bool OverwriteAllowed(SalesOrderDTOBase dto)
        {
            // When no external id field is named, overwriting is always allowed; otherwise the
            // DTO's CanOverWrite decides.
            if (string.IsNullOrWhiteSpace(dto.ExternalIDFieldName))
            {
                return true;
            }

            return dto.CanOverWrite;
        }
    }
}
