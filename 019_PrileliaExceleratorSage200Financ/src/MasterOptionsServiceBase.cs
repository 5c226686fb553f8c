/*
 * Adds two general options to the list built by the configuration base service: saving validated
 * items straight away and treating blank ranges as values.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using Prilelia.Excelerator.Configuration;
    using Prilelia.Excelerator.Types.Configuration;


    public abstract class MasterOptionsServiceBase
        : OptionsConfigServiceBase
    {
        protected override OptionDefinitionList OptionDefinitions()
        {
            var options = base.OptionDefinitions();
            // Only this option sets Scope, to Sheet; the blank-range option keeps the default
            // scope of OptionDefinitionDTO.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Save validated items immediately?",
                        Key = "SavedValidatedImmediately",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                        Scope = OptionScopeEnum.Sheet,
                    });
            // The key is "BlankValue", but the description asks whether blank ranges should not be
            // ignored, so true means blanks are processed.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Do not ignore blank ranges?",
                        Key = "BlankValue",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                    });
            return options;
        }
    }
}
