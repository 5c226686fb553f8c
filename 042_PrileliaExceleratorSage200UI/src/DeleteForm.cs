/*
 * A delete-confirmation dialog whose OK command is enabled only while the view model reports
 * IsValid. OK copies the text typed in txtDelete onto the control's DeleteText, records OK and
 * closes the dialog. Cancel records Cancel and closes. A subscription on IsValid re-raises OK's
 * CanExecuteChanged, so the button's enabled state follows validation.
 */
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using System.Windows;

namespace Prilelia.Excelerator.Sage200.UI
{
    public class DeleteForm : ValidationFormWithAsync<Master.DeleteControl1>
    {
        public DeleteForm()
        {
            var dfvm = new Master.DeleteFormViewModel
            {
                Caption = "Delete Confirmation",
                Buttons = MessageBoxWindowButtons.OKCancel
            };

            dfvm.OKCommand = new RelayCommand(o =>
            {
                dfvm.Result = MessageBoxWindowResult.OK;
                // The text is copied before Close, so DeleteText holds what was typed once the
                // dialog has returned.
                UserControlToShow.DeleteText = DeleteControl.txtDelete.Text;
                Close();
            }, o => dfvm.IsValid);

            dfvm.CancelCommand = new RelayCommand(o =>
            {
                dfvm.Result = MessageBoxWindowResult.Cancel;
                Close();
            });

            ViewModel = dfvm;


            // Without this, the OK command's predicate on IsValid would not be asked again when
            // validity changes.
            PropertyChangedSubscription.Create(this.ViewModel, nameof(ValidationViewModel.IsValid),
                    () =>
                    {
                        var vm = this.VMAsType<ValidationViewModel>();
                        if (vm.OKCommand != null)
                        {
                            vm.OKCommand.RaiseCanExecuteChanged();
                        }
                    }
                );

        }

        public Master.DeleteControl1 DeleteControl => UserControlToShow;

        protected override void InitForm()
        {
            base.InitForm();
            // Set after base.InitForm, so this fixed height replaces any height the base sets.
            this.Height = 200;
        }
    }
}
