/*
 * Holds the sheet name and prompt texts of a copy or rename dialog, and swaps in an OK command
 * that checks the name before it closes the window with an OK result.
 */
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.UI.ViewModels
{
    /// <summary>
    /// View model of the copy-sheet and rename-sheet dialogs. OK is allowed only once SheetName
    /// has non-whitespace text.
    /// </summary>
    public class CopySheetViewModel : ValidationViewModel
    {
        private string _sheetName;
        private string _sheetNameTooltipText = "Enter the name of the worksheet you would like to copy the Excelerator ranges from the current sheet to";
        private string _labelContent = "Enter the name of the worksheet you would like to copy to";

        public CopySheetViewModel()
        {
            // This replaces the OK command built by the base constructor, so this OK does not run
            // ButtonClickHandler or ActionOnOk.
            OKCommand = new RelayCommand(_ =>
            {
                Result = MessageBoxWindowResult.OK;
                CloseWindow();
            }, _ =>
            {
                // The can-execute check also sets IsValid and the prompt text, so both change each
                // time the command is queried.
                IsValid = !string.IsNullOrWhiteSpace(SheetName);
                ValidationText = IsValid ? string.Empty : "Enter sheet name";
                return IsValid;
            });
        }

        public string SheetName
        {
            get => _sheetName;
            set
            {
                SetPropertyValue(value, ref _sheetName);
                // Querying the command again runs the check above, so the OK button and the prompt
                // follow each keystroke.
                OKCommand.RaiseCanExecuteChanged();
            }
        }

        public string SheetNameTooltipText
        {
            get => _sheetNameTooltipText;
            set => SetPropertyValue(value, ref _sheetNameTooltipText);
        }

        public string LabelContent
        {
            get => _labelContent;
            set => SetPropertyValue(value, ref _labelContent);
        }
    }
}
