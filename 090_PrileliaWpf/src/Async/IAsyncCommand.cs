/*
 * Declares a command whose execution can be awaited as a Task.
 */
using System.Threading.Tasks;
using System.Windows.Input;

namespace Prilelia.Wpf.Async
{
    public interface IAsyncCommand : IPrileliaCommand, ICommand
    {
        Task ExecuteAsync(object parameter);
    }
}
