/*
 * Fills a blank supply-from warehouse on a sales order with the configured default when the order
 * asks for it. Validation fails with a Generic message if the key comes back blank or the lookup
 * throws. The DTO is changed in place, so anything that reads SupplyFrom afterwards sees the
 * filled value.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public class DefaultWarehouseValidator : DTOValidatorBase<SalesOrderDTOBase>
    {
        private readonly IDefaultWarehouseProvider _defaultWarehouseProvider;

        public DefaultWarehouseValidator(IDefaultWarehouseProvider defaultWarehouseProvider)
        {
            _defaultWarehouseProvider = defaultWarehouseProvider ?? throw new ArgumentNullException("defaultWarehouseProvider");
        }

        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {
            var isValid = true;
            // Only runs when the base DTO asks for the default and SupplyFrom is null, empty or
            // whitespace; a warehouse that is already given is kept and the result stays valid.
            if (objectToValidate.SalesOrderBaseDTO.UseDefaultWarehouse && string.IsNullOrWhiteSpace(objectToValidate.SupplyFrom))
            {
                try
                {
                    objectToValidate.SupplyFrom = _defaultWarehouseProvider.GetDefaultWarehouse();
                    // The lookup result is written to SupplyFrom before this check, so when the
                    // key is blank the order keeps that blank value and the validation fails.
                    if (string.IsNullOrWhiteSpace(objectToValidate.SupplyFrom))
                    {
                        MessageParameters = new List<string>
                        {
                            "Default warehouse system key is not configured"
                        };
                        AddMessage("Generic", (Expression<Func<SalesOrderDTOBase, object>>)null);
                        isValid = false;
                    }
                }
                catch (Exception)
                {
                    // Any exception from the lookup is caught here and reported as a failed
                    // validation with a Generic message instead of reaching the caller.
                    MessageParameters = new List<string>
                    {
                        "Whether the prilelia system key table is not created or the default warehouse system key is not configured."
                    };
                    AddMessage("Generic", (Expression<Func<SalesOrderDTOBase, object>>)null);
                    isValid = false;
                }
            }
            return isValid;
        }
    }
}
