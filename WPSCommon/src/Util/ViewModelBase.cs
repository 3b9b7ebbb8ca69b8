using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace WPSCommon.Util
{
    /// <summary>
    /// Base of the view models: property change notification and commands made on first use.
    /// </summary>
    public abstract class ViewModelBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public void RaisePropertyChanged(string propertyName)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Sets the field and raises PropertyChanged when the value changes.
        /// </summary>
        protected bool SetProperty<T>(ref T field, T value, [CallerMemberName] string propertyName = null)
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
            {
                return false;
            }
            field = value;
            RaisePropertyChanged(propertyName);
            return true;
        }

        /// <summary>
        /// Returns the command held in the field, making it on the first call.
        /// </summary>
        protected RelayCommand<T> GetRelayCommand<T>(ref RelayCommand<T> field, Action<T> execute, Predicate<T> canExecute = null)
        {
            if (field == null)
            {
                field = new RelayCommand<T>(execute, canExecute);
            }
            return field;
        }
    }
}
