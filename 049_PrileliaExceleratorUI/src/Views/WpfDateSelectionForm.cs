/*
 * Shows a caller-supplied DateSelectionViewModel in a dialog that holds a 450 by 450
 * DateSelectionControl. When a date is picked in the control, its callback calls SelectOK on the
 * view model. After setup, the window sizes itself to its content, with a minimum width of 250.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;

namespace Prilelia.Excelerator.UI.Views
{
    public class WpfDateSelectionForm : ButtonFormWithValidation<DateSelectionControl>
    {
        public WpfDateSelectionForm(DateSelectionViewModel dateSelectionViewModel)
        {
            ViewModel = dateSelectionViewModel;
            Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(() =>
            {
                var vm = (DateSelectionViewModel)ViewModel;
            }));
        }

        /// <inheritdoc />
        protected override FrameworkElement ButtonDetailFormContent()
        {
            // The cast happens when the callback fires, so it uses whatever view model is set
            // then. It throws if that view model is not a DateSelectionViewModel.
            return new DateSelectionControl { Height = 450, Width = 450, OnDateSelected = () => ((DateSelectionViewModel)ViewModel).SelectOK() };
        }

        private void SelDateChanged(object sender, SelectionChangedEventArgs e)
        {
        }

        /// <inheritdoc />
        protected override void InitForm()
        {
            base.InitForm();
            // NaN is WPF's Auto size. Setting it after base.InitForm lets these values override
            // anything the base sets.
            Width = double.NaN;
            Height = double.NaN;
            MinWidth = 250;
        }

        protected override void SetViewModel(Prilelia.Wpf.ViewModels.PrileliaBaseFormViewModel viewModel)
        {
            base.SetViewModel(viewModel);
        }

        private void eh()
        {
            var vm = (DateSelectionViewModel)ViewModel;
        }
    }
}
