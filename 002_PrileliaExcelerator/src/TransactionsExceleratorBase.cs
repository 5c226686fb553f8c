/*
 * Clears the sheet's ranges only after validation passes and the user confirms. The don't-clear
 * option decides both the wording of the confirmation and what the clear covers.
 */
using System.Linq;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator
{
    public abstract class TransactionsExceleratorBase : ExceleratorBase
    {
        public TransactionsExceleratorBase(IExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        public bool ClearAllRanges()
        {
            // Any validation result blocks clearing and returns false without asking the user.
            var validate = ValidateRanges();

            if (validate.Any())
            {
                return false;
            }

            if (ClearRangesConfirmation())
            {
                SpreadsheetIOAPI.ClearAllRanges(TransactionsExOptions.GetDontClearOption(OptionsConfigurationService));
                return true;
            }

            return false;
        }

        protected virtual bool ClearRangesConfirmation()
        {
            // When the option is true, the prompt names detail ranges; otherwise it names all
            // ranges.
            var confirmation = $"Do you want to clear {(TransactionsExOptions.GetDontClearOption(OptionsConfigurationService) ? "detail ranges" : "all ranges")} on the sheet?";
            return DisplayYesNoConfirmation(confirmation);
        }
    }
}
