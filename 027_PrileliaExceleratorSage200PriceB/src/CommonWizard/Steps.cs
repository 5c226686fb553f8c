using System.Collections.Generic;
using Prilelia.Excelerator.UI.Wizard;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard
{
    /// <summary>
    /// The steps of the price band download wizards: the bands, the download options, then the
    /// stock items. Each page names its own step.
    /// </summary>
    public static class Steps
    {
        public static readonly WizardStep PriceBands = new WizardStep { DisplayName = "Price Bands" };
        public static readonly WizardStep Options = new WizardStep { DisplayName = "Options" };
        public static readonly WizardStep StockItems = new WizardStep { DisplayName = "Stock Items" };

        public static IList<WizardStep> All => new List<WizardStep> { PriceBands, Options, StockItems };
    }
}
