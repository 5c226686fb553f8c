using System;
using System.ComponentModel;

namespace Prilelia.Wpf.Core
{
    /// <summary>
    /// Runs a handler whenever one named property of a source changes; disposing the subscription
    /// detaches it.
    /// </summary>
    public sealed class PropertyChangedSubscription : IDisposable
    {
        private readonly INotifyPropertyChanged _source;
        private readonly string _propertyName;
        private readonly PropertyChangedEventHandler _handler;

        private PropertyChangedSubscription(INotifyPropertyChanged source, string propertyName, PropertyChangedEventHandler handler)
        {
            _source = source ?? throw new ArgumentNullException(nameof(source));
            _propertyName = propertyName;
            _handler = handler ?? throw new ArgumentNullException(nameof(handler));
            _source.PropertyChanged += OnSourcePropertyChanged;
        }

        public static PropertyChangedSubscription Create(INotifyPropertyChanged source, string propertyName, PropertyChangedEventHandler handler)
        {
            return new PropertyChangedSubscription(source, propertyName, handler);
        }

        public static PropertyChangedSubscription Create(INotifyPropertyChanged source, string propertyName, Action handler)
        {
            if (handler == null) throw new ArgumentNullException(nameof(handler));
            return new PropertyChangedSubscription(source, propertyName, (_, __) => handler());
        }

        /// <summary>
        /// A change notified for all properties (null or empty name) counts as a change of this one.
        /// </summary>
        private void OnSourcePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == _propertyName)
            {
                _handler(sender, e);
            }
        }

        public void Dispose()
        {
            _source.PropertyChanged -= OnSourcePropertyChanged;
        }
    }
}
