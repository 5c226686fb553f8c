/*
 * Extends the base transaction options with a yes/no "Don't clear header ranges" option,
 * defaulting to "False", under this application's name.
 */
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.StockTransfers;

public class StockTransfersOptionsService : TransactionsExOptionsServiceBase
{
    protected override OptionDefinitionList OptionDefinitions()
    {
        var options = base.OptionDefinitions();

        options.Add(new OptionDefinitionDTO
        {
            Description = "Don't clear header ranges",
            ValueType = OptionValueType.YESNO,
            KeyValue = "False"
        });

        return options;
    }

    protected override string ApplicationName => "Sage200StockTransfersExcelerator";
}
