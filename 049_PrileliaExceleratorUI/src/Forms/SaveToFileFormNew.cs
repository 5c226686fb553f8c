/*
 * Wraps a caller-supplied save-file options view model in a validating OK-style form and sets its
 * help page to a fixed article.
 */
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.UI.Forms
{
    public class SaveToFileFormNew : ButtonFormWithValidation<UserControls.SaveFileOption>
    {
        public SaveToFileFormNew(FileSaveOptionsVM vm)
        {
            ViewModel = vm;
            ViewModel.HelpPage = "https://help.example/articles/#!common-topics-publication/save-excel-worksheet";
        }
    }
}
