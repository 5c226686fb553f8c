/*
 * Validates a batch of supplier price lists one supplier at a time. When DeleteStockItems is set,
 * all of that supplier's stock item links are deleted first. Then the required-field group checks
 * the supplier, and the price-list group checks each stock item row. A delete or required-field
 * failure ends the whole batch at once, while row failures are collected so every row of the
 * supplier is still checked.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    public class SupplierPriceListValidatorGroup : S200DTOValidatorGroup
    {
        private readonly PriceListValidatorGroup _priceListValidatorGroup;
        private readonly RequiredValidatorGroup _requiredValidatorGroup;
        private readonly DeleteValidatorGroup _deleteValidatorGroup;

        public SupplierPriceListValidatorGroup(PriceListValidatorGroup priceListValidatorGroup,
            RequiredValidatorGroup requiredValidatorGroup, DeleteValidatorGroup deleteValidatorGroup)
        {
            if (priceListValidatorGroup == null) throw new ArgumentNullException("priceListValidatorGroup");
            if (requiredValidatorGroup == null) throw new ArgumentNullException("requiredValidatorGroup");
            if (deleteValidatorGroup == null) throw new ArgumentNullException("deleteValidatorGroup");
            _priceListValidatorGroup = priceListValidatorGroup;
            _requiredValidatorGroup = requiredValidatorGroup;
            _deleteValidatorGroup = deleteValidatorGroup;
        }

        public bool DeleteStockItems { get; set; }

        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            var isValid = true;
            // The DTO must be a SupplierPriceListBaseDTO, and the cast throws for any other type.
            foreach (SupplierPriceListDTO supplierPriceListDTO in ((SupplierPriceListBaseDTO)objectToValidate).SuppliersPriceList)
            {
                SetProgress($"Validating price list for an account {supplierPriceListDTO.AccountReference}");

                var deleteValid = true;
                if (this.DeleteStockItems)
                {
                    if (!_deleteValidatorGroup.Validate(new ItemToDelete () {Supplier = supplierPriceListDTO.AccountReference, DeleteAllCodes = DeleteStockItems })) 
                    {
                        isValid = false;
                        deleteValid = false;
                    }
                }

                // isValid is already false here, so this returns false and later suppliers are not
                // processed.
                if (!deleteValid)
                {
                    return isValid;
                }
                
                if (!_requiredValidatorGroup.Validate(supplierPriceListDTO)) return false;

                // A failing row does not stop the loop, so messages are gathered for every row of
                // this supplier.
                foreach (StockItemSupplierDTO stockItemSupplierDTO in supplierPriceListDTO.StockItemSupplierList)
                {
                    if (!_priceListValidatorGroup.Validate(stockItemSupplierDTO))
                    {
                        isValid = false;
                        
                    }

                }
            }
            return isValid;
        }

        protected override List<IDTOValidator> Validators
        {
            // Validation runs only through the three injected groups in InternalValidate, so
            // reading this list throws.
            get { throw new NotSupportedException(); }
        }
    }
}
