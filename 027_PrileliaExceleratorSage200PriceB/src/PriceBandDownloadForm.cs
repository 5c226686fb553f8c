/*
 * Form type for price band downloads that adds nothing to AdvBrowseForm.
 */
using Prilelia.Excelerator.Sage200.PriceBands.UI.Browses;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class PriceBandDownloadForm : AdvBrowseForm
    {

    }
}
