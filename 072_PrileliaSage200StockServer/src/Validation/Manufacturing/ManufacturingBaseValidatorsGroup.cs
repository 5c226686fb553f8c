/*
 * Base for manufacturing validator groups that runs the group's validation only when the stock
 * system values provider reports BOM or manufacturing as enabled.
 */
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Stock.Server.Validation.Manufacturing
{
    public abstract class ManufacturingBaseValidatorsGroup: S200DTOValidatorGroup
    {
        private IStockSystemValuesProvider _stockSystemValuesProvider;

        protected ManufacturingBaseValidatorsGroup(IStockSystemValuesProvider stockSystemValuesProvider)
        {
            _stockSystemValuesProvider = stockSystemValuesProvider;
        }

        protected override bool InternalValidate(BusinessDTO objectToValidate)
        {
            // When neither is enabled, every DTO passes at once and none of the group's validators
            // run.
            if (!_stockSystemValuesProvider.IsBOMOrManufacturingEnabled())
            {
                return true;
            }

            return base.InternalValidate(objectToValidate);
        }
    }
}
