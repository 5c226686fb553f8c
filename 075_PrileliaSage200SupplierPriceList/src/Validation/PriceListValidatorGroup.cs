using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    /// <summary>
    /// Checks one price list line and copies its values onto the Sage line: the stock code must be
    /// known, then the quantities are checked, then the values applied.
    /// </summary>
    public class PriceListValidatorGroup : S200DTOValidatorGroup
    {
        private readonly List<IDTOValidator> _validators;

        public PriceListValidatorGroup(PriceListStockCodeValidator stockCodeValidator, UsualOrderQuantityValidator usualOrderQuantityValidator,
            StockItemValidator stockItemValidator)
        {
            _validators = new List<IDTOValidator>
            {
                stockCodeValidator ?? throw new ArgumentNullException(nameof(stockCodeValidator)),
                usualOrderQuantityValidator ?? throw new ArgumentNullException(nameof(usualOrderQuantityValidator)),
                stockItemValidator ?? throw new ArgumentNullException(nameof(stockItemValidator))
            };
        }

        protected override List<IDTOValidator> Validators => _validators;
    }
}
