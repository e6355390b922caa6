/*
 * Base class for tree nodes that load children lazily through one shared placeholder child. A node
 * created with lazy loading holds only that placeholder; the first time IsExpanded is set, or
 * ChildrenLoaded is set to true, the placeholder is removed and the subclass's LoadChildren fills
 * Children. Expanding a node also expands every ancestor. Property changes are raised for
 * IsExpanded and ChildrenLoaded, and FirstExpand fires after a load started through IsExpanded.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace braraVio.CRM.Attributes.Gui.ViewModel
{
    public class TreeViewItemViewModel : INotifyPropertyChanged
    {
        #region Data
        /// <summary>
        /// One placeholder is shared by all nodes; HasDummyChild compares by reference, so a node
        /// counts as unloaded only while this instance is its sole child.
        /// </summary>
        private static readonly TreeViewItemViewModel DummyChild = new TreeViewItemViewModel();
        private readonly List<TreeViewItemViewModel> _children;
        private readonly TreeViewItemViewModel _parent;
        private bool _isExpanded;
        private bool? _isEnabled;    // Nullable bool
        private bool _childrenLoaded;
        #endregion
        #region Creation
        protected TreeViewItemViewModel(TreeViewItemViewModel parent, bool lazyLoadChildren)
        {
            _parent = parent;

            _children = new List<TreeViewItemViewModel>();
            if (lazyLoadChildren)
                _children.Add(DummyChild);
        }
        // This is used to create the DummyChild instance.
        private TreeViewItemViewModel() {}
        #endregion // Creation
        #region Members
        public List<TreeViewItemViewModel> Children => _children;

        public bool HasDummyChild {
            get {
                // The placeholder itself is built with the private constructor, which leaves its
                // child list null, hence this check.
                if (Children == null) return false;
                return Children.Count == 1 && Children[0] == DummyChild;
            }
        }
        public bool IsExpanded {
            get { return _isExpanded; }
            // Loading depends only on the placeholder still being there, so even setting false on
            // an unloaded node, or setting an unchanged value, loads its children.
            set {
                if (value != _isExpanded)
                {
                    _isExpanded = value;
                    InvokePropertyChanged(nameof(IsExpanded));
                }
                // Expand all the way up to the root.
                if (_isExpanded && _parent != null) _parent.IsExpanded = true;
                // Lazy load the child items, if necessary.
                if (HasDummyChild)
                {
                    // Removing the placeholder first lets LoadChildren just add to Children
                    // without clearing it.
                    Children.Remove(DummyChild);
                    LoadChildren();
                    // FirstExpand is only raised on this path, not when loading happens through
                    // ChildrenLoaded.
                    if (FirstExpand != null) FirstExpand(this, EventArgs.Empty);
                }
            }
        }
        public bool ChildrenLoaded {
            get { return _childrenLoaded; }
            // Setting false does nothing, and true only acts while the placeholder is present;
            // after a load through IsExpanded the flag stays false and later sets are ignored.
            set {
                if(_childrenLoaded == false)
                {
                    if (HasDummyChild)
                    {
                        if(value)
                        {
                            Children.Remove(DummyChild);
                            LoadChildren();
                            _childrenLoaded = true;
                            InvokePropertyChanged(nameof(ChildrenLoaded));
                        }
                    }
                }
            }
        }
        public bool IsEnabled {
            // A value that was never set counts as enabled.
            get { return !_isEnabled.HasValue || _isEnabled.Value; }
            set { _isEnabled = value; }
        }
        /// <summary>
        /// Subclasses copy this from their model object when constructed.
        /// </summary>
        public bool IsInSet { get; protected set; }
        #endregion
        #region Presentation Members
        // Lazy load the child items, if necessary.
        protected virtual void LoadChildren() {}
        public TreeViewItemViewModel Parent => _parent;
        #endregion
        #region INotifyPropertyChanged Members
        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void InvokePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
        public event EventHandler<EventArgs> FirstExpand;
    }
}
