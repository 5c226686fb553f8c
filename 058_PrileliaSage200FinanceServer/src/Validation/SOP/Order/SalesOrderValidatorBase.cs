/*
 * Validates a sales order DTO against Sage 200 and builds or finds the SOPOrderReturn it
 * describes. InternalValidate looks for an existing order by document number, then by external id,
 * and otherwise creates one through the abstract CreateSOPObject. It then sets numbering, checks
 * the document number is consistent, resolves the customer, and copies header, warehouse, delivery
 * address, tax and spare fields onto the order. Each failure adds a keyed message and returns
 * false. SageObject is cleared before the customer checks and set only on success. Subclasses
 * supply FindExistingItem and CreateSOPObject and may override FindByExternalId, OverwriteAllowed
 * and CanAmend.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public abstract class SalesOrderValidatorBase<T> : FinanceValidatorBase<T>, ISalesOrderValidatorBase
        where T : SalesOrderDTOBase
    {
        /// <summary>
        /// Kept only so InternalValidate can pass its CacheManager to GetSOPSetting; it is also
        /// handed to the base constructor.
        /// </summary>
        readonly IValidatorServiceAggregate _validatorServiceAggregate;

        protected readonly ISOPDAOBase SalesOrderSDAO;
        protected readonly ICustomerDAO CustomerDAO;
        protected readonly IWarehouseSDAO WarehouseSDAO;
        /// <summary>
        /// When true, and an external id service is present, an existing SOPOrder whose number or
        /// external id does not match the DTO is rejected with InconsistentDocumentNumber.
        /// </summary>
        protected readonly bool _validateConsistentOrderNo;
        /// <summary>
        /// Not null-checked by the constructor; every use below tests it for null first, so passing
        /// null simply disables external id saving and the consistency check.
        /// </summary>
        protected readonly IItemByExternalId<SOPOrder> _salesOrderByExternalId;
        /// <summary>
        /// The three DAOs are required and throw ArgumentNullException when null; the external id
        /// service and the aggregate are stored without a check.
        /// </summary>
        protected SalesOrderValidatorBase(IValidatorServiceAggregate validatorServiceAggregate,
            ISOPDAOBase salesOrderSDAO,
            ICustomerDAO customerDAO, IWarehouseSDAO warehouseSDAO, ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId, bool validateConsistentOrderNo)
            : base(validatorServiceAggregate, taxAndTypeCodesSDAO)
        {
            SalesOrderSDAO = salesOrderSDAO ?? throw new ArgumentNullException(nameof(salesOrderSDAO));
            CustomerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
            WarehouseSDAO = warehouseSDAO ?? throw new ArgumentNullException(nameof(warehouseSDAO));
            _validateConsistentOrderNo = validateConsistentOrderNo;
            _salesOrderByExternalId = salesOrderByExternalId;
            _validatorServiceAggregate = validatorServiceAggregate;
        }

        /// <summary>
        /// Returning null here means the external id branch in InternalValidate does nothing unless
        /// a subclass overrides this method.
        /// </summary>
        protected virtual ExternalIdResult<SOPOrder> FindByExternalId(T objectToValidate)
        {
            return null;
        }

        /// <summary>
        /// Consulted only when an order matched by external id is found; returning false rejects
        /// the request with CannotAmendSalesOrder instead of amending that order.
        /// </summary>
        protected virtual bool OverwriteAllowed(SalesOrderDTOBase dto)
        {
            return true;
        }

        /// <summary>
        /// Returns true only after every step passes, leaving the prepared order in SageObject. Any
        /// failure records a message and returns false.
        /// </summary>
        protected override bool InternalValidate(T objectToValidate)
        {
            ExternalIdResult<SOPOrder> sopWithExternalId = null;
            SOPOrderReturn order = null;

            try
            {
                // A blank DocumentNo skips the number lookup, so the order can still come from the
                // external id or be newly created.
                if (!string.IsNullOrWhiteSpace(objectToValidate.DocumentNo))
                {
                    order = FindExistingItem(objectToValidate);
                    if (order != null && !ModuleAccessCheck.CanAmend())
                    {
                        throw new Sage200AccessException("Cannot amend Sales Order...");
                    }

                    // With automatic numbering on, a supplied number must name an existing
                    // document. For example, "SO999" with no match fails here, because new
                    // documents get their numbers from Sage.
                    if (SalesOrderSDAO.GetSOPSetting(_validatorServiceAggregate.CacheManager).AutoGenOrderReturnNos && order == null)
                    {
                        AddMessage("InvalidDocumentNo", objectToValidate.DocumentNo, x => x.DocumentNo);
                        return false;
                    }

                    // Hold status is applied only to orders that already exist; new orders keep
                    // their default status.
                    if (order != null && !SetDocumentStatus(objectToValidate, order))
                        return false;
                }

                if (order == null)
                {
                    // No document no exists or creating new so find order by external order if passed
                    sopWithExternalId = FindByExternalId(objectToValidate);
                    // A non-null result whose SageObject is null counts as "external id known but
                    // no order". That case falls through to creation below, and the new order is
                    // then linked to the id.
                    if (sopWithExternalId != null && sopWithExternalId.SageObject != null)
                    {
                        if (!OverwriteAllowed(objectToValidate))
                        {
                            AddMessage("CannotAmendSalesOrder", new string[] { sopWithExternalId.ExternalId, sopWithExternalId.SageObject.DocumentNo }, x => x.DocumentNo);
                            return false;
                        }

                        // An order matched by external id is amended, so it needs amend access too.
                        if (!ModuleAccessCheck.CanAmend())
                        {
                            throw new Sage200AccessException("Cannot amend Sales Order...");
                        }

                        // From here on the matched order is treated as an existing order and goes
                        // through CanAmend below.
                        order = sopWithExternalId.SageObject;
                    }
                }

                if (order == null)
                {
                    order = CreateSOPObject(objectToValidate);
                    if (sopWithExternalId != null)
                    {
                        // The cast requires CreateSOPObject to return an SOPOrder on this path;
                        // any other SOPOrderReturn raises InvalidCastException, which the
                        // SageAccountingException handler does not catch.
                        sopWithExternalId.SageObject = (SOPOrder)order;
                        if (_salesOrderByExternalId != null)
                        {
                            // The flag is set before SaveExternalId so that the saved link is
                            // validated along with the new order.
                            _salesOrderByExternalId.ValidationRequired = true;
                            _salesOrderByExternalId.SaveExternalId(sopWithExternalId);
                        }
                    }
                }
                else
                {
                    // By default a Completed order cannot be amended. If IgnoreWarning for
                    // CompletedOrder returns true, a fresh order is created in its place;
                    // otherwise the completed order carries on through the remaining steps.
                    if (!CanAmend(order, objectToValidate))
                    {
                        if (IgnoreWarning(objectToValidate, "CompletedOrder", new string[] { objectToValidate.DocumentNo },
                            x => x.DocumentNo))  // Create new instead
                            order = CreateSOPObject(objectToValidate);
                    }
                }

                if (order.IsNewOrder)
                {
                    // Numbering applies only to new orders; an existing order keeps its number.
                    var setting = SalesOrderSDAO.GetSOPSetting(_validatorServiceAggregate.CacheManager);
                    if (order.DocumentType == SOPDocumentTypeEnum.ORDER ||
                        order.DocumentType == SOPDocumentTypeEnum.CREDIT_RETURN ||
                        order.DocumentType == SOPDocumentTypeEnum.BLANKET)
                    {
                        // Orders, credit returns and blanket orders take the DTO number when
                        // automatic numbering is off, and fail with DocumentNoRequired if none is
                        // given. When it is on, they get a temporary number. Every other document
                        // type always gets a temporary number.
                        if (!setting.AutoGenOrderReturnNos)
                        {
                            if (!string.IsNullOrWhiteSpace(objectToValidate.DocumentNo))
                            {
                                order.DocumentNo = objectToValidate.DocumentNo;
                            }
                            else
                            {
                                AddMessage("DocumentNoRequired", x => x.DocumentNo);
                                return false;
                            }
                        }
                        else
                            order.DocumentNo = Sage.Accounting.Common.TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber();
                    }
                    else  // Auto generate doc number if type quote or pick
                        order.DocumentNo = Sage.Accounting.Common.TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber();
                }

                // Prevent amending an existing order if the document no has changed 
                if ((order.GetType() == typeof(SOPOrder))
                    && order != null && !string.IsNullOrWhiteSpace(objectToValidate.DocumentNo)
                    && _validateConsistentOrderNo && _salesOrderByExternalId != null)
                {
                    // If doc   no is empty and external order no is not empty it will not validate
                    // if doc no is not empty and externalorderno is empty it will not validate
                    if ((order.DocumentNo ?? "") != (objectToValidate.DocumentNo.TrimEnd() ?? "") ||
                        !_salesOrderByExternalId.ValidExternalId((SOPOrder)order, objectToValidate))
                    {
                        // Fails when the stored number differs from the DTO number with trailing
                        // spaces removed, or when ValidExternalId rejects the pair. For example,
                        // stored "SO123" against DTO "SO123  " passes, but against "SO124" it
                        // fails.
                        AddMessage("InconsistentDocumentNumber", new string[] { objectToValidate.DocumentNo, _salesOrderByExternalId.GetExternalId((SOPOrder)order, objectToValidate) }, x => x.DocumentNo);
                        return false;
                    }
                }

                // Cleared here so that any later return false leaves no order attached to the DTO;
                // only the final success path sets it again.
                objectToValidate.SageObject = null;

                // look up the customer on basis of account number passed in
                if (string.IsNullOrWhiteSpace(objectToValidate.Account))
                {
                    AddMessage("CustomerRequired", objectToValidate.DocumentNo, x => x.Account);
                    return false;
                }

                // The account reference is passed as given; a null result means no such customer.
                var customer = CustomerDAO.GetCustomerData(objectToValidate.Account);
                if (customer == null)
                {
                    AddMessage("InvalidCustomer", objectToValidate.Account, x => x.Account);
                    return false;
                }

                // Checked only when SageVersionProvider.SageVersion exceeds 19. A
                // SYSAccountStatusDbKey value of 1 rejects the account with HiddenAccount.
                if (SageVersionProvider.SageVersion > 19 && Conversions.ToInteger(customer.CustomerAccount.Fields["SYSAccountStatusDbKey"].Value) == 1)
                {
                    AddMessage("HiddenAccount", objectToValidate.Account, x => x.Account);
                    return false;
                }

                // The customer is marked as a cash customer when its reference equals the ledger's
                // configured cash order account. The type is set before the customer is assigned.
                Customer cashAccount = order.SOPLedger.Setting.CashOrderAccount;
                if (cashAccount != null && cashAccount.Reference == customer.Reference)
                    order.CustomerType = CustomerAccountTypeEnum.CASH;

                bool ok = true;
                try
                {
                    // Assigning the customer can throw CustomerOnHoldException, which becomes an
                    // AccountOnHold message rather than the Generic one.
                    order.Customer = customer;
                }
                catch (CustomerOnHoldException)
                {
                    AddMessage("AccountOnHold", objectToValidate.Account, x => x.Account);
                    return false;
                }

                // Reads order.Customer, so it must follow the assignment above. A supplied rate is
                // applied only to foreign-currency customers and is ignored for base-currency
                // ones.
                if (!order.Customer.CustomerAccount.Currency.ThisIsBaseCurrency &&
                    objectToValidate.ExchangeRate.HasValue)
                {
                    order.ExchangeRate = objectToValidate.ExchangeRate.Value;
                }

                // Date drops the time part, so 10:30 on a given day becomes midnight of that day.
                if (objectToValidate.DocumentDate.HasValue)
                    order.DocumentDate = objectToValidate.DocumentDate.Value.Date;

                // When the logged-on user is the order taker, this DTO value is skipped.
                // PopulateDeliveryAddress may still overwrite the creator from Name or the active
                // user.
                if (!order.SOPLedger.Setting.UserLogonAsOrderTaker)
                {
                    order.DocumentCreatedBy = objectToValidate.DocumentCreatedBy;
                }

                if (!String.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo))
                    order.CustomerDocumentNo = objectToValidate.AccountDocumentNo;

                //Populae warehouse from dto object
                if (order.IsNew)
                {
                    // A warehouse is chosen only for new orders; existing orders keep theirs. An
                    // unknown SupplyFrom name fails with InvalidCustomerWarehouse.
                    if (!String.IsNullOrWhiteSpace(objectToValidate.SupplyFrom))
                    {
                        var warehouse =
                            WarehouseSDAO.FindWarehouse(objectToValidate.SupplyFrom);

                        if ((warehouse == null))
                        {
                            AddMessage("InvalidCustomerWarehouse", objectToValidate.SupplyFrom, x => x.SupplyFrom);
                            return false;
                        }

                        order.Warehouse = warehouse;
                    }
                    else //populate warehouse as per sage setting.
                        SetDefaultWarehouse(objectToValidate, order);
                }

                // PopulateDeliveryAddress adds its own messages, so a false result here needs no
                // further message.
                if (!PopulateDeliveryAddress(objectToValidate, order))
                    ok = false;

                if (!ok) return false;

                // PopulateSpares copies the spare fields and returns true after doing so.
                if (!PopulateSpares(objectToValidate, order))
                {
                    AddMessage("InvalidSpares", (Expression<Func<T, object>>)null);
                    return false;
                }

                // The single point where the validated order is published to the caller.
                objectToValidate.SageObject = order;

                return true;
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException ex)
            {
                // Any SageAccountingException raised inside the try is reported by its message
                // under Generic, and validation returns false.
                AddMessage("Generic", ex.Message, (Expression<Func<T, object>>)null);
                return false;
            }
        }

        /// <summary>
        /// Only a Completed status blocks amendment here; subclasses can add further rules.
        /// </summary>
        protected virtual bool CanAmend(SOPOrderReturn order, SalesOrderDTOBase dto)
        {
            if (order.DocumentStatus == DocumentStatusEnum.Completed)
                return false;

            return true;
        }

        /// <summary>
        /// Called only when the DTO has a non-blank DocumentNo; null means no existing document
        /// matched.
        /// </summary>
        protected abstract SOPOrderReturn FindExistingItem(SalesOrderDTOBase orderDTO);

        /// <summary>
        /// The returned object must expose SOPLedger, SOPDocDelAddress and SOPUserPermission, which
        /// the later steps read without null checks.
        /// </summary>
        protected abstract SOPOrderReturn CreateSOPObject(T dto);
        /// <summary>
        /// Despite its name, this also sets discount, priority, creator and settlement terms. Those
        /// header fields are copied before the early return, so they apply even when the invoice
        /// address is used.
        /// </summary>
        private bool PopulateDeliveryAddress(SalesOrderDTOBase salesOrderDto, SOPOrderReturn sopOrder)
        {
            if (!String.IsNullOrEmpty(salesOrderDto.UseInvoiceAddress))
            {
                // Trimmed and upper-cased before the test, so " y " gives true, while "N", "yes"
                // or any other text gives false. An empty value leaves the order's current
                // setting.
                sopOrder.UseInvoiceAddress = salesOrderDto.UseInvoiceAddress.Trim().ToUpper() == "Y";
            }

            // The lookup result is converted with Conversions.ToInteger and then cast to the price
            // book enum.
            if (!String.IsNullOrWhiteSpace(salesOrderDto.OrderDiscountSurchargeType))
                sopOrder.DiscountOrSurchargeType =
                    (Sage.Accounting.PriceBook.DiscountOrSurchargeTypeEnum)Conversions.ToInteger(SalesOrderSDAO.FindDiscountSurcharge(salesOrderDto.OrderDiscountSurchargeType));

            if (salesOrderDto.OrderDiscountSurchargeDiscount.HasValue)
                sopOrder.DocumentDiscountPercentValue = salesOrderDto.OrderDiscountSurchargeDiscount.Value;

            if (!String.IsNullOrWhiteSpace(salesOrderDto.OrderPriority))
            {
                sopOrder.Priority = salesOrderDto.OrderPriority;
            }

            //Sales person if not provided then populate with active user
            if (!String.IsNullOrWhiteSpace(salesOrderDto.Name))
                sopOrder.DocumentCreatedBy = salesOrderDto.Name;
            else if (String.IsNullOrWhiteSpace(sopOrder.DocumentCreatedBy))
                sopOrder.DocumentCreatedBy = SageVersionProvider.ActiveUserName;

            if (salesOrderDto.SettlementDiscount.HasValue)
                sopOrder.SettlementDiscPercent = salesOrderDto.SettlementDiscount.Value;

            // SettlementDays is narrowed to short by a plain cast.
            if (salesOrderDto.SettlementDays.HasValue)
                sopOrder.SettlementDiscountDays = (short)salesOrderDto.SettlementDays.Value;

            // When the invoice address is used, the delivery address, tax code and country code
            // steps below are all skipped.
            if (sopOrder.UseInvoiceAddress)
                return true;

            if (!String.IsNullOrWhiteSpace(salesOrderDto.PostalName))
                sopOrder.SOPDocDelAddress.PostalName = salesOrderDto.PostalName;
            // These lines test only for null, so an empty string clears the line on the order.
            // PostalName, by contrast, is copied only when it has non-whitespace text.
            if (salesOrderDto.AddressLine1 != null)
                sopOrder.SOPDocDelAddress.AddressLine1 = salesOrderDto.AddressLine1;
            if (salesOrderDto.AddressLine2 != null)
                sopOrder.SOPDocDelAddress.AddressLine2 = salesOrderDto.AddressLine2;
            if (salesOrderDto.AddressLine3 != null)
                sopOrder.SOPDocDelAddress.AddressLine3 = salesOrderDto.AddressLine3;
            if (salesOrderDto.AddressLine4 != null)
                sopOrder.SOPDocDelAddress.AddressLine4 = salesOrderDto.AddressLine4;

            // City, county, country and the country code text are copied only when segmented
            // addresses are allowed or the address came from the customer's delivery addresses.
            // If segmented addresses are not allowed and any of them is supplied, validation fails.
            // Otherwise postcode and the contact fields are copied regardless.
            if (ValidateSegmentAddressUsage(salesOrderDto, sopOrder))
            {
                if (salesOrderDto.City != null)
                    sopOrder.SOPDocDelAddress.City = salesOrderDto.City;
                if (salesOrderDto.County != null)
                    sopOrder.SOPDocDelAddress.County = salesOrderDto.County;
                if (salesOrderDto.Country != null)
                    sopOrder.SOPDocDelAddress.Country = salesOrderDto.Country;
                // This writes the code text onto the order's current CountryCode object. The
                // lookup further down then replaces that object when the code is non-blank.
                if (salesOrderDto.CountryCode != null)
                    sopOrder.SOPDocDelAddress.CountryCode.Code = salesOrderDto.CountryCode;
            }
            else
                return false;

            if (salesOrderDto.DeliveryPostcode != null)
                sopOrder.SOPDocDelAddress.PostCode = salesOrderDto.DeliveryPostcode;
            if (salesOrderDto.Telephone != null)
                sopOrder.SOPDocDelAddress.TelephoneNo = salesOrderDto.Telephone;
            if (salesOrderDto.Fax != null)
                sopOrder.SOPDocDelAddress.FaxNo = salesOrderDto.Fax;
            if (salesOrderDto.Email != null)
                sopOrder.SOPDocDelAddress.EmailAddress = salesOrderDto.Email;
            if (salesOrderDto.TaxNumber != null)
                sopOrder.SOPDocDelAddress.TaxNo = salesOrderDto.TaxNumber;
            if (salesOrderDto.Contact != null)
                sopOrder.SOPDocDelAddress.Contact = salesOrderDto.Contact;

            // A tax code problem stops the address step before the country code is checked.
            if (!PopulateTaxCode(sopOrder, salesOrderDto))
                return false;

            if (!String.IsNullOrWhiteSpace(salesOrderDto.CountryCode))
            {
                // The code is trimmed before lookup, so " GB " is searched as "GB". An unknown
                // code fails after the address fields have already been written.
                var countryCode = SalesOrderSDAO.FindCountryByCode(salesOrderDto.CountryCode.Trim());
                if (countryCode == null)
                {
                    AddMessage("InvalidCountryCode", salesOrderDto.CountryCode, x => x.CountryCode);
                    return false;
                }
                sopOrder.SOPDocDelAddress.CountryCode = countryCode;
            }

            return true;
        }


        protected bool ValidateSegmentAddressUsage(SalesOrderDTOBase salesOrderDto, SOPOrderReturn sopOrder)
        {
            // Addresses taken from the customer's own delivery addresses bypass the system setting
            // entirely.
            if (salesOrderDto.IsDeliveryAddressPopulatedFromCustomerDeliveryAddresses)
                return true;

            // The system setting is fetched on every call. Only City, County and Country are
            // checked, so CountryCode alone never triggers SegmentAddressNotAllowed.
            if (!Sage.Accounting.SystemManager.SystemSettingFactory.Factory.Fetch().UseSegmentedAddress)
            {
                if (!string.IsNullOrWhiteSpace(salesOrderDto.City) || !string.IsNullOrWhiteSpace(salesOrderDto.County) || !string.IsNullOrWhiteSpace(salesOrderDto.Country))
                {
                    AddMessage("SegmentAddressNotAllowed", (Expression<Func<T, object>>)null);
                    return false;
                }
            }
            return true;
        }

        protected bool PopulateTaxCode(SOPOrderReturn sopOrder, SalesOrderDTOBase copyFrom)
        {
            // When neither the short code nor the name is given, the order's tax code is left
            // unchanged and the method succeeds.
            if (!copyFrom.TaxCodeShort.HasValue && string.IsNullOrWhiteSpace(copyFrom.TaxCode))
                return true;

            try
            {
                // A null from ValidateTaxCode returns false with no message added here.
                var tax = ValidateTaxCode(copyFrom);
                if (tax == null)
                    return false;

                sopOrder.SOPDocDelAddress.TaxCode = tax;
                sopOrder.SOPDocDelAddress.TaxCode.Name = tax.Name;
                // The resolved name and code are written back to the DTO, so a request that gave
                // only the short code leaves with both filled in.
                copyFrom.TaxCode = tax.Name;
                copyFrom.TaxCodeShort = tax.Code;
                return true;
            }
            catch (TaxCodeMismatchException)
            {
                // The parameters are set before AddMessage is called. A missing short code becomes
                // an empty string through Nullable ToString.
                MessageParameters = (new[] { copyFrom.TaxCodeShort.ToString(), copyFrom.TaxCode }).ToList();
                AddMessage("MissMatchTaxNameAndCode", (Expression<Func<T, object>>)null);
            }
            return false;
        }

        /// <summary>
        /// Always returns true unless OnHold holds text other than Y or N.
        /// </summary>
        private bool SetDocumentStatus(SalesOrderDTOBase objectToValidate, SOPOrderReturn sopOrder)
        {
            if (!String.IsNullOrWhiteSpace(objectToValidate.OnHold))
            {
                // ToUpper makes "y" and "n" valid, but nothing is trimmed, so " Y" fails with
                // InvalidOnHoldValue.
                if (!ValidateYesNo(objectToValidate.OnHold))
                {
                    AddMessage("InvalidOnHoldValue", objectToValidate.OnHold, x => x.OnHold);
                    return false;
                }
                else
                {
                    // if the user says it is on hold and the document isnt already then set it here
                    if (objectToValidate.OnHold.ToUpper() == "Y" && sopOrder.DocumentStatus == DocumentStatusEnum.Live)
                    {
                        // Only the Live to Held and Held to Live moves are made. Any other status,
                        // such as Completed, is left as it is whatever OnHold says.
                        sopOrder.DocumentStatus = DocumentStatusEnum.Held;
                        objectToValidate.IsStatusChanged = true;
                    }
                    // if the user says it isnt on hold then make it so
                    else if (objectToValidate.OnHold.ToUpper() == "N" && sopOrder.DocumentStatus == DocumentStatusEnum.Held)
                    {
                        sopOrder.DocumentStatus = DocumentStatusEnum.Live;
                        objectToValidate.IsStatusChanged = true;
                    }
                }
            }
            // Included in the DTO on the validation result so dont need a persistent object for this
            objectToValidate.IsOrderOnHold = sopOrder.DocumentStatus == DocumentStatusEnum.Held;
            // Recomputed on every call, so it reflects the final status even when OnHold was
            // blank.
            return true;
        }

        private bool ValidateYesNo(String value)
        {
            // The caller has already rejected null and whitespace, so ToUpper is never called on
            // null here.
            return value.ToUpper() == "Y" || value.ToUpper() == "N";
        }

        // the spares are just non significant fields on the document and customised text
        private bool PopulateSpares(OrderDTO objectToValidate, SOPOrderReturn orderReturn)
        {
            // Each spare field is copied only when the DTO supplies it, so absent values leave the
            // order's existing spares untouched.
            if (objectToValidate.SpareDate1.HasValue)
                orderReturn.SpareDate1 = objectToValidate.SpareDate1.Value;
            if (objectToValidate.SpareDate2.HasValue)
                orderReturn.SpareDate2 = objectToValidate.SpareDate2.Value;
            if (objectToValidate.SpareDate3.HasValue)
                orderReturn.SpareDate3 = objectToValidate.SpareDate3.Value;
            if (objectToValidate.SpareText1 != null)
                orderReturn.SpareText1 = objectToValidate.SpareText1;
            if (objectToValidate.SpareText2 != null)
                orderReturn.SpareText2 = objectToValidate.SpareText2;
            if (objectToValidate.SpareText3 != null)
                orderReturn.SpareText3 = objectToValidate.SpareText3;
            if (objectToValidate.SpareBit1.HasValue)
                orderReturn.SpareBit1 = objectToValidate.SpareBit1.Value;
            if (objectToValidate.SpareBit2.HasValue)
                orderReturn.SpareBit2 = objectToValidate.SpareBit2.Value;
            if (objectToValidate.SpareBit3.HasValue)
                orderReturn.SpareBit3 = objectToValidate.SpareBit3.Value;
            if (objectToValidate.SpareNumber1.HasValue)
                orderReturn.SpareNumber1 = objectToValidate.SpareNumber1.Value;
            if (objectToValidate.SpareNumber2.HasValue)
                orderReturn.SpareNumber2 = objectToValidate.SpareNumber2.Value;
            if (objectToValidate.SpareNumber3.HasValue)
                orderReturn.SpareNumber3 = objectToValidate.SpareNumber3.Value;
            return true;
        }

        /// <summary>
        /// Called only for new orders with no SupplyFrom given; a null order is ignored.
        /// </summary>
        protected void SetDefaultWarehouse(SalesOrderDTOBase objectToValidate, SOPOrderReturn sopOrderReturn)
        {
            if (sopOrderReturn == null)
                return;

            if (sopOrderReturn.SOPUserPermission.FullOrderEntryWarehouse != null)
            {
                // The chosen warehouse's name is written back to SupplyFrom, so the DTO reports
                // where the order is supplied from.
                sopOrderReturn.Warehouse = sopOrderReturn.SOPUserPermission.FullOrderEntryWarehouse;
                objectToValidate.SupplyFrom = sopOrderReturn.Warehouse.Name;
            }
            else
            {
                // Documents can only have a warehouse allocated - no default warehouses
                sopOrderReturn.Warehouse = new Sage.Accounting.Stock.Warehouse();
            }
        }
    }
}
