/*
 * Adds one boolean setting to the inherited ledger allocation options, off by default, for
 * ignoring allocation items whose gross amount is zero. It also overrides the application name
 * that the base options service uses.
 */
using Prilelia.Excelerator.Sage200.LedgerAllocation;
using System.ComponentModel;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class SalesAllocationOptionsService : LedgerAllocationOptionsService
    {
        /// <summary>
        /// This is the stored key of the option; the user-facing caption is kept separately in
        /// IgnoreItemCaption.
        /// </summary>
        const string IgnoreItemWithZeroGrossAmount = "IgnoreItemWithZeroGrossAmount";
        protected virtual string IgnoreItemCaption => "Ignore allocations having zero gross amount";
        protected override string ApplicationName => "Sage200SalesLedgerAllocationExcelerator";

        protected override OptionDefinitionList OptionDefinitions()
        {
            // Starting from the base list keeps every inherited option, and the new option is
            // added after them.
            var options = base.OptionDefinitions();
            options.Add(new OptionDefinitionDTO
            {
                Description = IgnoreItemCaption,
                Key = IgnoreItemWithZeroGrossAmount,
                ValueType = OptionValueType.Boolean,
                DefaultValue = bool.FalseString
            });
            return options;
        }
    }
}
