using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    /// <summary>
    /// Finds the supplier of a price list and the Sage lines its stock items are saved to.
    /// </summary>
    public class RequiredValidatorGroup : S200DTOValidatorGroup
    {
        private readonly PriceListSupplierValidator _priceListSupplierValidator;

        public RequiredValidatorGroup(PriceListSupplierValidator priceListSupplierValidator)
        {
            _priceListSupplierValidator = priceListSupplierValidator ?? throw new ArgumentNullException(nameof(priceListSupplierValidator));
        }

        protected override List<IDTOValidator> Validators => new List<IDTOValidator> { _priceListSupplierValidator };
    }
}
