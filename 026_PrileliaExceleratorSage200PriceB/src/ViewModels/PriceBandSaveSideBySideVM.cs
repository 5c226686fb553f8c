/*
 * A save-side price band picker that shows the text block and hides the drop-down, keeping the
 * base's OK command and selection rule unchanged.
 */
using Prilelia.Excelerator.Sage200.PriceBands.Models;
using Prilelia.Excelerator.Sage200.PriceBands.ViewModels;
using Prilelia.Excelerator.Shared.DocumentHelpers;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using System.Windows;
using System.Windows.Markup;

namespace Prilelia.Excelerator.Sage200.PriceBands.ViewModels
{
    public class PriceBandSaveSideBySideVM : PriceBandSelectorBaseVM<PriceBandSaveVM>
    {
        public PriceBandSaveSideBySideVM() : base(false, true)
        {
        }

        
    }
}
