/*
 * Extends the shared order options with one integer option for how many requested dates can be
 * entered, under this application name.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.PurchaseOrder;
using Prilelia.Excelerator.Types.Configuration;
using System;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseOrdersOptionsService:OrdersOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200PurchaseOrderExcelerator";
        protected override string OrderReplacementString => "purchase orders";

        protected override OptionDefinitionList OptionDefinitions()
        {
            // The base definitions come first, and the new entry is appended after them.
            var optionDefinitions = base.OptionDefinitions();
            // The default is the text form of Defaults.MaxMultiRequestedDates, stored as a string
            // even though the value type is Int.
            optionDefinitions.Add(new OptionDefinitionDTO
            {
                Description = "Number of Requested Dates",
                Key = "NoOfRequestedDates",
                ValueType = OptionValueType.Int,
                DefaultValue = Defaults.MaxMultiRequestedDates.ToString(),
                Tooltip = "Enter the number of requested dates that you want to be able to enter"
            });
            return optionDefinitions;
        }
    }
}
