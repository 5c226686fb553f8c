/*
 * Copies statement and document layouts, consolidated billing, pricing and head-office settings
 * from a CustomerDTO onto its Sage customer, resolving each name against Sage data through
 * ICustomerDAO or Sage factories. InternalValidate runs four populate steps in a fixed order and
 * runs each one even when an earlier step failed, so every bad name is reported in one pass. A
 * step can still write valid fields onto the customer while returning false for another field.
 * Null or blank DTO fields generally leave the customer unchanged, except that a blank discount
 * group, order value discount or DUNS-style empty value clears the stored key.
 */
using System;
using System.Linq;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.TradeLedger;
using Sage.Accounting.SystemManager;
using Sage.ObjectStore;
using Sage.Accounting.Common;
using Sage.Accounting.Common.Enums;
using Sage.Accounting;
using Sage.Common.Data;

namespace Prilelia.Sage200.Customers.Server.Validation
{
    public class DocumentsValidator : DTOValidatorBase<CustomerDTO>
    {
        private readonly ICustomerDAO _customerDAO;

        public DocumentsValidator(ICustomerDAO customerDAO)
        {
            // A missing DAO throws ArgumentNullException at construction, because every lookup
            // below goes through it.
            _customerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
        }

        protected override bool InternalValidate(CustomerDTO objectToValidate)
        {
            bool valid = true;

            var customer = (Sage.Accounting.SalesLedger.Customer)objectToValidate.SageObject;
            // Each result is folded into valid without short-circuiting, so later steps still run
            // and still change the customer.
            if (!PopulateStationery(customer, objectToValidate))
            {
                valid = false;
            }
            if (!PopulateConsolidatingBilling(customer, objectToValidate))
            {
                valid = false;
            }
            if (!PopulatePricing(customer, objectToValidate))
            {
                valid = false;
            }
            if (!PopulateHeadOffice(customer, objectToValidate))
            {
                valid = false;
            }

            return valid;
        }

        private bool PopulateStationery(Sage.Accounting.SalesLedger.Customer customer, CustomerDTO copyFrom)
        {
            bool valid = true;
            if (!string.IsNullOrWhiteSpace(copyFrom.StatementProduction))
            {
                var layout = _customerDAO.FindStatementLayout(copyFrom.StatementProduction);
                if (layout == null)
                {
                    AddMessage("DocumentValidator.InvalidStatementProduction", copyFrom.StatementProduction);
                    valid = false;
                }
                else
                {
                    // The layout found is converted to int and compared with the current enum
                    // value; the setting is written only when the two differ.
                    if (Convert.ToInt32(layout) != (int)customer.CustomerStatementSettings.StatementLayoutType)
                    {
                        customer.CustomerStatementSettings.StatementLayoutType = (StatementLayoutTypeEnum)Convert.ToInt32(layout);
                    }
                }
            }
            if (!string.IsNullOrWhiteSpace(copyFrom.SalesInvoiceLayout))
            {
                if (!SetLayout(customer, DocumentTypeEnum.Invoice, copyFrom.SalesInvoiceLayout))
                {
                    AddMessage("DocumentsValidator.InvalidSalesInvoiceLayout", copyFrom.SalesInvoiceLayout);
                    valid = false;
                }
            }
            if (!string.IsNullOrWhiteSpace(copyFrom.SalesCreditNoteLayout))
            {
                if (!SetLayout(customer, DocumentTypeEnum.CreditNote, copyFrom.SalesCreditNoteLayout))
                {
                    AddMessage("DocumentsValidator.InvalidSalesCreditNoteLayout", copyFrom.SalesCreditNoteLayout);
                    valid = false;
                }
            }
            return valid;
        }

        /// <summary>
        /// Fetches every layout version for the document type and takes the first one whose name
        /// matches exactly, case-sensitively, writing its id onto the invoice or credit note
        /// document terms. It returns false when no name matches. For any other document type, a
        /// match returns true without writing anything.
        /// </summary>
        private bool SetLayout(Sage.Accounting.SalesLedger.Customer customer, DocumentTypeEnum enumValue, string value)
        {
            var layouts = (SYSDocumentLayoutVersions)SYSDocumentLayoutVersionsFactory.Factory.Fetch(enumValue);
            foreach (SYSDocumentLayoutVersion layout in layouts)
            {
                // The ?? "" makes a null layout name equal a null or empty value, and == compares
                // ordinally, so "Invoice" does not match "invoice".
                if ((layout.Name ?? "") == (value ?? ""))
                {
                    if (enumValue == DocumentTypeEnum.Invoice)
                    {
                        ((TraderDocumentType)customer.CustomerDocumentTerms.InvoiceDocument).SYSDocumentLayoutVersionID = layout.SYSDocumentLayoutVersionID;
                    }
                    else if (enumValue == DocumentTypeEnum.CreditNote)
                    {
                        ((TraderDocumentType)customer.CustomerDocumentTerms.CreditNoteDocument).SYSDocumentLayoutVersionID = layout.SYSDocumentLayoutVersionID;
                    }
                    return true;
                }
            }
            return false;
        }

        private bool PopulateConsolidatingBilling(Sage.Accounting.SalesLedger.Customer customer, CustomerDTO copyFrom)
        {
            // This never fails: the flag is copied only when supplied, and the method always
            // returns true.
            if (copyFrom.UseConsolidatingBilling.HasValue)
            {
                customer.CustomerDocumentTerms.UseConsolidatedBilling = copyFrom.UseConsolidatingBilling.Value;
            }
            return true;
        }

        private bool PopulatePricing(Sage.Accounting.SalesLedger.Customer customer, CustomerDTO copyFrom)
        {
            var valid = true;
            // Discount percentages are copied as given, with no range check in this method.
            if (copyFrom.InvoiceDiscount.HasValue)
            {
                customer.InvoiceDiscountPercent = copyFrom.InvoiceDiscount.Value;
            }
            if (copyFrom.LineDiscount.HasValue)
            {
                customer.LineDiscountPercent = copyFrom.LineDiscount.Value;
            }
            if (!string.IsNullOrWhiteSpace(copyFrom.PriceBand))
            {
                // The name is trimmed both for the lookup and in the message, so " BAND1 " is
                // looked up as "BAND1".
                var priceBand = _customerDAO.FindPriceBand(copyFrom.PriceBand.Trim());
                if (priceBand == null)
                {
                    AddMessage("DocumentValidator.InvalidPriceBand", copyFrom.PriceBand.Trim());
                    valid = false;
                }
                else
                {
                    customer.CustomerAccount.PriceBandID = priceBand.PriceBand;
                }
            }
            // Uses three states: null leaves the group unchanged, blank clears it, and any other
            // value is looked up after trimming. The error message shows the untrimmed text.
            if (copyFrom.DiscountGroup != null)
            {
                if (string.IsNullOrWhiteSpace(copyFrom.DiscountGroup))
                {
                    customer.CustomerAccount.CustomerDiscountGroupDbKey = null;
                }
                else
                {
                    var discountgroup = _customerDAO.FindDiscountGroup(copyFrom.DiscountGroup.Trim());
                    if (discountgroup == null)
                    {
                        AddMessage("DocumentValidator.InvalidDiscountGroup", copyFrom.DiscountGroup);
                        valid = false;
                    }
                    else
                    {
                        customer.CustomerAccount.CustomerDiscountGroupDbKey = discountgroup.CustomerDiscountGroup;
                    }
                }
            }
            if (copyFrom.OrderValueDiscount != null)
            {
                if (string.IsNullOrWhiteSpace(copyFrom.OrderValueDiscount))
                {
                    customer.CustomerAccount.OrderValueDiscountDbKey = null;
                }
                else
                {
                    // Unlike the discount group and price band, this value is passed to the lookup
                    // without trimming.
                    var orderValueDiscount = _customerDAO.FindOrderValueDiscount(copyFrom.OrderValueDiscount);
                    if (orderValueDiscount == null)
                    {
                        AddMessage("DocumentValidator.InvalidOrderValueDiscount", copyFrom.OrderValueDiscount);
                        valid = false;
                    }
                    else
                    {
                        customer.CustomerAccount.OrderValueDiscountDbKey = orderValueDiscount.OrderValueDiscount;
                    }
                }
            }
            return valid;
        }

        private bool PopulateHeadOffice(Sage.Accounting.SalesLedger.Customer customer, CustomerDTO copyFrom)
        {
            bool valid = true;
            if (!string.IsNullOrWhiteSpace(copyFrom.HeadOfficeStatus))
            {
                // Only trailing spaces are trimmed. The result converts to an int that is compared
                // with the customer's current OfficeType, and nothing changes when they are equal.
                var status = _customerDAO.FindHeadOfficeLayout(copyFrom.HeadOfficeStatus.TrimEnd());
                if (status == null)
                {
                    AddMessage("DocumentValidator.InvalidHeadOffice", copyFrom.HeadOfficeStatus);
                    valid = false;
                }
                else if (Convert.ToInt32(status) != (int)customer.OfficeType)
                {
                    // A rejected change returns false at once, so the associated head office and
                    // statement settings below are skipped for this customer.
                    if (customer.IsHeadOfficeWithBranches)
                    {
                        // Only allowed to change head office to independent or with ACs
                        if ((Convert.ToInt32(status) != (int)EnumHeadOfficeStatus.IndependentHead) && (Convert.ToInt32(status) != (int)EnumHeadOfficeStatus.HeadOfficeWithSameACsAsBranches))
                        {
                            MessageParameters = new[] { copyFrom.AccountReference }.ToList();
                            this.AddMessage("CannotChangeHeadOfficeStatus");
                            return false;
                        }
                    }

                    customer.OfficeType = (EnumHeadOfficeStatus)Convert.ToInt32(status);
                }
            }
            if (!string.IsNullOrWhiteSpace(copyFrom.AssociatedHeadOffice))
            {
                // This test reads OfficeType after any change made above, so a single DTO can
                // switch a customer to IndependentBranch and name its head office together.
                if (customer.OfficeType != EnumHeadOfficeStatus.IndependentBranch)
                {
                    // The message parameter is the DTO's head office status, which may be null or
                    // blank when only the associated head office was supplied.
                    MessageParameters = new[] { copyFrom.HeadOfficeStatus }.ToList();
                    this.AddMessage("InvalidUseOfAssociatedHeadOffice");
                    valid = false;
                }
                else if (!string.Equals(customer.CustomerStatementSettings.HeadOfficeTrader?.Reference, copyFrom.AssociatedHeadOffice))
                {
                    var headOffices = Sage.Accounting.SalesLedger.CustomersFactory.Factory.FetchHeadOffices();
                    bool found = false;
                    foreach (Sage.Accounting.SalesLedger.Customer headOffice in headOffices)
                    {
                        if (string.Equals(copyFrom.AssociatedHeadOffice, headOffice.Reference, StringComparison.InvariantCultureIgnoreCase))
                        {
                            customer.CustomerStatementSettings.HeadOfficeTrader = headOffice;
                            found = true;
                            break;
                        }
                    }
                    if (!found)
                    {
                        // Uses the Generic resource and builds its text here, because no dedicated
                        // key exists for an unknown head office.
                        MessageParameters = new[] { "Invalid associated head office " + copyFrom.AssociatedHeadOffice }.ToList();
                        this.AddMessage("Generic");
                        valid = false;
                    }
                }
            }

            if (copyFrom.ProductedStatmentForCustomers.HasValue)
            {
                if (customer.CustomerStatementSettings.ProduceStatementsForCustomer != copyFrom.ProductedStatmentForCustomers.Value)
                {
                    // For any office type other than IndependentBranch, the requested value is
                    // silently ignored, with no message and no effect on valid.
                    if (customer.OfficeType == EnumHeadOfficeStatus.IndependentBranch)
                    {
                        customer.CustomerStatementSettings.ProduceStatementsForCustomer = copyFrom.ProductedStatmentForCustomers.Value;
                    }
                }
            }
            return valid;
        }
    }
}
