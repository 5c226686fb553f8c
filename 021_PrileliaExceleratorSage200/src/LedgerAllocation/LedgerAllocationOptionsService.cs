/*
 * Extends the inherited transaction option definitions with two allocation options. One switches
 * downloading of outstanding items on account selection. The other sets the bank charges array
 * size.
 */
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Sage200.LedgerAllocation
{
    public abstract class LedgerAllocationOptionsService : TransactionsExOptionsServiceBase
    {
        #region Overridden methods

        protected override OptionDefinitionList OptionDefinitions()
        {
            // Starting from the base list keeps every inherited option, and the two new ones
            // follow it.
            OptionDefinitionList optionDefinitions = base.OptionDefinitions();

            optionDefinitions.Add(new OptionDefinitionDTO
            {
                Description = "Download outstanding items on account selection?",
                Key = "DownloadOnAccountSelection",
                ValueType = OptionValueType.Boolean,
                DefaultValue = bool.FalseString
            });

            optionDefinitions.Add(new OptionDefinitionDTO
            {
                Description = "Bank charges array size",
                Key = "BankChargesArraySize",
                ValueType = OptionValueType.Int,
                DefaultValue = 5.ToString()
            });

            return optionDefinitions;
        }

        #endregion
    }
}
