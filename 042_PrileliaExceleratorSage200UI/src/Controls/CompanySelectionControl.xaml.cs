/*
 * A WPF list for picking one company, shown inside a Windows Forms window that it closes itself.
 * The Return and Escape keys, the OK and Cancel buttons and a double-click on an entry all go
 * through one button handler. That handler records whether OK was chosen and then closes the
 * hosting form. SelectedCompany returns the highlighted item only after OK has been recorded, and
 * null otherwise.
 */
using Prilelia.API.Types.Models;
using Prilelia.Wpf;
using Microsoft.VisualBasic.CompilerServices;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;

namespace Prilelia.Excelerator.Sage200.UI.Controls
{
    public partial class CompanySelectionControl : UserControl
    {
        /// <summary>
        /// Set only by ButtonClickHandler. It stays true after OK is pressed with nothing selected,
        /// even though the form then stays open.
        /// </summary>
        private bool _isOk = false;

        public CompanySelectionControl()
        {
            this.InitializeComponent();

            this.KeyUp += new KeyEventHandler(CatchControlKey);
            this.btnOk.Click += new RoutedEventHandler(ButtonClickHandler);
            this.btnCancel.Click += new RoutedEventHandler(ButtonClickHandler);
            this.lstCompanies.MouseDoubleClick += new MouseButtonEventHandler(CompaniesListControl);
        }

        public List<CompanyDetailDTO> CompaniesList
        {
            get => (List<CompanyDetailDTO>)this.lstCompanies.ItemsSource;
            set
            {
                this.lstCompanies.ItemsSource = value;
                // Preselecting the first company lets Return pick it straight away. Count is read
                // on value, so a null list throws here.
                if (value.Count > 0)
                    this.lstCompanies.SelectedIndex = 0;
            }
        }

        public CompanyDetailDTO SelectedCompany
        {
            get
            {
                if (this._isOk)
                    return (CompanyDetailDTO)this.lstCompanies.SelectedItem;
                else
                    return null;
            }
        }

        public bool IsOk
        {
            get => this._isOk;
        }

        private void CatchControlKey(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
                ButtonClickHandler(this.btnOk, null);
            else if (e.Key == Key.Escape)
                ButtonClickHandler(this.btnCancel, null);
        }

        private void ButtonClickHandler(object sender, RoutedEventArgs e)
        {
            // OK is recognised by a binary, case-sensitive match of the button's Content against
            // "OK". Any other caption counts as Cancel.
            this._isOk = Conversions.ToBoolean(Operators.ConditionalCompareObjectEqual(((Button)sender).Content, "OK", false));
            // With OK but no selection, the user is warned and the form stays open so they can
            // choose.
            if (this._isOk && this.lstCompanies.SelectedItem == null)
                CustomMessage.ShowMessage("Please select company from the list.", "Select company...", System.Windows.Forms.MessageBoxIcon.Asterisk, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1);
            else
                System.Windows.Forms.Control.FromChildHandle(((HwndSource)PresentationSource.FromVisual((Visual)sender)).Handle).FindForm().Close();
        }

        private void CompaniesListControl(object sender, MouseButtonEventArgs e)
        {
            // A double-click that leaves nothing selected does nothing, so it never triggers the
            // no-selection warning.
            if (this.lstCompanies.SelectedItem == null)
                return;
            this.ButtonClickHandler(this.btnOk, null);
        }
    }
}
