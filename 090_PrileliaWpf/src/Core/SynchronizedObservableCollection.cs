using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Threading;

namespace Prilelia.Wpf.Core
{
    /// <summary>
    /// Observable collection that raises its change events on the thread that created it, so a
    /// view bound to it can be fed from background work. AddRange and RemoveRange change it in
    /// bulk without notifying; OnNotifyCollectionReset then tells the view once.
    /// </summary>
    public class SynchronizedObservableCollection<T> : ObservableCollection<T>
    {
        private readonly Dispatcher _dispatcher = Dispatcher.CurrentDispatcher;

        public SynchronizedObservableCollection()
        {
        }

        public SynchronizedObservableCollection(IEnumerable<T> collection) : base(collection)
        {
        }

        public void AddRange(IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                Items.Add(item);
            }
        }

        public void RemoveRange(IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                Items.Remove(item);
            }
        }

        public void OnNotifyCollectionReset()
        {
            OnPropertyChanged(new PropertyChangedEventArgs(nameof(Count)));
            OnPropertyChanged(new PropertyChangedEventArgs("Item[]"));
            OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (_dispatcher.CheckAccess())
            {
                base.OnCollectionChanged(e);
            }
            else
            {
                _dispatcher.Invoke(() => base.OnCollectionChanged(e));
            }
        }

        protected override void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            if (_dispatcher.CheckAccess())
            {
                base.OnPropertyChanged(e);
            }
            else
            {
                _dispatcher.Invoke(() => base.OnPropertyChanged(e));
            }
        }
    }
}
