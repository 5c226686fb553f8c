/*
 * Provides property-change notification with dirty tracking for view models. Property setters call
 * SetPropertyValue, which assigns the field, marks the object dirty and raises the change through
 * cached arguments. Between BeginLoading and EndLoading, assignments only store the value.
 * EndLoading and ObjectPersisted reset the dirty flag and announce IsDirty.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Prilelia.Wpf.Core;

namespace Prilelia.Wpf.Models
{
    public abstract class BaseViewModel : INotifyPropertyChanged, IRaisePropertyChanged, IDisposable
    {
        /// <summary>
        /// Set by BeginLoading and cleared by EndLoading; while set, SetPropertyValue assigns
        /// without hooks, notification or dirty marking.
        /// </summary>
        private bool _isLoading;
        private bool _isDirty;

        public event PropertyChangedEventHandler PropertyChanged;

        protected BaseViewModel()
        {
        }

        public virtual string DisplayName { get; set; }

        public bool IsDirty => _isDirty;

        public void RaisePropertyChanged(PropertyChangedEventArgs args)
        {
            PropertyChanged?.Invoke(this, args);
        }

        protected virtual void OnPropertyChanged(string propertyName)
        {
            // The same arguments instance is reused for each property name.
            RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(propertyName));
        }

        protected virtual void BeforePropertyChanged(string propertyName)
        {
        }

        protected virtual void AfterPropertyChanged(string propertyName)
        {
        }

        protected void RaiseOnPropertyChanged(string propertyName)
        {
            OnPropertyChanged(propertyName);
            // AfterPropertyChanged runs only once the listeners have been notified.
            AfterPropertyChanged(propertyName);
        }

        /// <summary>
        /// Assigns the field and notifies propertyName (the calling property when left out). Equal
        /// values, or two nulls, leave everything as it was.
        /// </summary>
        protected void SetPropertyValue<T>(T newValue, ref T field, [CallerMemberName] string propertyName = null)
        {
            if (EqualityComparer<T>.Default.Equals(field, newValue))
            {
                return;
            }
            // This check comes after the equality test, so an equal value is ignored whether or
            // not a load is in progress.
            if (_isLoading)
            {
                field = newValue;
                return;
            }
            // Setting a value back to its old one later still leaves the object dirty until
            // EndLoading or ObjectPersisted.
            _isDirty = true;
            // BeforePropertyChanged runs while the field still holds the old value.
            BeforePropertyChanged(propertyName);
            field = newValue;
            RaiseOnPropertyChanged(propertyName);
        }

        public void BeginLoading()
        {
            _isLoading = true;
        }

        /// <summary>
        /// Ends a load: the object counts as clean, and IsDirty is raised even when it was already
        /// false.
        /// </summary>
        public void EndLoading()
        {
            _isLoading = false;
            _isDirty = false;
            RaiseOnPropertyChanged(nameof(IsDirty));
        }

        public void ObjectPersisted()
        {
            _isDirty = false;
            RaiseOnPropertyChanged(nameof(IsDirty));
        }

        public void Dispose()
        {
            OnDispose();
        }

        protected virtual void OnDispose()
        {
        }
    }
}
