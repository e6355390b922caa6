/*
 * Represents one filter entry made of a table, group, attribute and value that a view can bind to.
 * Only IsNecessary and IsUseless raise PropertyChanged, and only when their value actually
 * changes. The other properties are plain auto-properties that notify no one. Equals decides when
 * two entries count as the same filter.
 */
using System;
using System.ComponentModel;

namespace braraVio.CRM.AttributeFilterWizard.Model
{
    public class AttributeFilter : IEquatable<AttributeFilter>, INotifyPropertyChanged
    {
        private bool _isNecessary;
        private bool _isUseless;

        public string Table { get; set; }
        public string Group { get; set; }
        public string Attribute { get; set; }
        public string Value { get; set; }
        public int Count { get; set; }
        public bool IsValid { get; set; }
        public bool IsRemoved { get; set; } // zur Vormerkung einer Löschung

        public bool IsNecessary
        {
            get { return _isNecessary; }
            set
            {
                if (value != _isNecessary)
                {
                    _isNecessary = value;
                    OnPropertyChanged("IsNecessary");
                }
            }
        }
        public bool IsUseless
        {
            get { return _isUseless; }
            set
            {
                if (value != _isUseless)
                {
                    _isUseless = value;
                    OnPropertyChanged("IsUseless");
                }
            }
        }

        public string AttributeTable { get; set; }

        public NodeViewModel NodeItem { get; set; }

        public bool Equals(AttributeFilter other)
        {
            if (other == null)
            {
                return false;
            }

            // Because && binds tighter than ||, this is true in two cases. Either Table, Group and
            // Attribute match and this entry has an empty Value and is not marked removed,
            // whatever the other's Value is, or all of Table, Group, Attribute, Value and IsValid
            // match. Only this instance's Value and IsRemoved are checked, so a.Equals(b) can
            // differ from b.Equals(a).
            return this.Table == other.Table && this.Group == other.Group && this.Attribute == other.Attribute && (string.IsNullOrEmpty(this.Value) && !this.IsRemoved) || (this.Table == other.Table && this.Group == other.Group && this.Attribute == other.Attribute && this.Value == other.Value && this.IsValid == other.IsValid);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
