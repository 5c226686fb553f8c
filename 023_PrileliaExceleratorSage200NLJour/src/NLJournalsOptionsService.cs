/*
 * Options for the NL journals Excelerator: the base transaction option list is extended with two
 * boolean flags, both defaulting to false, under a fixed application name.
 */
using System;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.NLJournals
{
    public class NLJournalsOptionsService : TransactionsExOptionsServiceBase
    {
        protected override OptionDefinitionList OptionDefinitions()
        {
            // Starting from the base list keeps the inherited options, and the two new ones are
            // appended after them.
            var optionDefinitions = base.OptionDefinitions();

            optionDefinitions.Add(new OptionDefinitionDTO()
            {
	            Description = "Ignore recurring date message?",
                Key = "IgnoreRecurringDatesErrors",
                ValueType = OptionValueType.BooleanType,
                DefaultValue = "False"
            });

            optionDefinitions.Add(new OptionDefinitionDTO()
            {
	            Description = "Always overwrite held journal if title exist?",
                Key = "OverwriteJournalExist",
                ValueType = OptionValueType.BooleanType,
                DefaultValue = "False"
            });

            return optionDefinitions;
        }

        protected override string ApplicationName => "Sage200NLJournalsExcelerator";
    }
}
