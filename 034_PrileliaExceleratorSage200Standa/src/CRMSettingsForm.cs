/*
 * Dialog that hosts CRMSettingControl for a CRMSettingViewModel. It binds both the form and the
 * control to the view model, and copies the password between the model and txtPassword by hand.
 */
using System.Windows;
using Prilelia.Excelerator.Sage200.Standard.UserControls;
using Prilelia.Excelerator.UI;
using Prilelia.Wpf;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.Standard
{
    public class CRMSettingsForm : ValidationFormWithAsync<CRMSettingControl>
    {
        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            var vm = (CRMSettingViewModel)viewModel;
            base.SetViewModel(viewModel);

            vm.OKCommand = new RelayCommand(o =>
            {
                // Yes is the result CrmSettingsEntryProvider checks before it saves.
                vm.Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.Yes;
                ((CRMSettingViewModel)DataContext).Password = UserControlToShow.txtPassword.Password;
                Close();
            });

            DataContext = viewModel;
            UserControlToShow.DataContext = viewModel;
            UserControlToShow.txtPassword.Password = vm.Password;
        }
    }
}
