/*
 * Download browse window that behaves like AdvBrowseForm, with its detail area filled by a
 * DownloadBrowseOptions panel.
 */
using System.Windows;
using System.Windows.Data;
using Prilelia.Excelerator.UI.UserControls;



namespace Prilelia.Excelerator.UI.Views
{
    public class DownloadBrowseForm : AdvBrowseForm
    {

        public DownloadBrowseForm()
            : base()
        {

        }

        protected override FrameworkElement CreateDetailAreaContent()
        {
            var stackSelectionOptions = new DownloadBrowseOptions();
            // The panel is visible only while ShowMultipleRecordsForSelection is true; false
            // collapses it.
            stackSelectionOptions.SetBinding(VisibilityProperty, new Binding(nameof(ViewModels.BasicBrowseViewModel.ShowMultipleRecordsForSelection)) { Converter = new System.Windows.Controls.BooleanToVisibilityConverter() });
            return stackSelectionOptions;
        }
    }
}
