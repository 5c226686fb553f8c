/*
 * Adds ledger transaction options to the option list built by the transactions base service:
 * duplicate checks on the first and second references, a batch size for saves, filters that skip
 * rows already saved or validated, and whether saving goes on after an error. Derived ledger
 * services get the inherited options followed by these six.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using Prilelia.Excelerator.Types.Configuration;


    public abstract class LedgerOptionsServiceBase
        : TransactionsExOptionsServiceBase
    {
        /// <summary>
        /// The base list is fetched first, so the inherited definitions stay in place and these are
        /// added to the same list.
        /// </summary>
        protected override OptionDefinitionList OptionDefinitions()
        {
            var options = base.OptionDefinitions();
            // Boolean defaults are stored as strings, so false.ToString() gives "False", not a
            // bool.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Check for reference duplication?",
                        Key = "CheckForDuplicateReference",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                        Tooltip = "Check the reference is entered and doesn't exist already in Sage"
                    });
            // Same check as the previous option, applied to the second reference.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Check for second reference duplication?",
                        Key = "CheckForDuplicateSecondReference",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                        Tooltip = "Check the 2nd reference is entered and doesn't exist already in Sage"
                    });
            // The only integer option here; its default 0.ToString() is the string "0", and the
            // tooltip asks for a positive integer to batch saves.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Transaction size?",
                        Key = "TransactionSize",
                        ValueType = OptionValueType.Integer,
                        DefaultValue = 0.ToString(),
                        Tooltip = "Enter a positive integer to batch saves by the value entered"
                    });
            // The tooltip ties this option to the word 'Saved' in the Status range.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Only process unsaved?",
                        Key = "OnlyProcessUnsaved",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                        Tooltip =
                            "If this option is ticked, invoices with 'Saved' in the Status range will be ignored when saving"
                    });
            // The tooltip ties this option to the word 'Valid' in the Status range.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Only Process unvalidated?",
                        Key = "OnlyProcessUnvalidated",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                        Tooltip =
                            "If this option is ticked, invoices with 'Valid' in the Status range will be ignored when valid"
                    });
            // Defaults to "False", so saving does not continue after errors unless the user ticks
            // this.
            options.Add(
                new OptionDefinitionDTO
                    {
                        Description = "Continue save after error?",
                        Key = "ContinueSaveOnError",
                        ValueType = OptionValueType.Boolean,
                        DefaultValue = false.ToString(),
                        Tooltip = "Continue trying to save invoices after errors are found on other invoices"
                    });

            // The returned list is the base list with six more entries.
            return options;
        }
    }
}
