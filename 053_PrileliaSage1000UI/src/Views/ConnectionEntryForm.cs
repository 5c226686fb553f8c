using Prilelia.Excelerator.UI;
using Prilelia.Sage1000.UI.ViewModels;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Sage1000.UI.Views
{
    /// <summary>
    /// The connection dialog: the connection screens with Test, Save and Close.
    /// </summary>
    public class ConnectionEntryForm : ButtonFormWithValidation<ConnectionScreenCoord>
    {
        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            base.SetViewModel(viewModel);
            UserControlToShow.ViewModel = (ConnectionViewModel)viewModel;
        }
    }
}
