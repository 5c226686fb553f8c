/*
 * Pairs a CanExecuteChanged event with a parameterless OnCanExecuteChanged method.
 */
namespace Prilelia.Wpf.Core
{
    public interface ICanExecuteChanged
    {
        event System.EventHandler CanExecuteChanged;
        void OnCanExecuteChanged();
    }
}
