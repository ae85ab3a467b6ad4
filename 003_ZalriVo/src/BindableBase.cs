/*
 * Base class for objects a view binds to. SetProperty stores a new value and raises
 * PropertyChanged, using the calling property's name, only when that value differs from the old
 * one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace ZalriVo
{
    public class BindableBase : INotifyPropertyChanged
    {
        // INotifyPropertyChanged -----------------

        protected void SetProperty<T>(ref T prop, T value,
          [CallerMemberName] string callerName = "")
        {
            // The default comparer uses Equals, so assigning an equal value, or null over null,
            // raises no event.
            if (!EqualityComparer<T>.Default.Equals(prop, value))
            {
                prop = value;
                OnPropertyChanged(callerName);
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
