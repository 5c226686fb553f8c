/*
 * Extends the base option list with one boolean option, DontClearHeader, which defaults to false.
 * The base definitions come first because they are fetched before the addition.
 */
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator
{
    public abstract class TransactionsExOptionsServiceBase : OptionsConfigServiceBase
    {
        protected override OptionDefinitionList OptionDefinitions()
        {
            var def = base.OptionDefinitions();

            def.Add(new OptionDefinitionDTO
            {
                Description = "Don't clear header ranges?",
                Key = "DontClearHeader",
                ValueType = OptionValueType.Bool,
                DefaultValue = FalseString,
                Tooltip = "If ticked, then header (single cell ranges) will not be cleared when Clear All is clicked"
            });

            return def;
        }
    }
}
