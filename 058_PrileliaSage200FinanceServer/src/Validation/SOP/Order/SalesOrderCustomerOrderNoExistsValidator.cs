/*
 * Checks a sales order's customer order number, held in AccountDocumentNo, against orders already
 * saved for the same customer and against the other orders in the same submitted batch. The
 * order's own setting picks the mode. In warn mode, each problem goes through IgnoreWarning and
 * fails only when that returns false. In error mode, each problem adds an error message and fails.
 * Any other setting skips every check and passes.
 */
using System;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public class SalesOrderCustomerOrderNoExistsValidator : DTOWarningValidator<SalesOrderDTOBase>
    {
        private readonly ISalesOrderSDAO _salesOrderSDAO;
        private readonly ICustomerDAO _customersDAO;

        public SalesOrderCustomerOrderNoExistsValidator(
            ISalesOrderSDAO salesOrderSDAO
            , ICustomerDAO customerDAO
            , IValidatorServiceAggregate validatorServiceAggregate
        )
            : base(validatorServiceAggregate)
        {
            _salesOrderSDAO = salesOrderSDAO ?? throw new ArgumentNullException("salesOrderSDAO");
            _customersDAO = customerDAO ?? throw new ArgumentNullException("customerDAO");
        }

        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            var resultCode = true;

            // The customer is loaded before the mode is checked; its SLCustomerAccount is the
            // account that saved orders are matched against.
            Sage.Accounting.SalesLedger.Customer customer = _customersDAO.GetCustomerData(objectToValidate.Account);
            switch (objectToValidate.ValidateDuplicateOrExistingCustomerOrderNumber)
            {
                case Types.OrderProcessing.ValidateCustomerOrderNo.ValidateCustomerOrderNoWarn:
                    // In warn mode a blank number is only a warning, and none of the duplicate
                    // checks run for it.
                    if (string.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo))
                    {
                        if (!IgnoreWarning(objectToValidate, "CustomerOrderNoMissing"))
                        {
                            resultCode = false;
                        }
                    }
                    else
                    {
                        // Saved orders are found by document number and customer account; any
                        // match is a problem, and the message lists their document numbers joined
                        // with a comma and space, for example SO1, SO7.
                        var salesOrders = _salesOrderSDAO.GetSalesOrdersByCustomerDocumentNo(objectToValidate.AccountDocumentNo, customer.SLCustomerAccount.ToString());
                        if (salesOrders.Count > 0)
                        {
                            var listSalesOrderDocumentNos = string.Join(", ", salesOrders.Select(x => x.DocumentNo));
                            if (!IgnoreWarning(objectToValidate, "SalesOrderCustomerOrderNoExistsInSavedOrders", new []{objectToValidate.AccountDocumentNo, objectToValidate.Account, listSalesOrderDocumentNos}))
                            {
                                resultCode = false;
                            }
                        }

                        // Counts the parent batch's child orders that have the same number and
                        // account. Subtracting one treats this order as one of the matches, so a
                        // count of 3 is reported as 2 other orders.
                        var salesOrdersNumber = objectToValidate.SalesOrderBaseDTO.Children.Cast<SalesOrderDTO>().Where(x => x.AccountDocumentNo == objectToValidate.AccountDocumentNo && x.Account == objectToValidate.Account).Count();                        
                        if (salesOrdersNumber > 1)
                        {
                            if (!IgnoreWarning(objectToValidate, "SalesOrderCustomerOrderNoExistsInOtherSalesOrdersProvided", new []{objectToValidate.AccountDocumentNo, objectToValidate.Account, (salesOrdersNumber-1).ToString() }))
                            {
                                resultCode = false;
                            };
                        }
                    }
                    break;
                // The same checks as warn mode, but each problem adds its message directly, so the
                // saved-order and batch checks can both fail and report together.
                case Types.OrderProcessing.ValidateCustomerOrderNo.ValidateCustomerOrderNoError:
                    if (string.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo))
                    {
                        // In error mode a missing customer order number is a hard failure.
                        AddMessage("CustomerOrderNoRequired");
                        resultCode = false;
                    }
                    else
                    {
                        var salesOrders = _salesOrderSDAO.GetSalesOrdersByCustomerDocumentNo(objectToValidate.AccountDocumentNo, customer.SLCustomerAccount.ToString());
                        if (salesOrders.Count > 0)
                        {
                            var listSalesOrderDocumentNos = string.Join(", ", salesOrders.Select(x => x.DocumentNo));
                            AddMessage("SalesOrderCustomerOrderNoExistsInSavedOrders", new[] { objectToValidate.AccountDocumentNo, objectToValidate.Account, listSalesOrderDocumentNos }); 
                            resultCode = false;
                        }
                        var salesOrdersNumber = objectToValidate.SalesOrderBaseDTO.Children.Cast<SalesOrderDTO>().Where(x => x.AccountDocumentNo == objectToValidate.AccountDocumentNo && x.Account == objectToValidate.Account).Count();                        
                        if (salesOrdersNumber > 1)
                        {
                            AddMessage("SalesOrderCustomerOrderNoExistsInOtherSalesOrdersProvided", new[] { objectToValidate.AccountDocumentNo, objectToValidate.Account, (salesOrdersNumber - 1).ToString() });
                            resultCode = false;
                        }                       
                    }
                    break;
            }
            // A setting that matches neither case leaves resultCode true.
            return resultCode;
        }
    }
}
