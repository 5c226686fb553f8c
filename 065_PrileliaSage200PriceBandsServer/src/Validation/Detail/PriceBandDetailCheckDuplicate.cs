/*
 * Flags a price band detail line whose stock item code was already seen earlier in the same run.
 * The seen codes live in a list that lasts across calls until Reset clears it. The first line with
 * a code passes and is recorded, and later lines with that code fail with a duplicate message.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.PriceBands.Server.Validation.Detail
{
    public class PriceBandDetailCheckDuplicate : DTOWarningValidator<PriceBandsDetailDTO>
    {
        /// <summary>
        /// Created on the first call after construction or Reset. Codes compare case-sensitively,
        /// so "ABC" and "abc" both pass.
        /// </summary>
        private List<string> _stockItemsFound;
        public PriceBandDetailCheckDuplicate(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        public override void Reset()
        {
            base.Reset();
            _stockItemsFound = null;
        }

        protected override bool InternalValidate(PriceBandsDetailDTO pbDetailDTO)
        {
            if (_stockItemsFound == null)
            {
                _stockItemsFound = new List<string>();
            }

            if (_stockItemsFound.Contains(pbDetailDTO.StockItemCode))
            {
                // The parent band's name goes into the message along with the repeated code.
                var pbDTO = (PriceBandsDTO)pbDetailDTO.PriceBandsDTO;
                this.AddMessage("PriceBandStockItemPriceValidator.DuplicateStockItem", new[] { pbDTO.Name, pbDetailDTO.StockItemCode });
                return false;
            }
            _stockItemsFound.Add(pbDetailDTO.StockItemCode);

            return true;
        }
    }
}
