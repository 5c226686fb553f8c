/*
 * Code-behind for a user control whose view model is read from its DataContext as a
 * PriceBandSaveSideBySideVM; the constructor loads the XAML-defined content.
 */
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.PriceBands.Browses;
using Prilelia.Excelerator.Sage200.PriceBands.ViewModels;
using System;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    /// <summary>
    /// Interaction logic for PriceBandSelectorSave.xaml
    /// </summary>
    public partial class PriceBandSelectorSave : UserControl
    {
        /// <summary>
        /// Casts DataContext on every read, giving null when no context is set and an
        /// InvalidCastException when it holds another type.
        /// </summary>
        public PriceBandSaveSideBySideVM ViewModel => (PriceBandSaveSideBySideVM)DataContext;
        public PriceBandSelectorSave()
        {
            InitializeComponent();
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ContextIdle, new Action(async () =>
            {
            }));
        }
    }
}
