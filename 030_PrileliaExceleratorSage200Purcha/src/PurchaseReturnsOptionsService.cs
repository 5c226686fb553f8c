/*
 * Builds on the purchase order options, requested-dates option included, under its own application
 * name, then adds the returns options, passing "purchase".
 */
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public class PurchaseReturnsOptionsService:PurchaseOrdersOptionsService
    {
        protected override string ApplicationName => "Sage200PurchaseReturnsExcelerator";
        protected override string OrderReplacementString => "purchase returns";

        protected override OptionDefinitionList OptionDefinitions()
        {
            var optionDefinitions = base.OptionDefinitions();
            AddReturnsOptions(optionDefinitions, "purchase");
            return optionDefinitions;
        }
    }
}
