/*
 * Validates an incoming sales order DTO against Sage 200 and builds the SOPOrderReturn that will
 * carry it, storing it in the DTO's SageObject only when every check passes. InternalValidate
 * first decides whether the order is new or existing, using the document number or, when that is
 * blank, an external id lookup. It then assigns the document number, customer, dates and
 * warehouse, and hands off to PopulateDeliveryAddress, which in turn calls PopulateTaxCode.
 * Subclasses supply the lookup and creation of the Sage object through the abstract members. Each
 * failure adds a language-string message formatted with the current MessageParameters and returns
 * false.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using IOrderSDAO = Prilelia.Sage200.Finance.Server.OrderProcessing.IOrderSDAO;
using SOPSetting = Sage.Accounting.PersistentSOPSetting;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Order
{
    /// <summary>
    /// Generic base for sales order validators: T must be a SalesOrderDTO, and the warning support
    /// of DTOWarningValidator is used to ask the caller whether a completed order should be
    /// replaced.
    /// </summary>
    public abstract class SalesOrderValidatorBase<T> : DTOWarningValidator<T>
        where T : SalesOrderDTO
    {
        /// <summary>
        /// Kept so InternalValidate can reach the cache manager when reading SOP settings; the base
        /// constructor also receives it.
        /// </summary>
        private readonly IValidatorServiceAggregate _validatorServiceAggregate;
        /// <summary>
        /// Source of the SOP setting that controls automatic document numbering, and of the
        /// discount/surcharge and country lookups.
        /// </summary>
        private readonly ISOPDAOBase _salesOrderSDAO;
        private readonly ICustomerDAO _customerDAO;
        private readonly ITaxCodesAndTypesSDAO _taxCodeAndTypesSDAO;
        private readonly IWarehouseSDAO _warehouseSDAO;
        /// <summary>
        /// Not null-checked. It is dereferenced only when FindByExternalId returns a result, which
        /// the base implementation never does.
        /// </summary>
        private readonly IItemByExternalId<SOPOrder> _salesOrderByExternalId;

        /// <summary>
        /// Returns the order stored under the given document number; InternalValidate treats null
        /// as "no existing order".
        /// </summary>
        protected abstract SOPOrderReturn FindExistingItem(string documentNo);
        /// <summary>
        /// Creates an empty order object; InternalValidate relies on its IsNewOrder and IsNew flags
        /// to decide which fields to set.
        /// </summary>
        protected abstract SOPOrderReturn CreateSOPObject();

        public SalesOrderValidatorBase(IValidatorServiceAggregate validatorServiceAggregate, ISOPDAOBase salesOrderSDAO, ICustomerDAO customerDAO, ITaxCodesAndTypesSDAO taxCodeAndTypesSDAO, IWarehouseSDAO warehouseDAO, ItemByExternalId<SOPOrder> salesOrderByExternalId) : base(validatorServiceAggregate)
        {
            _salesOrderSDAO = salesOrderSDAO ?? throw new ArgumentNullException(nameof(salesOrderSDAO));
            _customerDAO = customerDAO ?? throw new ArgumentNullException(nameof(customerDAO));
            _taxCodeAndTypesSDAO = taxCodeAndTypesSDAO ?? throw new ArgumentNullException(nameof(taxCodeAndTypesSDAO));
            _warehouseSDAO = warehouseDAO ?? throw new ArgumentNullException(nameof(warehouseDAO));
            _salesOrderByExternalId = salesOrderByExternalId;
            _validatorServiceAggregate = validatorServiceAggregate;
        }

        /// <summary>
        /// With this default, a DTO that has no document number is never matched to an earlier
        /// order. A subclass must override it to enable external-id deduplication.
        /// </summary>
        protected virtual ExternalIdResult<SOPOrder> FindByExternalId(T objectToValidate)
        {
            return null;
        }

        protected override bool InternalValidate(T objectToValidate)
        {
            // These six DTO values become the message arguments for every message added later,
            // unless a branch replaces them first, as the external-id and tax-code branches do.
            MessageParameters = new List<string>(new[]
            {
                objectToValidate.Account,
                objectToValidate.DocumentNo,
                objectToValidate.TaxCode,
                objectToValidate.CountryCode,
                objectToValidate.PaymentMethod,
                objectToValidate.OnHold
            });
            ExternalIdResult<SOPOrder> externalIdResult = null;
            SOPOrderReturn sopOrder = null;
            try
            {
                if (!string.IsNullOrWhiteSpace(objectToValidate.DocumentNo))
                {
                    // A supplied document number means "amend this order". Amending requires the
                    // CanAmend module permission.
                    sopOrder = FindExistingItem(objectToValidate.DocumentNo);

                    if (sopOrder != null && !ModuleAccessCheck.CanAmend())
                    {
                        throw new Sage200AccessException("You cannot amend sales orders.");
                    }

                    // With automatic numbering on, callers may not choose new numbers, so a
                    // supplied number must match an existing order. For example, "SO123" with no
                    // stored order fails with InvalidDocumentNo.
                    if (_salesOrderSDAO.GetSOPSetting(_validatorServiceAggregate.CacheManager).AutoGenOrderReturnNos && sopOrder == null)
                    {
                        AddMessage(nameof(LanguageStrings.InvalidDocumentNo));
                        return false;
                    }
                    if (sopOrder != null && !SetDocumentStatus(objectToValidate, sopOrder)) return false;

                    // A hold toggle is treated as a status-only update: the loaded order is
                    // returned at once, and none of the remaining DTO fields are applied.
                    if (objectToValidate.IsStatusChanged)
                    {
                        objectToValidate.SageObject = sopOrder;

                        return true;
                    }
                }
                else
                {
                    // Without a document number, the external id is the only way to detect a
                    // resubmitted order.
                    externalIdResult = FindByExternalId(objectToValidate);
                    if (externalIdResult?.SageObject != null)
                    {
                        // The existing number is copied back into the DTO so the caller can report
                        // it alongside the Generic message.
                        objectToValidate.DocumentNo = externalIdResult.SageObject.DocumentNo;
                        MessageParameters = new List<string>(new[]
                        {
                            $"Order already exists with the document number {objectToValidate.DocumentNo}"
                        });
                        AddMessage(nameof(LanguageStrings.Generic));
                        return false;
                    }
                }

                if (sopOrder == null)
                {
                    sopOrder = CreateSOPObject();

                    // Links the external id to the newly created order object and saves that
                    // mapping immediately, before the customer and address checks run.
                    if (externalIdResult != null)
                    {
                        externalIdResult.SageObject = sopOrder;
                        _salesOrderByExternalId.SaveExternalId(externalIdResult);
                    }
                }
                else if (sopOrder.DocumentStatus == DocumentStatusEnum.Completed)
                {
                    var yesNoOptions = new List<WarningOption>(new[]
                    {
                        new WarningOption("Yes", "Yes"),
                        new WarningOption("No", "No")
                    });

                    // A completed order cannot be changed in place. The caller is asked Yes/No:
                    // "No" stops validation, and "Yes" replaces the loaded order with a fresh one.
                    if (IgnoreWarning(objectToValidate, nameof(CustomMessages.CompletedOrder), yesNoOptions))
                    {
                        // Only the first entry in IgnoreWarnings is examined, and it is compared
                        // by option id against "No".
                        if (objectToValidate.IgnoreWarnings[0].SelectedOption.Id == yesNoOptions[1].Id)
                        {
                            return false;
                        }

                        sopOrder = CreateSOPObject();
                    }
                }

                // This also covers a completed order that was replaced above. With automatic
                // numbering off, the DTO's number is reused for the new object.
                if (sopOrder.IsNewOrder)
                {
                    if (!_salesOrderSDAO.GetSOPSetting(_validatorServiceAggregate.CacheManager).AutoGenOrderReturnNos)
                    {
                        if (!string.IsNullOrWhiteSpace(objectToValidate.DocumentNo))
                        {
                            sopOrder.DocumentNo = objectToValidate.DocumentNo;
                        }
                        else
                        {
                            AddMessage(nameof(LanguageStrings.DocumentNoRequired));
                            return false;
                        }
                    }
                    else
                    {
                        // With automatic numbering on, a placeholder number from
                        // TemporaryDocumentNumberManager is assigned here instead of a
                        // caller-supplied one.
                        sopOrder.DocumentNo = TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber();
                    }
                }

                // From here on, every failing return leaves SageObject null; it is set again only
                // once all checks succeed.
                objectToValidate.SageObject = null;

                if (string.IsNullOrWhiteSpace(objectToValidate.Account))
                {
                    AddMessage(nameof(LanguageStrings.CustomerRequired));
                    return false;
                }

                var customer = _customerDAO.GetCustomerData(objectToValidate.Account);
                if (customer == null)
                {
                    AddMessage(nameof(LanguageStrings.InvalidCustomer));
                    return false;
                }


                // An order becomes a cash order when its customer is the ledger's configured cash
                // account. References are compared with null treated as "", so two null references
                // count as equal.
                var cashCustomer = sopOrder.SOPLedger.Setting.CashOrderAccount;
                if (cashCustomer!=null)
                {
                    if ((cashCustomer.Reference ?? "") == (customer.Reference ?? ""))
                    {
                        sopOrder.CustomerType = CustomerAccountTypeEnum.Cash;
                    }
                }

                var validCustomer = true;
                try
                {
                    // Assigning the customer is where Sage reports an on-hold account, by throwing
                    // CustomerOnHoldException, which is turned into the AccountOnHold message.
                    sopOrder.Customer = customer;
                }
                catch (CustomerOnHoldException)
                {
                    AddMessage(nameof(LanguageStrings.AccountOnHold));
                    return false;
                }

                if (objectToValidate.DocumentDate.HasValue)
                {
                    // Only the date part is kept; for example, 2.15pm on a given day becomes
                    // midnight of that day.
                    sopOrder.DocumentDate = objectToValidate.DocumentDate.Value.Date;
                }

                // The DTO's creator is used only when the ledger does not take the logged-on user
                // as order taker. PopulateDeliveryAddress may still overwrite it from Name.
                if (!sopOrder.SOPLedger.Setting.UserLogonAsOrderTaker)
                {
                    sopOrder.DocumentCreatedBy = objectToValidate.DocumentCreatedBy;
                }

                if (!string.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo))
                {
                    sopOrder.CustomerDocumentNo = objectToValidate.AccountDocumentNo;
                }

                // A warehouse is chosen only for new orders, so an existing order keeps its
                // warehouse even when SupplyFrom is supplied.
                if (sopOrder.IsNew)
                {
                    if (!string.IsNullOrWhiteSpace(objectToValidate.SupplyFrom))
                    {
                        var warehouse = _warehouseSDAO.FindWarehouse(objectToValidate.SupplyFrom);
                        if (warehouse == null)
                        {
                            AddMessage(nameof(LanguageStrings.InvalidCustomerWarehouse));
                            return false;
                        }
                        sopOrder.Warehouse = warehouse;
                    }
                    else
                    {
                        SetDefaultWarehouse(objectToValidate, sopOrder);
                    }
                }

                // A false result here means PopulateDeliveryAddress, or the tax-code or country
                // checks inside it, has already added its message.
                if (!PopulateDeliveryAddress(objectToValidate, sopOrder))
                {
                    validCustomer = false;
                }

                if(!validCustomer)
                    return validCustomer;

                // The spare fields are copied last, after all other checks have passed.
                if (!PopulateSpares(objectToValidate, sopOrder))
                {
                    AddMessage(nameof(LanguageStrings.InvalidSpares));
                    return false;
                }

                objectToValidate.SageObject = sopOrder;

                return true;
            }
            catch (SageAccountingException e)
            {
                AddMessage(e.Message);
                return false;
            }
        }

        /// <summary>
        /// Besides the delivery address, this applies the invoice-address flag, discount/surcharge,
        /// priority, creator and settlement terms. Those settings are applied even when no delivery
        /// address is needed.
        /// </summary>
        private bool PopulateDeliveryAddress(SalesOrderDTO salesOrderDto, SOPOrderReturn sopOrder)
        {
            if (!string.IsNullOrEmpty(salesOrderDto.UseInvoiceAddress))
            {
                // The flag is trimmed and upper-cased, so " y " gives true; any other text, such
                // as "YES", gives false.
                sopOrder.UseInvoiceAddress = salesOrderDto.UseInvoiceAddress.Trim().ToUpper() == "Y" ? true : false;
            }

            if (!string.IsNullOrWhiteSpace(salesOrderDto.OrderDiscountSurchargeType))
            {
                sopOrder.DiscountOrSurchargeType =
                    _salesOrderSDAO.FindDiscountSurcharge(salesOrderDto.OrderDiscountSurchargeType).Value;
            }
            if (salesOrderDto.OrderDiscountSurchargeDiscount.HasValue)
            {
                sopOrder.DocumentDiscountPercentValue = salesOrderDto.OrderDiscountSurchargeDiscount.Value;
            }

            if (!string.IsNullOrWhiteSpace(salesOrderDto.OrderPriority))
            {
                sopOrder.Priority = salesOrderDto.OrderPriority;
            }

            // Name takes precedence over any creator already set. The active Sage user is used
            // only when no creator exists at all.
            if (!string.IsNullOrWhiteSpace(salesOrderDto.Name))
            {
                sopOrder.DocumentCreatedBy = salesOrderDto.Name;
            }
            else if (string.IsNullOrWhiteSpace(sopOrder.DocumentCreatedBy))
            {
                sopOrder.DocumentCreatedBy = SageVersionProvider.ActiveUserName;
            }

            if (salesOrderDto.SettlementDiscount.HasValue)
            {
                sopOrder.SettlementDiscPercent = salesOrderDto.SettlementDiscount.Value;
            }

            if (salesOrderDto.SettlementDays.HasValue)
            {
                // The day count is narrowed to short to fit the Sage property.
                sopOrder.SettlementDiscountDays = (short)salesOrderDto.SettlementDays.Value;
            }

            //A Delivery Address is not required if the Use Invoice Address flag is true, so will return here
            if (sopOrder.UseInvoiceAddress) return true;


            // PostalName is ignored when blank. The other address fields are copied whenever they
            // are non-null, so an empty string clears the stored value.
            if (!string.IsNullOrWhiteSpace(salesOrderDto.PostalName))
            {
                sopOrder.SOPDocDelAddress.PostalName = salesOrderDto.PostalName;
            }

            if (salesOrderDto.AddressLine1 != null)
            {
                sopOrder.SOPDocDelAddress.AddressLine1 = salesOrderDto.AddressLine1;
            }

            if (salesOrderDto.AddressLine2 != null)
            {
                sopOrder.SOPDocDelAddress.AddressLine2 = salesOrderDto.AddressLine2;
            }

            if (salesOrderDto.AddressLine3 != null)
            {
                sopOrder.SOPDocDelAddress.AddressLine3 = salesOrderDto.AddressLine3;
            }

            if (salesOrderDto.AddressLine4 != null)
            {
                sopOrder.SOPDocDelAddress.AddressLine4 = salesOrderDto.AddressLine4;
            }

            if (salesOrderDto.City != null)
            {
                sopOrder.SOPDocDelAddress.City = salesOrderDto.City;
            }

            if (salesOrderDto.County != null)
            {
                sopOrder.SOPDocDelAddress.County = salesOrderDto.County;
            }

            if (salesOrderDto.DeliveryPostcode != null)
            {
                sopOrder.SOPDocDelAddress.PostCode = salesOrderDto.DeliveryPostcode;
            }

            if (salesOrderDto.Country != null)
            {
                sopOrder.SOPDocDelAddress.Country = salesOrderDto.Country;
            }

            if (salesOrderDto.Telephone != null)
            {
                sopOrder.SOPDocDelAddress.TelephoneNo = salesOrderDto.Telephone;
            }

            if (salesOrderDto.Fax != null)
            {
                sopOrder.SOPDocDelAddress.FaxNo = salesOrderDto.Fax;
            }

            if (salesOrderDto.Email != null)
            {
                sopOrder.SOPDocDelAddress.EmailAddress = salesOrderDto.Email;
            }

            if (salesOrderDto.TaxNumber != null)
            {
                sopOrder.SOPDocDelAddress.TaxNo = salesOrderDto.TaxNumber;
            }

            if (salesOrderDto.Contact != null)
            {
                sopOrder.SOPDocDelAddress.Contact = salesOrderDto.Contact;
            }

            // The tax code is checked before the country code, so a bad tax code is reported and
            // the country is never looked up.
            if (!PopulateTaxCode(sopOrder, salesOrderDto)) return false;
            if (!string.IsNullOrWhiteSpace(salesOrderDto.CountryCode))
            {
                // The code is trimmed before lookup; an unknown code produces InValidCountryCode.
                var countryCode = _salesOrderSDAO.FindCountryByCode(salesOrderDto.CountryCode.Trim());
                if (countryCode == null)
                {
                    AddMessage(nameof(LanguageStrings.InValidCountryCode));
                    return false;
                }

                sopOrder.SOPDocDelAddress.CountryCode = countryCode;
            }

            return true;
        }

        /// <summary>
        /// Having neither the short numeric code nor the tax code name counts as success with no
        /// change. Otherwise GetTaxCode resolves the code from the whole DTO.
        /// </summary>
        protected bool PopulateTaxCode(SOPOrderReturn sopOrder, SalesOrderDTO copyFrom)
        {
            if (!copyFrom.TaxCodeShort.HasValue && string.IsNullOrWhiteSpace(copyFrom.TaxCode))
            {
                return true;
            }
            try
            {
                var taxCode = _taxCodeAndTypesSDAO.GetTaxCode(copyFrom);

                if (taxCode == null)
                {
                    // The error message shows the short code when one was given, and the name
                    // otherwise.
                    if (copyFrom.TaxCodeShort.HasValue)
                    {
                        MessageParameters = new List<string>(new[]
                        {
                            copyFrom.TaxCodeShort.ToString()
                        });
                    }
                    else
                    {
                        MessageParameters = new List<string>(new[]
                        {
                            copyFrom.TaxCode
                        });
                    }
                    AddMessage(nameof(LanguageStrings.InvalidTaxCode));
                    return false;
                }
                sopOrder.SOPDocDelAddress.TaxCode = taxCode;
                sopOrder.SOPDocDelAddress.TaxCode.Name = taxCode.Name;
                // On success, both DTO fields are rewritten from the resolved code, so a request
                // that supplied only the number leaves with the matching name too.
                copyFrom.TaxCode = taxCode.Name;
                copyFrom.TaxCodeShort = taxCode.Code;
                return true;
            }
            catch (TaxCodeMismatchException)
            {
                // TaxCodeMismatchException means the supplied number and name refer to different
                // codes; both values are passed into the message.
                MessageParameters = new List<string>(new[]
                {
                    copyFrom.TaxCodeShort.ToString(),
                    copyFrom.TaxCode
                });
                AddMessage(nameof(LanguageStrings.MissMatchTaxNameAndCode));
            }

            return false;
        }

        /// <summary>
        /// Only toggles between InProgress and OnHold: "Y" on an in-progress order holds it, and
        /// "N" on a held order releases it. Orders in any other status, and blank OnHold values,
        /// are left unchanged.
        /// </summary>
        private bool SetDocumentStatus(SalesOrderDTO objectToValidate, SOPOrderReturn sopOrder)
        {
            if (!string.IsNullOrWhiteSpace(objectToValidate.OnHold))
            {
                if (!ValidateYesNo(objectToValidate.OnHold))
                {
                    AddMessage(nameof(LanguageStrings.InvalidOnHoldValue));
                    return false;
                }

                if (objectToValidate.OnHold.ToUpper() == "Y" && sopOrder.DocumentStatus == DocumentStatusEnum.InProgress)
                {
                    sopOrder.DocumentStatus = DocumentStatusEnum.OnHold;
                    // This flag makes InternalValidate return early with just the status change
                    // applied.
                    objectToValidate.IsStatusChanged = true;
                }
                else if (objectToValidate.OnHold.ToUpper() == "N" && sopOrder.DocumentStatus == DocumentStatusEnum.OnHold)
                {
                    sopOrder.DocumentStatus = DocumentStatusEnum.InProgress;
                    objectToValidate.IsStatusChanged = true;
                }
            }

            // This is set on every call, whether or not the status changed, so IsOrderOnHold
            // always mirrors the order's final status.
            objectToValidate.IsOrderOnHold = sopOrder.DocumentStatus == DocumentStatusEnum.OnHold;

            return true;
        }

        private bool ValidateYesNo(string value)
        {
            // The check ignores case, so "y" and "n" pass but "Yes" and "No" do not.
            return (value.ToUpper() == "Y" || value.ToUpper() == "N");
        }

        /// <summary>
        /// Copies each spare date, text, bit and number only when the DTO supplies it, so omitted
        /// values keep their current contents. It returns true in every case.
        /// </summary>
        private bool PopulateSpares(OrderDTO objectToValidate, SOPOrderReturn orderReturn)
        {
            if (objectToValidate.SpareDate1.HasValue)
            {
                orderReturn.SpareDate1 = objectToValidate.SpareDate1.Value;
            }

            if (objectToValidate.SpareDate2.HasValue)
            {
                orderReturn.SpareDate2 = objectToValidate.SpareDate2.Value;
            }

            if (objectToValidate.SpareDate3.HasValue)
            {
                orderReturn.SpareDate3 = objectToValidate.SpareDate3.Value;
            }

            if (objectToValidate.SpareText1 != null)
            {
                orderReturn.SpareText1 = objectToValidate.SpareText1;
            }

            if (objectToValidate.SpareText2 != null)
            {
                orderReturn.SpareText2 = objectToValidate.SpareText2;
            }

            if (objectToValidate.SpareText3 != null)
            {
                orderReturn.SpareText3 = objectToValidate.SpareText3;
            }

            if (objectToValidate.SpareBit1.HasValue)
            {
                orderReturn.SpareBit1 = objectToValidate.SpareBit1.Value;
            }

            if (objectToValidate.SpareBit2.HasValue)
            {
                orderReturn.SpareBit2 = objectToValidate.SpareBit2.Value;
            }

            if (objectToValidate.SpareBit3.HasValue)
            {
                orderReturn.SpareBit3 = objectToValidate.SpareBit3.Value;
            }

            if (objectToValidate.SpareNumber1.HasValue)
            {
                orderReturn.SpareNumber1 = objectToValidate.SpareNumber1.Value;
            }

            if (objectToValidate.SpareNumber2.HasValue)
            {
                orderReturn.SpareNumber2 = objectToValidate.SpareNumber2.Value;
            }

            if (objectToValidate.SpareNumber3.HasValue)
            {
                orderReturn.SpareNumber3 = objectToValidate.SpareNumber3.Value;
            }

            return true;
        }

        /// <summary>
        /// Prefers the user's full-order-entry warehouse and writes its name back into SupplyFrom.
        /// Without one, a new, empty Warehouse object is assigned. A null order is ignored.
        /// </summary>
        protected void SetDefaultWarehouse(SalesOrderDTO objectToValidate, SOPOrderReturn sopOrderReturn)
        {
            if (sopOrderReturn != null)
            {
                if (sopOrderReturn.SOPUserPermission.FullOrderEntryWarehouse != null)
                {
                    sopOrderReturn.Warehouse = sopOrderReturn.SOPUserPermission.FullOrderEntryWarehouse;
                    objectToValidate.SupplyFrom = sopOrderReturn.Warehouse.Name;
                }
                else
                {
                    sopOrderReturn.Warehouse = new Sage.Accounting.Stock.Warehouse();
                }
            }
        }
    }
}
