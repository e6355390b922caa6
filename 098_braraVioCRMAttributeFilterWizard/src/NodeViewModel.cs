/*
 * Node of a tree for a view, holding a Parent link and a Children list that the constructor starts
 * empty, so Children is not null unless reassigned. Only IsUsed raises PropertyChanged, and only
 * on a real change. Nothing here keeps Parent and Children consistent with each other.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace braraVio.CRM.AttributeFilterWizard.Model
{
    public class NodeViewModel : IEquatable<NodeViewModel>, INotifyPropertyChanged
    {

        private bool _isUsed;
        public NodeViewModel()
        {
            Children = new List<NodeViewModel>();
        }

        public string Name { get; set; }
        public int Count { get; set; }
        public bool IsValid { get; set; }

        public bool IsObsolete { get; set; }

        public NodeViewModel Parent { get; set; }
        public List<NodeViewModel> Children { get; set; }
        public bool IsExpanded { get; set; } // UI-Eigenschaft
        public bool IsUsed
        {
            get { return _isUsed; }
            set
            {
                if (_isUsed != value)
                {
                    _isUsed = value;
                    OnPropertyChanged("IsUsed");
                }
            }
        }

        public string AttributeTableName { get; set; }

        public bool Equals(NodeViewModel other)
        {
            if (other == null)
            {
                return false;
            }

            // Two nodes are equal when Name and IsValid match. Count, Parent, Children and the
            // other flags are ignored, so same-named nodes in different branches compare equal.
            return this.Name == other.Name && this.IsValid == other.IsValid;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
