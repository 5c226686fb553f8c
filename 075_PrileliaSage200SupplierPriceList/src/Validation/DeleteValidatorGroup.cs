/*
 * Wraps StockItemSupplierDeleteValidator as the group's single validator, so validating an
 * ItemToDelete through this group runs the delete check and any deletion it performs. Delete in
 * SupplierPriceListServerAPI calls the group inside a transaction and commits only on success.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    /// <summary>
    /// Deletes the price list lines an ItemToDelete names.
    /// </summary>
    public class DeleteValidatorGroup : S200DTOValidatorGroup
    {
        private readonly StockItemSupplierDeleteValidator _stockItemSupplierDeleteValidator;

        public DeleteValidatorGroup(StockItemSupplierDeleteValidator stockItemSupplierDeleteValidator)
        {
            _stockItemSupplierDeleteValidator = stockItemSupplierDeleteValidator ?? throw new ArgumentNullException(nameof(stockItemSupplierDeleteValidator));
        }

        protected override List<IDTOValidator> Validators => new List<IDTOValidator> { _stockItemSupplierDeleteValidator };
    }
}
