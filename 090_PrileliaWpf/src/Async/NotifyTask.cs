/*
 * Wraps a Task<TResult> so that Result gives the task's value only after the task has run to
 * completion, and the supplied default otherwise.
 */
using System.Threading.Tasks;

namespace Prilelia.Wpf.Async
{
    public sealed class NotifyTask<TResult> : NotifyTask
    {
        private readonly TResult _defaultResult;

        internal NotifyTask(Task<TResult> task, TResult defaultResult)
            : base(task)
        {
            _defaultResult = defaultResult;
            TaskCompleted = MonitorTaskAsync(task);
        }

        /// <summary>
        /// Faulted, canceled or unfinished tasks yield the default, so reading never blocks or
        /// throws.
        /// </summary>
        public TResult Result =>
            Task.Status == TaskStatus.RanToCompletion ? ResultTask.Result : _defaultResult;

        private Task<TResult> ResultTask => (Task<TResult>)Task;
    }
}
