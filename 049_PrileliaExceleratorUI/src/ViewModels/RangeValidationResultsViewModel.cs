/*
 * Shows a list of errors and warnings as a warning-style message box that offers only an OK
 * button. Each message becomes one status row. OK records the OK result, calls ActionOnOk with
 * this view model, and closes the window.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using WpfStatusListTest;


namespace Prilelia.Excelerator.UI.ViewModels
{
    public class RangeValidationResultsViewModel : ValidationViewModel
    {

        public RangeValidationResultsViewModel(IList<ErrorMessageDTO> errorsAndWarnings)
        {
            // The backing fields are set directly, so no change notification is raised while the
            // view model is being built.
            _header = "Errors found in the ranges";
            _headerIcon = MessageBoxWindowIcons.Warning;

            Buttons = MessageBoxWindowButtons.OK;

            // The type test is exact: only objects whose runtime type is WarningMessageDTO itself
            // become warnings, while subclasses and every other type are shown as Invalid. A null
            // list throws here.
            foreach (var item in errorsAndWarnings)
                StatusList.Add(new StatusItemViewModel(item.Description,
                    item.GetType() == typeof(WarningMessageDTO) ? StatusEnum.Warning : StatusEnum.Invalid));

            // The second delegate makes OK always executable.
            OKCommand = new RelayCommand(_ =>
                {
                    Result = MessageBoxWindowResult.OK;
                    ActionOnOk?.Invoke(this);
                    CloseWindow();
                },
                _ => true);

        }

        private string _header;

        public string Header
        {
            get => _header;
            set
            {
                _header = value;
                OnPropertyChanged("Header");
            }
        }

        private MessageBoxWindowIcons? _headerIcon;

        public MessageBoxWindowIcons? HeaderIcon
        {
            get => _headerIcon;
            set
            {
                _headerIcon = value;
                OnPropertyChanged("HeaderIcon");
            }
        }


    }


}
