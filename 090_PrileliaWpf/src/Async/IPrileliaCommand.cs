/*
 * Declares a WPF command that can raise CanExecuteChanged on demand.
 */
using System.Windows.Input;

namespace Prilelia.Wpf.Async
{
    public interface IPrileliaCommand : ICommand
    {
        void RaiseCanExecuteChanged();
    }
}
