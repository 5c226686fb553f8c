/*
 * Resolves a purchase order DTO to a Sage POP order object, either by finding an existing one or
 * by creating a new one, then copies and checks the DTO's values onto it. InternalValidate drives
 * the work: it looks the order up by document number or through the external-id hook, applies
 * hold/release and warning rules, assigns a document number, then checks the supplier and
 * warehouse and fills dates, spares and the delivery address. Failures are reported through
 * AddMessage and a false return. On success the populated order is stored in the DTO's SageObject
 * for the caller to use. Virtual hooks let derived validators change lookup, creation and
 * overwrite rules.
 */
using System;
using System.Collections.Generic;
using Sage.Accounting.Common;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.POP;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Order
{
    public class PurchaseOrderValidatorBase<TPurchaseOrderDTOBase> : DTOWarningValidator<TPurchaseOrderDTOBase>, IPurchaseOrderValidatorBase
        where TPurchaseOrderDTOBase : PurchaseOrderDTOBase
    {
        private readonly IValidatorServiceAggregate _validatorServiceAggregate;
        private readonly IPurchaseOrderSDAO _purchaseOrderSDAO;
        private readonly ISupplierDAO _supplierDAO;
        private readonly IWarehouseSDAO _warehouseSDAO;
        protected readonly IItemByExternalId<POPOrderReturn> PurchaseOrderByExternalId;
        /// <summary>
        /// Only the three data-access dependencies are null-checked; the external-id helper may be
        /// null, and InternalValidate tests it before use.
        /// </summary>
        public PurchaseOrderValidatorBase(
            IValidatorServiceAggregate validatorServiceAggregate,
            IPurchaseOrderSDAO purchaseOrderSDAO,
            ISupplierDAO supplierDAO,
            IWarehouseSDAO warehouseSDAO,
            PurchaseOrderByExternalId purchaseOrderByExternalId
            )
            : base(validatorServiceAggregate)
        {
            _purchaseOrderSDAO = purchaseOrderSDAO ?? throw new ArgumentNullException("purchaseOrderSDAO");
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException("supplierDAO");
            _warehouseSDAO = warehouseSDAO ?? throw new ArgumentNullException("warehouseSDAO");
            PurchaseOrderByExternalId = purchaseOrderByExternalId;
            _validatorServiceAggregate = validatorServiceAggregate;
        }

        /// <summary>
        /// Hook for locating an existing order by document number; returns null when none is found,
        /// which InternalValidate treats as a new order.
        /// </summary>
        protected virtual POPOrderReturn FindExistingItem(string documentNo)
        {
            return _purchaseOrderSDAO.FindPOPOrder(documentNo);
        }

        /// <summary>
        /// Creation requires add rights and throws Sage200AccessException rather than reporting a
        /// message; overrides can return another POPOrderReturn type.
        /// </summary>
        protected virtual POPOrderReturn CreatePOPObject(PurchaseOrderDTOBase dto)
        {
            if (!ModuleAccessCheck.CanAdd())
                throw new Sage200AccessException("Cannot create the Purchase order. ");
            return new POPOrder();
        }

        /// <summary>
        /// Besides the delivery address, this also copies the document discount, settlement terms
        /// and creator name; it is called only when multiple stock locations are off. Only values
        /// the DTO supplies are written, so omitted fields keep the order's current values.
        /// </summary>
        private bool PopulateDeliveryAddress(PurchaseOrderDTOBase po, POPOrderReturn popOrder)
        {
            if (po.OrderDiscountSurchargeDiscount.HasValue)
                popOrder.DocumentDiscountPercentValue = po.OrderDiscountSurchargeDiscount.Value;
            // Creator falls back in order: DTO value, then the order's existing value, then the
            // active Sage user, so amending never blanks it.
            if (!string.IsNullOrWhiteSpace(po.DocumentCreatedBy))
                popOrder.DocumentCreatedBy = po.DocumentCreatedBy;
            else if (string.IsNullOrWhiteSpace(popOrder.DocumentCreatedBy))
                popOrder.DocumentCreatedBy = SageVersionProvider.ActiveUserName;

            if (po.SettlementDiscount.HasValue)
                popOrder.SettlementDiscPercent = po.SettlementDiscount.Value;
            if (po.SettlementDays.HasValue)
                popOrder.SettlementDiscountDays = (short)po.SettlementDays.Value;
            // Postal name skips empty or whitespace text, but the lines below only skip null, so
            // an empty string there clears the stored address value.
            if (!string.IsNullOrWhiteSpace(po.PostalName))
                popOrder.POPDocDelAddress.PostalName = po.PostalName;
            if (po.AddressLine1 != null)
                popOrder.POPDocDelAddress.AddressLine1 = po.AddressLine1;
            if (po.AddressLine2 != null)
                popOrder.POPDocDelAddress.AddressLine2 = po.AddressLine2;
            if (po.AddressLine3 != null)
                popOrder.POPDocDelAddress.AddressLine3 = po.AddressLine3;
            if (po.AddressLine4 != null)
                popOrder.POPDocDelAddress.AddressLine4 = po.AddressLine4;
            if (po.City != null)
                popOrder.POPDocDelAddress.City = po.City;
            if (po.County != null)
                popOrder.POPDocDelAddress.County = po.County;
            if (po.DeliveryPostcode != null)
                popOrder.POPDocDelAddress.PostCode = po.DeliveryPostcode;
            if (po.Country != null)
                popOrder.POPDocDelAddress.Country = po.Country;
            if (po.Telephone != null)
                popOrder.POPDocDelAddress.TelephoneNo = po.Telephone;
            if (po.Fax != null)
                popOrder.POPDocDelAddress.FaxNo = po.Fax;
            if (po.Email != null)
                popOrder.POPDocDelAddress.EmailAddress = po.Email;
            if (po.TaxNumber != null)
                popOrder.POPDocDelAddress.TaxNo = po.TaxNumber;
            if (po.Contact != null)
                popOrder.POPDocDelAddress.Contact = po.Contact;
            // The code is trimmed before lookup; an unknown code stops here with false, although
            // the fields above have already been written to the order.
            if (!string.IsNullOrWhiteSpace(po.CountryCode))
            {
                var country = _purchaseOrderSDAO.FindCountryByCode(po.CountryCode.Trim());
                if (country == null)
                {
                    AddMessage("InvalidCountryCode", po.CountryCode, x => x.CountryCode);
                    return false;
                }
                popOrder.POPDocDelAddress.CountryCode = country;
            }
            return true;
        }

        /// <summary>
        /// OnHold accepts "Y" or "N" in any case and only switches Live to OnHold or OnHold to
        /// Live; other statuses are left alone. Example: "y" on a Live order sets OnHold and
        /// IsStatusChanged; "Y" on an OnHold order changes nothing.
        /// </summary>
        private bool SetDocumentStatus(PurchaseOrderDTOBase objectToValidate, POPOrderReturn sopOrder)
        {
            if (!string.IsNullOrWhiteSpace(objectToValidate.OnHold))
            {
                if (!ValidateYesNo(objectToValidate.OnHold))
                {
                    AddMessage("InvalidOnHoldValue", objectToValidate.OnHold, x => x.OnHold);
                    return false;
                }
                if (objectToValidate.OnHold.ToUpper() == "Y" &&
                    sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusLive)
                {
                    sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusOnHold;
                    objectToValidate.IsStatusChanged = true;
                }
                else if (objectToValidate.OnHold.ToUpper() == "N" && sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold)
                {
                    sopOrder.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusLive;
                    objectToValidate.IsStatusChanged = true;
                }
            }

            // Set even when OnHold is blank, so IsOrderOnHold always reflects the order's final
            // status.
            objectToValidate.IsOrderOnHold = sopOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusOnHold;
            return true;
        }

        private bool ValidateYesNo(string value)
        {
            return value.ToUpper() == "Y" || value.ToUpper() == "N";
        }

        /// <summary>
        /// Copies only supplied spare values onto the order and leaves the others untouched; it
        /// returns true in every case.
        /// </summary>
        private bool PopulateSpares(OrderDTO objectToValidate, POPOrderReturn orderReturn)
        {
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
        /// Base hook finds nothing, so the external-id path in InternalValidate only takes effect
        /// when a derived class overrides this.
        /// </summary>
        protected virtual ExternalIdResult<POPOrderReturn> FindByExternalId(BusinessDTO dto)
        {
            return null;
        }

        /// <summary>
        /// Consulted only when an external id already maps to an order; returning false rejects the
        /// update with CannotAmendPurchaseOrder.
        /// </summary>
        protected virtual bool OverwriteAllowed(PurchaseOrderDTOBase dto)
        {
            return true;
        }

        protected override bool InternalValidate(TPurchaseOrderDTOBase objectToValidate)
        {
            POPOrderReturn popOrder = null;
            try
            {
                if (!string.IsNullOrWhiteSpace(objectToValidate.DocumentNo))
                {
                    popOrder = FindExistingItem(objectToValidate.DocumentNo);

                    if (_purchaseOrderSDAO.GetPOPSetting(_validatorServiceAggregate.CacheManager).AutoGenOrderReturnNos)
                    {
                        if (popOrder == null)
                        {
                            AddMessage("InvalidDocumentNo", objectToValidate.DocumentNo, x => x.DocumentNo);
                            return false;
                        }
                    }
                    if (popOrder != null)
                    {
                        objectToValidate.IsNew = false;
                        if (!SetDocumentStatus(objectToValidate,popOrder))
                            return false;
                    }

                    // A status change that leaves the order on hold ends validation early: the
                    // found order is handed back without the supplier, date and address checks
                    // below.
                    if (objectToValidate.IsStatusChanged && objectToValidate.IsOrderOnHold.GetValueOrDefault() )
                    {
                            objectToValidate.SageObject = popOrder;
                            return true;
                        
                    }
                }
                ExternalIdResult<POPOrderReturn> purchaseOrderResult = null;
                if (popOrder == null)
                {
                    // Runs only when no order was found by number; a result carrying a Sage object
                    // means the external id is already linked to an order.
                    purchaseOrderResult = FindByExternalId(objectToValidate);
                    objectToValidate.IsNew = false;
                    if (purchaseOrderResult != null && purchaseOrderResult.SageObject != null)
                    {
                        if (!OverwriteAllowed(objectToValidate))
                        {
                            AddMessage("CannotAmendPurchaseOrder", new string[] { purchaseOrderResult.ExternalId, purchaseOrderResult.SageObject.DocumentNo});

                            return false;
                        }

                        popOrder = purchaseOrderResult.SageObject;
                    }
                    // This add-rights check runs even when the external id led to an existing
                    // order.
                    if (!ModuleAccessCheck.CanAdd())
                        throw new Sage200AccessException("You cannot create new purchase orders..");
                    if (popOrder == null)
                    {
                        popOrder = CreatePOPObject(objectToValidate);
                        // The external id had no linked order, so the new object is attached to it
                        // and the mapping is saved with ValidationRequired set.
                        if (purchaseOrderResult != null)
                        {
                            purchaseOrderResult.SageObject = popOrder;
                            if(PurchaseOrderByExternalId!=null)
                            {
                                PurchaseOrderByExternalId.ValidationRequired = true;
                                PurchaseOrderByExternalId.SaveExternalId(purchaseOrderResult);
                            }
                            
                        }
                    }
                }
                else
                {
                    // An unauthorised, incomplete order needs the AuthorisationWarning to be
                    // accepted; otherwise the DTO is marked ignored rather than failed.
                    if (popOrder.DocumentType == POPDocumentTypeEnum.EnumPOPDocumentTypeOrder)
                    {
                        if (popOrder.AuthorisationStatus != POPAuthorisationStatusEnum.EnumPOPAuthorisationStatusAuthorised &&
                            popOrder.DocumentStatus != DocumentStatusEnum.EnumDocumentStatusComplete &&
                            !IgnoreWarning(objectToValidate, "AuthorisationWarning", new string[] { objectToValidate.DocumentNo }))
                        {
                            objectToValidate.IsIgnored = true;
                            return false;
                        }
                    }

                    if (!ModuleAccessCheck.CanAmend())
                        throw new Sage200AccessException("You cannot amend purchase order..");
                    // A completed order cannot be changed in place: once the warning is accepted,
                    // a fresh order object replaces it and goes through the numbering step below.
                    if (popOrder.DocumentStatus == DocumentStatusEnum.EnumDocumentStatusComplete)
                    {
                        if (!IgnoreWarning(objectToValidate, "CompletedOrder", new string[] { objectToValidate.DocumentNo }))
                        {
                            objectToValidate.IsIgnored = true;
                            return false;
                        }
                        // Passing IgnoreWarning is not enough on its own; a first ignore-warning
                        // answer of "No" still ends validation.
                        if (objectToValidate.IgnoreWarnings.Count > 0 && objectToValidate.IgnoreWarnings[0].SelectedOption.Id == "No")
                            return false;
                        popOrder = null;
                        popOrder = CreatePOPObject(objectToValidate);
                    }
                }

                // Without auto-numbering the DTO must supply the number; with it, a temporary
                // number from TemporaryDocumentNumberManager fills the slot instead.
                if (popOrder.IsNewOrder)
                {
                    if (!_purchaseOrderSDAO.GetPOPSetting(_validatorServiceAggregate.CacheManager).AutoGenOrderReturnNos)
                    {
                        if (!string.IsNullOrWhiteSpace(objectToValidate.DocumentNo))
                            popOrder.DocumentNo = objectToValidate.DocumentNo;
                        else
                        {
                            AddMessage("DocumentNoRequired", x => x.DocumentNo);
                            return false;
                        }
                    }
                    else
                        popOrder.DocumentNo = TemporaryDocumentNumberManager.GetNextTemporaryDocumentNumber();
                }

                // Cleared so that any failure below leaves the DTO without a half-populated order;
                // it is set again only on success.
                objectToValidate.SageObject = null;

                if (string.IsNullOrWhiteSpace(objectToValidate.Account))
                {
                    AddMessage("SupplierRequired", x => x.Account);
                    return false;
                }
                Supplier supplierAccount = _supplierDAO.GetSupplier(objectToValidate.Account);
                if (supplierAccount == null)
                {
                    AddMessage("InvalidSupplier", objectToValidate.Account, x => x.Account);
                    return false;
                }

                // On Sage versions above 19, a value of 1 in the supplier's SYSAccountStatusDbKey
                // field is rejected with HiddenAccount.
                if (SageVersionProvider.SageVersion > 19 && Convert.ToInt32(supplierAccount.SupplierAccount.Fields["SYSAccountStatusDbKey"].Value) == 1)
                {
                    AddMessage("HiddenAccount", objectToValidate.Account, x => x.Account);
                    return false;
                }
                bool isValid = true;
                // Assigning the supplier can throw Ex20356Exception, which this code reports as
                // AccountOnHold instead of letting the general catch handle it.
                try
                {
                    popOrder.Supplier = supplierAccount;
                }
                catch (Sage.Accounting.Exceptions.Ex20356Exception)
                {
                    AddMessage("AccountOnHold", objectToValidate.Account, x => x.Account);
                    return false;
                }
                // The DTO exchange rate is used only for suppliers trading in a non-base currency;
                // base-currency orders keep their own rate.
                if (!popOrder.Supplier.SupplierAccount.Currency.ThisIsBaseCurrency && objectToValidate.ExchangeRate.HasValue)
                    popOrder.ExchangeRate = objectToValidate.ExchangeRate.Value;

                // When the ledger uses the logged-on user as order taker, the DTO originator is
                // ignored.
                if (!popOrder.POPLedger.Setting.UserLogonAsOrderTaker)
                    popOrder.DocumentOriginatorName = objectToValidate.OrderOriginator;

                // Only the date part is kept, so a time of day in the DTO never reaches the order.
                if (objectToValidate.DocumentDate.HasValue)
                    popOrder.DocumentDate = objectToValidate.DocumentDate.Value.Date;
                // Registered before the requested delivery date is set so that past dates, or
                // dates earlier than the order date, are accepted as warnings instead of raising
                // exceptions.
                Sage.Accounting.Application.AllowableWarnings.Add(popOrder, typeof(Sage.Accounting.Exceptions.DeliveryDateIsEarlierThanOrderDateException));
                Sage.Accounting.Application.AllowableWarnings.Add(popOrder, typeof(Sage.Accounting.Exceptions.DeliveryDateIsInThePastException));
                if (objectToValidate.RequestDeliveryDate.HasValue)
                    popOrder.RequestedDeliveryDate = objectToValidate.RequestDeliveryDate.Value.Date;
                if (!string.IsNullOrWhiteSpace(objectToValidate.AccountDocumentNo))
                    popOrder.SupplierDocumentNo = objectToValidate.AccountDocumentNo;
                if (!string.IsNullOrWhiteSpace(objectToValidate.SupplyFrom))
                {
                    // The warehouse is only changed when SupplyFrom is given; an unknown name
                    // fails validation.
                    var warehouse = _warehouseSDAO.FindWarehouse(objectToValidate.SupplyFrom);
                    if (warehouse == null)
                    {
                        AddMessage("InvalidSupplierWarehouse", objectToValidate.SupplyFrom, x => x.SupplyFrom);
                        return false;
                    }
                    popOrder.Warehouse = warehouse;
                }

                if (!isValid)
                    return isValid;

                if (!PopulateSpares(objectToValidate, popOrder))
                {
                    AddMessage("InvalidSpares");
                    return false;
                }
                // Because of the short-circuit, with multiple stock locations enabled the delivery
                // address, discount, settlement and creator fields are not copied at all.
                if (!new StockSetting().UseMultipleLocations && !PopulateDeliveryAddress(objectToValidate, popOrder))
                    return false;
                objectToValidate.SageObject = popOrder;
                return true;
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException ex)
            {
                AddMessage(ex.Message);
                return false;
            }
        }
    }
}
