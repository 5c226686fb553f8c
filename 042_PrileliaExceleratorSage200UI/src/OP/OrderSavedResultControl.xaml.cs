/*
 * A WPF control hosted in a Windows Forms form shows how many items in a result list were saved,
 * and lets the user toggle a details grid or close the host form. Assigning ResultList binds the
 * grid and builds a summary message from the entries not marked ignored, with Type as the noun.
 * The host form is looked up from the clicked button's window handle on first use and then cached.
 * Showing details makes that form 250 units taller, and hiding details makes it 250 units shorter
 * again.
 */
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media;
using DataGrid = System.Windows.Controls.DataGrid;
using Form = System.Windows.Forms.Form;
using UserControl = System.Windows.Controls.UserControl;
using Visual = System.Windows.Media.Visual;

namespace Prilelia.Excelerator.Sage200.UI.OP
{
      /// <summary>
      /// Interaction logic for OrderSavedResultControl.xaml
      /// </summary>
      public partial class OrderSavedResultControl : UserControl
    {
        /// <summary>
        /// Set this before ResultList, because the summary text is built only when the list is
        /// assigned.
        /// </summary>
        public string Type { get; set; }

        private Form frm;
        public IList ResultList
        {
            get => (IList)grdDetails.ItemsSource;
            set
            {
                grdDetails.ItemsSource = value;
                if (value != null)
                {
                    // The cast requires a List<InvoiceDTO>; for example, three entries with one
                    // ignored leave two, which gives the "Multiple" message.
                    var savedList = ((List<InvoiceDTO>)value).Where(i => !i.IsIgnored).ToList();
                    if (savedList.Count() == 0)
                    {
                        txtNew.Text = $"No {Type} is saved.";
                    }
                    else
                    {
                        txtNew.Text = savedList.Count() > 1 ? $"Multiple {Type} are saved." : $"Single {Type} is saved.";
                    }

                }
            }
        }

        public OrderSavedResultControl()
        {
            InitializeComponent();
        }

        public Form GetForm(object sender)
        {
            if (frm == null)
            {
                // The sender must be a Visual whose presentation source is an HwndSource.
                var hwdSource = (HwndSource)PresentationSource.FromVisual((Visual)sender);
                var ctrl = System.Windows.Forms.Control.FromChildHandle(hwdSource.Handle);
                // Details start collapsed when the form is first found, so the first toggle starts
                // from the smaller height.
                contentDetails.Visibility = Visibility.Collapsed;
                frm = ctrl.FindForm();
            }

            return frm;
        }

        private void ButtonHander(object sender, RoutedEventArgs e)
        {
            var btn = (Button)sender;
            var frm = GetForm(sender);
            if (sender.Equals(btnDetails))
            {
                switch (btn.Content as string)
                {
                    case "Show Details":

                        // The form grows before the details are shown, and hiding reverses both
                        // steps, so the height returns to its earlier value.
                        frm.Height = frm.Height + 250;
                        contentDetails.Visibility = Visibility.Visible;
                        btn.Content = "Hide Details";
                        break;

                    case "Hide Details":
                        contentDetails.Visibility = Visibility.Collapsed;
                        btn.Content = "Show Details";
                        frm.Height = frm.Height - 250;
                        break;
                    default:
                        break;

                }
            }
            else
            {
                // Any button other than btnDetails closes the host form.
                frm.Close();
            }

        }

        private void SavedResultControl_Loaded(object sender, RoutedEventArgs e)
        {
            // This caption must match a switch case in ButtonHander, or the toggle does nothing.
            btnDetails.Content = "Show Details";
            contentDetails.Visibility = Visibility.Collapsed;
        }
    }
}
