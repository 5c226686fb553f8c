/*
 * Shows a save confirmation dialog around a FileSaveConfirmationVM built from the given path, name
 * and save format. When the modal dialog closes, it returns whether OK was chosen, along with the
 * path, name and format as the view model then holds them.
 */
namespace Prilelia.Excelerator.UI.Views
{
    using System.Windows;
    using System.Windows.Controls;
    using Prilelia.Excelerator.Types.Configuration;
    using Prilelia.Excelerator.UI.ViewModels;
    using Prilelia.Wpf.Enums;
    using Prilelia.Excelerator.UI.UserControls;

    public class SaveFileConfirmationForm : ButtonFormWithValidation<FileSaveConfirmation>
    {
        public SaveFileConfirmationForm(string filePath, string fileName, EnumFileSaveFormat fileSaveFormat)
            : base()
        {
            this.ViewModel = new Prilelia.Excelerator.UI.ViewModels.FileSaveConfirmationVM(filePath, fileName, fileSaveFormat);
            this.ViewModel.HelpPage = "https://help.example/articles/#!common-topics-publication/save-excel-worksheet";
        }
        /// <summary>
        /// Gets the stored view model through the base helper as FileSaveConfirmationVM, on each
        /// call.
        /// </summary>
        private FileSaveConfirmationVM VM() => base.VMAsType<FileSaveConfirmationVM>(this.ViewModel);
        public (bool OK, string Filepath, string Filename, EnumFileSaveFormat FileSaveFormat) ShowForm()
        {
            ShowDialog();
            // ShowDialog blocks until the dialog closes, so these values are read after the user
            // answers. Any result other than OK, such as Cancel, yields false.
            return (VM().Result == MessageBoxWindowResult.OK, VM().FilePath, VM().FileName, VM().FileSaveFormat);
        }
    }
}
