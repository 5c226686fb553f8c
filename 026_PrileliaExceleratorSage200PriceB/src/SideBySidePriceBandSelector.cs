/*
 * Validation form hosting the PriceBandSelectorSave control. After the base sets the view model,
 * it queues work at ContextIdle priority that loads initial data for a download side-by-side model
 * and skips the save model.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.PriceBands.ViewModels;
using System;
using System.Threading.Tasks;
using System.Windows;
using Prilelia.Excelerator.UI;
using Prilelia.Wpf.Services;
using Prilelia.Wpf.ViewModels;
using Prilelia.Wpf.ViewModels.Inputs;
using Prilelia.Excelerator.UI.UIServices;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class SideBySidePriceBandSelector : ValidationFormWithAsync<PriceBandSelectorSave>
    {
        protected override async void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            base.SetViewModel(viewModel);

            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ContextIdle, new Action(async () =>
            {
                // Tested by runtime type name: any view model other than PriceBandSaveSideBySideVM
                // is cast to PriceBandDownloadSideBySideVM, so a third type would throw there, and
                // nothing runs while ViewModel is null.
                if(ViewModel != null && viewModel.GetType().UnderlyingSystemType.Name != nameof(PriceBandSaveSideBySideVM))
                {
                    await ((PriceBandDownloadSideBySideVM) viewModel).LoadInitialData().ConfigureAwait(true);
                }
            }));
        }
    }
}
