/*
 * Provides the change notification and modification tracking that the entities share. Property
 * setters call SetPropertyValue, which stores a value only if it differs, sets IsModified only
 * while IsEntryTracked is on, and raises PropertyChanged unless notifications are suspended.
 * SuspendPropertyChanged and ResumePropertyChanged bracket bulk updates such as JSON population.
 */
using System.ComponentModel;
using System.Runtime.CompilerServices;
using Newtonsoft.Json;

namespace braraVio.Data.Shared
{
    public class DataEntityBehavior
    {
        private bool _isPropertyChangedSuspended;
        protected bool _isModified;
        private event PropertyChangedEventHandler _propertyChanged;

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                _propertyChanged += value;
            }
            remove
            {
                _propertyChanged -= value;
            }
        }

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            // While suspended, events are dropped rather than queued, so listeners never learn of
            // those changes.
            if (_isPropertyChangedSuspended) return;
            _propertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        [JsonIgnore]
        public virtual bool IsEntryTracked { get; set; }

        [JsonIgnore]
        public virtual bool IsModified
        {
            get { return _isModified; }
            set
            {
                // While the entry is untracked, both true and false writes are ignored;
                // ClearIsModified bypasses this guard.
                if (!IsEntryTracked) return;
                _isModified = value;
            }
        }

        [JsonIgnore]
        public virtual bool IsValid
        {
            get { return true; }
        }


        public virtual void ClearIsModified()
        {
            _isModified = false;
        }

        public virtual void ResumePropertyChanged()
        {
            _isPropertyChangedSuspended = false;
        }

        protected virtual void SetPropertyValue<T>(ref T target, T value, [CallerMemberName] string name = null)
        {
            // If both values are null, nothing happens. If the old value is null and the new one
            // is not, it is stored. Otherwise Equals decides, so setting 5 over 5 returns without
            // an event.
            if (target == null)
            {
                if (value == null)
                    return;
            }
            else if (target.Equals(value))
            {
                return;
            }

            target = value;
            if (IsEntryTracked)
            {
                IsModified = true;
            }
            OnPropertyChanged(name);
        }

        public virtual bool SuspendPropertyChanged()
        {
            // Returns the previous flag so the caller can tell whether notifications were already
            // suspended; ResumePropertyChanged always clears the flag.
            bool oldValue = _isPropertyChangedSuspended;
            _isPropertyChangedSuspended = true;
            return oldValue;
        }
    }
}
