/*
 * A multi-column combo box that shows trader rows as text columns. The columns are account
 * reference, short name, account name, balance and on hold, in that order. Each column is built
 * from the reflected public property of TraderForBrowseDTO, and any property that cannot be found
 * is skipped, so the combo can end up with fewer than five columns. The columns are created on the
 * first Loaded event rather than in the constructor.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows;
using C1.WPF.DataGrid;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Wpf.UserControls;

namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    public class TraderColumnCombo : WPFMultiColumnCombo
    {
        public TraderColumnCombo() : base()
        {
            // The handler detaches itself on its first run.
            base.Loaded += TraderColumnCombo_Loaded;
        }

        /// <summary>
        /// Columns are added on the first Loaded event only, since Loaded can fire more than once and
        /// would duplicate them. Their order here sets the display order.
        /// </summary>
        private void TraderColumnCombo_Loaded(object sender, RoutedEventArgs e)
        {
            base.Loaded -= TraderColumnCombo_Loaded;
            // GetProperty with no binding flags finds only public properties. It returns null when
            // none matches, which the checks below rely on. nameof ties each name to the DTO at
            // compile time.
            var t = typeof(TraderForBrowseDTO);
            PropertyInfo prop;
            prop = t.GetProperty(nameof(TraderForBrowseDTO.AccountReference));
            if (prop != null)
            {
                Columns.Add(new DataGridTextColumn(prop));
            }
            prop = t.GetProperty(nameof(TraderForBrowseDTO.ShortName));
            if (prop != null)
            {
                Columns.Add(new DataGridTextColumn(prop));
            }
            prop = t.GetProperty(nameof(TraderForBrowseDTO.AccountName));
            if (prop != null)
            {
                Columns.Add(new DataGridTextColumn(prop));
            }
            prop = t.GetProperty(nameof(TraderForBrowseDTO.Balance));
            if (prop != null)
            {
                Columns.Add(new DataGridTextColumn(prop));
            }
            prop = t.GetProperty(nameof(TraderForBrowseDTO.OnHold));
            if (prop != null)
            {
                Columns.Add(new DataGridTextColumn(prop));
            }

        }


    }
}
