using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    /// <summary>
    /// Interaction logic for PriceBandSelectorSave.xaml.
    /// </summary>
    public partial class PriceBandSelectorSave : UserControl
    {
        /// <summary>
        /// The view model for this <see cref="UserControl"/>.
        /// </summary>
        public PriceBandSaveSideBySideVM ViewModel
        {
            // A direct cast, so a DataContext of another type throws InvalidCastException here
            // rather than giving null.
            get => (PriceBandSaveSideBySideVM)DataContext;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public PriceBandSelectorSave()
        {
            // Loads the XAML layout; must run before anything else touches the control's content.
            InitializeComponent();
        }
    }
}
