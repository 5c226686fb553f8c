/*
 * An observable collection that subscribes to PropertyChanged on each item implementing
 * INotifyPropertyChanged and forwards every item change as ItemPropertyChangedEvent, carrying the
 * item and the property name. Items passed to the constructor are attached there. On each
 * collection change the old items are detached and the new ones attached before the base raises
 * CollectionChanged. Clear detaches all items itself before clearing, because its Reset
 * notification lists no old items.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;

namespace Prilelia.Wpf.ViewModels
{
    /// <summary>
    /// Which item of an ObservableItemsCollection changed, and which of its properties.
    /// </summary>
    public class ObservableItemsPropertyChangedEventArgs : PropertyChangedEventArgs
    {
        public ObservableItemsPropertyChangedEventArgs(object item, string propertyName) : base(propertyName)
        {
            Item = item;
        }

        public object Item { get; }
    }

    /// <summary>
    /// Observable collection that also reports property changes of the items it holds (those that
    /// notify them), through ItemPropertyChangedEvent.
    /// </summary>
    public class ObservableItemsCollection<T> : ObservableCollection<T>
    {
        public ObservableItemsCollection()
        {
        }

        public ObservableItemsCollection(IEnumerable<T> items) : base(items)
        {
            // The base constructor copies the items without raising CollectionChanged, so they are
            // attached here instead.
            foreach (var item in this)
            {
                Attach(item);
            }
        }

        public event EventHandler<ObservableItemsPropertyChangedEventArgs> ItemPropertyChangedEvent;

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            // A Replace gives both lists. A Move gives the same item in both lists, so it is
            // detached and then attached again, which leaves exactly one subscription.
            if (e.OldItems != null)
            {
                foreach (var item in e.OldItems)
                {
                    Detach(item);
                }
            }
            if (e.NewItems != null)
            {
                foreach (var item in e.NewItems)
                {
                    Attach(item);
                }
            }
            base.OnCollectionChanged(e);
        }

        /// <summary>
        /// Clear raises Reset without the old items, so they are detached here first.
        /// </summary>
        protected override void ClearItems()
        {
            foreach (var item in this)
            {
                Detach(item);
            }
            base.ClearItems();
        }

        private void Attach(object item)
        {
            // An item held twice is subscribed twice, so each of its changes is reported twice
            // until one copy is removed.
            if (item is INotifyPropertyChanged notifying)
            {
                notifying.PropertyChanged += OnItemPropertyChanged;
            }
        }

        private void Detach(object item)
        {
            if (item is INotifyPropertyChanged notifying)
            {
                notifying.PropertyChanged -= OnItemPropertyChanged;
            }
        }

        private void OnItemPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The sender of the event is the collection, and the item that changed is carried in
            // the arguments.
            ItemPropertyChangedEvent?.Invoke(this, new ObservableItemsPropertyChangedEventArgs(sender, e.PropertyName));
        }
    }
}
