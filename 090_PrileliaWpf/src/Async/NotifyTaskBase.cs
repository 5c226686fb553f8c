/*
 * Wraps a task for data binding. Create starts MonitorTaskAsync and keeps its task as
 * TaskCompleted, and every state property reads the wrapped task directly. When the task ends, the
 * monitor swallows any exception and raises PropertyChanged first for the properties that match
 * the outcome, then for the status properties shared by all outcomes.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;

namespace Prilelia.Wpf.Async
{
    /// <summary>
    /// Watches a task and raises PropertyChanged for its state once it ends, so a view can bind to
    /// the outcome of work it started.
    /// </summary>
    public class NotifyTask : INotifyPropertyChanged
    {
        /// <summary>
        /// Only Create assigns TaskCompleted for the non-generic form; a subclass that calls this
        /// constructor leaves it null until the subclass sets it.
        /// </summary>
        protected internal NotifyTask(Task task)
        {
            Task = task ?? throw new ArgumentNullException(nameof(task));
        }

        public static NotifyTask Create(Task task)
        {
            var notifyTask = new NotifyTask(task);
            // If the task has already ended, the monitor finishes synchronously here, before any
            // caller can subscribe, so no events are raised; bindings then read the final state
            // directly.
            notifyTask.TaskCompleted = notifyTask.MonitorTaskAsync(task);
            return notifyTask;
        }

        public static NotifyTask<TResult> Create<TResult>(Task<TResult> task, TResult defaultResult = default(TResult))
        {
            return new NotifyTask<TResult>(task, defaultResult);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public Task Task { get; }

        /// <summary>
        /// Ends when the task ends, whatever its outcome; it never faults.
        /// </summary>
        public Task TaskCompleted { get; protected set; }

        public TaskStatus Status => Task.Status;
        public bool IsCompleted => Task.IsCompleted;
        public bool IsNotCompleted => !Task.IsCompleted;
        public bool IsSuccessfullyCompleted => Task.Status == TaskStatus.RanToCompletion;
        public bool IsCanceled => Task.IsCanceled;
        public bool IsFaulted => Task.IsFaulted;
        public AggregateException Exception => Task.Exception;
        public Exception InnerException => Exception?.InnerException;
        public string ErrorMessage => InnerException?.Message;

        protected async Task MonitorTaskAsync(Task task)
        {
            try
            {
                // ConfigureAwait(false) lets the continuation, and so the notifications, run on a
                // thread-pool thread rather than in the caller's context.
                await task.ConfigureAwait(false);
            }
            catch
            {
                // The outcome is read from the task itself.
            }
            finally
            {
                NotifyProperties(task);
            }
        }

        private void NotifyProperties(Task task)
        {
            // Copying the handler to a local means a subscriber removed in the meantime cannot
            // turn the later calls into a null reference.
            var handler = PropertyChanged;
            if (handler == null)
            {
                return;
            }
            if (task.IsCanceled)
            {
                handler(this, new PropertyChangedEventArgs(nameof(IsCanceled)));
            }
            else if (task.IsFaulted)
            {
                handler(this, new PropertyChangedEventArgs(nameof(Exception)));
                handler(this, new PropertyChangedEventArgs(nameof(InnerException)));
                handler(this, new PropertyChangedEventArgs(nameof(ErrorMessage)));
                handler(this, new PropertyChangedEventArgs(nameof(IsFaulted)));
            }
            else
            {
                // The name is a string literal because Result is not a member of this class; it is
                // raised for a plain task as well.
                handler(this, new PropertyChangedEventArgs("Result"));
                handler(this, new PropertyChangedEventArgs(nameof(IsSuccessfullyCompleted)));
            }
            // These three names follow every outcome and come after the outcome-specific ones.
            handler(this, new PropertyChangedEventArgs(nameof(Status)));
            handler(this, new PropertyChangedEventArgs(nameof(IsCompleted)));
            handler(this, new PropertyChangedEventArgs(nameof(IsNotCompleted)));
        }
    }
}
