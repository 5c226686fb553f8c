/*
 * Transactions base whose clear action honours the don't-clear option, which limits clearing to
 * detail ranges. It also sets a fixed help page for yes/no prompts and its own save help page.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using System.Linq;
    using Prilelia.DTO.Base.Core;
    using Prilelia.Excelerator.Types.Configuration;

    public abstract class S200TransactionsExceleratorBase : S200ExceleratorBase
    {
        public S200TransactionsExceleratorBase(IS200ExceleratorBaseServiceAggregate serviceAggregate)
            : base(serviceAggregate)
        {
        }
        
        /// <summary>
        /// The don't-clear option is passed to ClearAllRanges, so the prompt and the clear both use
        /// the same setting.
        /// </summary>
        public override bool ClearAllRanges()
        {
            if (this.ValidateRanges().Any())
            {
                return false;
            }

            if (this.ClearRangesConfirmation())
            {
                this.SpreadsheetIOAPI.ClearAllRanges(
                    TransactionsExOptions.GetDontClearOption(this.OptionsConfigurationService));
                return true;
            }

            return false;
        }

        protected virtual bool ClearRangesConfirmation()
        {
            // With the option set, the prompt reads "Do you want to clear detail ranges on the
            // sheet?"; otherwise it says "all ranges".
            var headerMessage = "Do you want to clear "
                                + (TransactionsExOptions.GetDontClearOption(this.OptionsConfigurationService)
                                       ? "detail ranges"
                                       : "all ranges") + " on the sheet?";
            return base.DisplayYesNoConfirmation(headerMessage, this.ClearAllHelpPage);
        }

        /// <summary>
        /// Prompts that give only a header get the general help page added.
        /// </summary>
        protected override bool DisplayYesNoConfirmation(string header)
        {
            return base.DisplayYesNoConfirmation(header, "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication");
        }

        /// <summary>
        /// Overrides the page the base result helper uses for saved results.
        /// </summary>
        protected override string SaveHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator/articles/#!sage-v3-1000-excelerator-online-help-publication/save-to-sage";
    }
}
