/*
 * Holds a sheet-name text box and exposes its DataContext as a typed view model; typed text is
 * checked at the preview stage, and any composition containing a character the check rejects is
 * dropped.
 */
namespace Prilelia.Excelerator.UI.UserControls
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using Prilelia.Excelerator.UI.ViewModels;

    public partial class CopySheetUC : UserControl
    {
        public CopySheetUC()
        {
            InitializeComponent();

            TxtSheetName.PreviewTextInput += new TextCompositionEventHandler(PreviewTextInputHandler);
        }

        public CopySheetViewModel? ViewModel
        {
            // A null DataContext yields null; a non-null DataContext of another type makes the
            // cast throw.
            get => (CopySheetViewModel?)DataContext;
            set => DataContext = value;
        }

        private void PreviewTextInputHandler(object sender, TextCompositionEventArgs e)
        {
            // Setting Handled to true stops the box from inserting the text, so the whole
            // composition is lost, not only the bad character.
            e.Handled = !AreAllValidChars(e.Text);
        }

        private static bool AreAllValidChars(string eText)
        {
            // Colon, slash, backslash, asterisk and both square brackets are refused: "a:b"
            // returns false, "ab" and empty text return true.
            if (eText.Contains(":") || eText.Contains("/") || eText.Contains("\\") || eText.Contains("*") || eText.Contains("[") || eText.Contains("]"))
            {
                return false;
            }

            return true;
        }
    }
}
