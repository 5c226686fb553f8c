/*
 * Collects a non-negative cash amount and closes with an OK result; OK is enabled only while the
 * amount is valid.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    public class CashAmountInputViewModel : ValidationWithAsyncViewModel
    {
        public CashAmountInputViewModel()
        {
            // OK stays disabled until a value is set.
            IsValid = false;

            //OK command relay handler
            OKCommand = new RelayCommand((o) =>
            {
                Result = MessageBoxWindowResult.OK;
                CloseWindow.Invoke();
            },
            o =>
            {
                return IsValid;
            });

            // Each CashAmount change re-queries OK, which picks up the IsValid value set just
            // before.
            PropertyChangedSubscription.Create(this, "CashAmount", () =>
               {
                   OKCommand.RaiseCanExecuteChanged();

               });
        }

        private decimal _cashAmount;
        public decimal CashAmount
        {
            get { return _cashAmount; }
            set
            {
                // Zero is accepted and negatives are not; IsValid is set before the change is
                // raised so that the OK re-query sees it.
                IsValid = value >= 0;
                SetPropertyValue(value, ref _cashAmount, "CashAmount");
            }
        }
    }
}
