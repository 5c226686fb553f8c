/*
 * Shows the CRM settings dialog filled with the stored settings. The edited values are saved only
 * when the dialog returns a Yes result, which the form's OK command sets; any other close leaves
 * the stored settings unchanged.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Standard.UserControls;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Standard.CRM
{
	public class CrmSettingsEntryProvider
	{
		private readonly IProductState _productState;

		public CrmSettingsEntryProvider(IProductState productState)
		{
			_productState = productState;
		}

		public void ShowSettings()
		{
            var form = new CRMSettingsForm();
			// A new CrmSettings, so ReadSettings loads from storage here.
			var crmSettings = new CrmSettings();
			var existingSettings = crmSettings.ReadSettings();
			var vm = new CRMSettingViewModel() { Password = existingSettings.Password, URL = existingSettings.URL, UserName = existingSettings.UserName, UseConnector = existingSettings.UseConnector, Caption = "CRM Settings", Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.OKCancel };
			form.ShowDialog(vm);
			if (vm.Result == Prilelia.Wpf.Enums.MessageBoxWindowResult.Yes)
			{
				crmSettings.SaveSettings(new CRMSettingsDTO { Password = vm.Password, URL = vm.URL, UserName = vm.UserName, UseConnector = vm.UseConnector });
			}
		}
	}
}
