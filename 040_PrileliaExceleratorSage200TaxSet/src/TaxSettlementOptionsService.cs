using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    /// <summary>
    /// The tax settlement options the module reads: whether picking an account downloads its
    /// outstanding items, and the tolerance of that download.
    /// </summary>
    public class TaxSettlementOptionsService : TransactionsExOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200TaxSettlementCreditNote";

        protected override OptionDefinitionList OptionDefinitions()
        {
            var options = base.OptionDefinitions();
            options.Add(new OptionDefinitionDTO
            {
                Description = "Download outstanding items on account selection?",
                Key = "DownloadOnAccountSelection",
                ValueType = OptionValueType.Boolean,
                DefaultValue = bool.FalseString
            });
            options.Add(new OptionDefinitionDTO
            {
                Description = "Define Download Tolerance",
                Key = "DownloadTolerance",
                ValueType = OptionValueType.Numeric,
                DefaultValue = "0.0"
            });
            return options;
        }
    }
}
