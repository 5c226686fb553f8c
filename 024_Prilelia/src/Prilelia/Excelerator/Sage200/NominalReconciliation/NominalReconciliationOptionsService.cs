/*
 * Adds two yes/no settings to the base transaction options. One ignores recurring date messages,
 * and one always overwrites a held journal whose title already exists. Both are stored under the
 * application name Sage200NominalReconciliation.
 */
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation
{
    public class NominalReconciliationOptionsService : Prilelia.Excelerator.TransactionsExOptionsServiceBase
    {
        protected override OptionDefinitionList OptionDefinitions()
        {
            // The base list is extended, not replaced, so every inherited option is still offered.
            OptionDefinitionList definitions = base.OptionDefinitions();
            definitions.Add(new OptionDefinitionDTO
            {
                Description = "Ignore recurring date message?",
                Key = "IgnoreRecurringDatesErrors",
                ValueType = OptionValueType.Boolean,
                DefaultValue = "False"
            });

            definitions.Add(new OptionDefinitionDTO
            {
                Description = "Always overwrite held journal if title exist?",
                Key = "OverwriteJournalExist",
                ValueType = OptionValueType.Boolean,
                DefaultValue = "False"
            });
            
            return definitions;
        }

        /// <summary>
        /// The name under which these option values are grouped.
        /// </summary>
        protected override string ApplicationName => "Sage200NominalReconciliation";
    }
}
