/*
 * Declares a save and a load of settings, both carried as a UserPasswordViewModelBase.
 */
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.UI
{
    public interface IApplicationConnectionSettingsService
    {
        void SaveSettings(UserPasswordViewModelBase userPasswordViewModel);

        UserPasswordViewModelBase GetSettings();
    }
}
