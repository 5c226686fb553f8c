/*
 * Declares ICommand's availability check and change event, without an Execute method.
 */
using System;

namespace Prilelia.Wpf.Core
{
    public interface ICanExecute
    {
        event EventHandler CanExecuteChanged;
        bool CanExecute(object parameter);
    }
}
