/*
 * Holds the state behind the main window: a tree of nodes loaded through TreeViewModel, a list of
 * AttributeFilter items built from chosen nodes, counters derived from both, and commands.
 * AddFilterItems turns a node into a filter item by reading its ancestor names and flags the node
 * as used, and UpdateAttributeFilterState reverses this when an item is dropped. The IsUsed flags
 * on nodes and the IsUseless and IsRemoved flags on filter items are the shared state these
 * methods keep in step. Changing ShowExpired rebuilds the tree, and the TreeItems setter then
 * recounts and reapplies IsUsed flags from the current filter.
 */
using log4net;
using braraVio.CRM.AttributeFilterWizard.Model;
using braraVio.CRM.AttributeFilterWizard.UI.Commands;
using braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows;

namespace braraVio.CRM.AttributeFilterWizard.UI.ViewModels
{
    internal class MainViewModel : INotifyPropertyChanged
    {
        private readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private List<NodeViewModel> _treeItems;

        private int _attributeCount;
        private int _nodeCount;
        private int _filterAttributeCount;
        private int _markedCount;
        private bool _showExpired;
        private bool _andCondition;
        private bool _isConditionAvailable;

        /// <summary>
        /// LoadTree runs before FilterItems exists, so on this first load the TreeItems setter
        /// finds FilterItems null and skips MarkUsedNodes.
        /// </summary>
        public MainViewModel()
        {
            // Load tree
            LoadTree();
            // Load filter
            FilterItems = new ObservableCollection<AttributeFilter>();

            // Commands
            MarkRecords = new MarkRecordsCommand(this);
            OpenAboutWindow = new OpenAboutWindowCommand();
            OpenHelpWindow = new OpenHelpWindowCommand();
        }

        public MainViewModel MainModel => this;

        /// <summary>
        /// Builds a fresh TreeViewModel for the current ShowExpired value and takes its Items. Any
        /// exception from the build is treated as fatal: it is logged, shown with its message and
        /// stack trace, and the application is shut down.
        /// </summary>
        private void LoadTree()
        {
            try
            {
                TreeViewModel vm = new TreeViewModel(ShowExpired);

                TreeItems = vm.Items;
                _log.Debug("Attribute Tree loaded.");
            }
            catch (Exception ex)
            {
                _log.Fatal("Attribute tree not loaded. Shut down application.");

                MessageBox.Show(Strings.Error_LoadTreeFailed + Environment.NewLine + ex.Message + Environment.NewLine + ex.StackTrace, Strings.AppTitle,
                                MessageBoxButton.OK, MessageBoxImage.Error);
                Application.Current.Shutdown();
            }
        }

        public List<NodeViewModel> TreeItems
        {
            get { return _treeItems; }
            set
            {
                if (_treeItems != value)
                {
                    _treeItems = value;
                    OnPropertyChanged("TreeItems");

                    // AttributeCount sums Count over the children of the top items, and NodeCount
                    // counts the children one level further down; for example attributes holding 3
                    // and 4 values give a NodeCount of 7.
                    AttributeCount = TreeItems.SelectMany(m => m.Children).Sum(x => x.Count);
                    NodeCount = TreeItems.SelectMany(m => m.Children).SelectMany(n => n.Children).Sum(x => x.Children.Count);

                    // After a reload, filter items are matched by name against the new tree so
                    // that their IsUsed flags are restored.
                    if (FilterItems != null && FilterItems.Count > 0)
                    {
                        MarkUsedNodes();
                    }
                }
            }
        }

        public ObservableCollection<AttributeFilter> FilterItems { get; set; }

        public MarkRecordsCommand MarkRecords { get; set; }
        public OpenAboutWindowCommand OpenAboutWindow { get; set; }
        public OpenHelpWindowCommand OpenHelpWindow { get; set; }

        // number of attributes in the tree (import statistic)
        public int AttributeCount
        {
            get { return _attributeCount; }
            set
            {
                if (_attributeCount != value)
                {
                    _attributeCount = value;
                    OnPropertyChanged("AttributeCount");
                }
            }
        }

        // number of nodes in the tree (import statistic)
        public int NodeCount
        {
            get { return _nodeCount; }
            set
            {
                if (_nodeCount != value)
                {
                    _nodeCount = value;
                    OnPropertyChanged("NodeCount");
                }
            }
        }

        public int FilterAttributeCount
        {
            get { return _filterAttributeCount; }
            set
            {
                if (_filterAttributeCount != value)
                {
                    _filterAttributeCount = value;
                    OnPropertyChanged("FilterAttributeCount");
                }
            }
        }

        public int MarkedCount
        {
            get { return _markedCount; }
            set
            {
                if (value == _markedCount)
                {
                    return;
                }

                _markedCount = value;

                OnPropertyChanged("MarkedCount");
            }
        }

        public bool ShowExpired
        {
            get { return _showExpired; }
            set
            {
                if (_showExpired != value)
                {
                    _showExpired = value;
                    OnPropertyChanged("ShowExpired");

                    // Rebuilds the tree with the new flag; a failure here shuts the application
                    // down as on first load.
                    LoadTree();
                }
            }
        }

        public bool AndCondition
        {
            get
            {
                // Reads false whenever IsConditionAvailable is false, even if true was stored, and
                // the stored value shows again once the condition becomes available.
                return IsConditionAvailable && _andCondition;
            }
            set
            {
                if (_andCondition != value)
                {
                    _andCondition = value;
                    OnPropertyChanged("AndCondition");
                }
            }
        }

        public bool IsConditionAvailable
        {
            get { return _isConditionAvailable; }
            set
            {
                if (_isConditionAvailable != value)
                {
                    _isConditionAvailable = value;
                    OnPropertyChanged("IsConditionAvailable");
                }
            }
        }

        /// <summary>
        /// Accepts only nodes with at least two ancestors, and shallower nodes return without
        /// change. A node with three ancestors yields an item for one value, with its ancestor
        /// names read as Table, Group and Attribute. A node with two ancestors yields an item for a
        /// whole attribute with no Value. Any exception is logged and shown rather than rethrown.
        /// </summary>
        public void AddFilterItems(NodeViewModel nvModel)
        {
            try
            {
                AttributeFilter attribFilter;

                if (nvModel.Parent?.Parent?.Parent != null)
                {
                    attribFilter = new AttributeFilter
                    {
                        Table = nvModel.Parent.Parent.Parent.Name,
                        Group = nvModel.Parent.Parent.Name,
                        Attribute = nvModel.Parent.Name,
                        Value = nvModel.Name,
                        IsValid = nvModel.IsValid,
                        Count = nvModel.Count,
                        AttributeTable = nvModel.AttributeTableName,
                        NodeItem = nvModel
                    };

                    nvModel.IsUsed = true;
                }
                else if (nvModel.Parent?.Parent != null)
                {
                    // Existing items that are equal to this one and carry a Value are flagged
                    // IsUseless below, so a whole-attribute item supersedes value items already
                    // listed; they stay in the list but drop out of FilterAttributeCount.
                    attribFilter = new AttributeFilter
                    {
                        Table = nvModel.Parent.Parent.Name,
                        Group = nvModel.Parent.Name,
                        Attribute = nvModel.Name,
                        Count = nvModel.Count,
                        AttributeTable = nvModel.AttributeTableName,
                        NodeItem = nvModel,
                        IsValid = nvModel.IsValid
                    };

                    // replace equal not empty attributes
                    FilterItems.Where(x => attribFilter.Equals(x) && !string.IsNullOrEmpty(x.Value) ).ToList().ForEach(y => { y.IsUseless = true; });

                    nvModel.IsUsed = true;
                    nvModel.Children.ToList().ForEach(x => { x.IsUsed = true; });
                }
                else
                {
                    return;
                }

                // Containment uses AttributeFilter equality. On a match, the node flags set above
                // stay set, but nothing is added and the counters and condition are not
                // recomputed.
                if (FilterItems.Contains(attribFilter))
                {
                    // full attribute already in filter
                    return;
                }

                FilterItems.Add(attribFilter);

                RefreshFilterAttributeCount();

                CheckAndCondition();
            }
            catch (Exception ex)
            {
                _log.Error(ex.ToString());
                MessageBox.Show(ex.Message + Environment.NewLine + ex.InnerException, Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        /// Sums Count over items not flagged IsUseless; for example a whole-attribute item with
        /// Count 10 plus a superseded value item with Count 3 gives 10, not 13.
        /// </summary>
        public void RefreshFilterAttributeCount()
        {
            // number of attributes in the attribute filter
            FilterAttributeCount = FilterItems.Where(x => !x.IsUseless).Sum(x => x.Count);
        }

        /// <summary>
        /// Called for an item being dropped from the filter, and items flagged IsUseless return at
        /// once. Otherwise, equal items have IsUseless cleared, so superseded value items are
        /// counted again the next time RefreshFilterAttributeCount runs. The item itself is flagged
        /// IsRemoved rather than taken out of the list, and its node and the matching tree nodes
        /// are unmarked.
        /// </summary>
        public void UpdateAttributeFilterState(AttributeFilter attFilterItem)
        {
            // when remove one filter item, update duplicates and mark
            if (attFilterItem.IsUseless)
            {
                // shield against useless backup copies
                return;
            }

            // when remove one filter item, check for duplicates

            var duplicatedItems = FilterItems.Where(x => attFilterItem.Equals(x));
            duplicatedItems.ToList().ForEach(y => { y.IsUseless = false; });

            attFilterItem.IsRemoved = true;
            attFilterItem.NodeItem.IsUsed = false;

            UnmarkRemovedFilterNodes(attFilterItem);
        }

        /// <summary>
        /// Counts distinct Table names among filter items, and more than one makes the AND
        /// condition unavailable. For example tables A, A, B give 2 distinct names and disable it,
        /// while an empty list gives 0 and enables it.
        /// </summary>
        public void CheckAndCondition()
        {
            if (FilterItems.Select(x => x.Table).GroupBy(x => x).Select(x => x.First()).Count() > 1)
            {
                IsConditionAvailable = false;
                return;
            }

            IsConditionAvailable = true;
        }

        /// <summary>
        /// For each filter item, walks the tree by Table name, then by Group name. Items with a
        /// Value look up the attribute node by name and then a child with the same name and
        /// IsValid. Items without a Value look up the attribute node by name and IsValid. The found
        /// node and all its children are marked used, and items that find no node are skipped.
        /// </summary>
        private void MarkUsedNodes()
        {
            foreach (var filterItem in FilterItems)
            {
                NodeViewModel nvm_att = null;
                var nvm_table = TreeItems.Where(t => t.Name == filterItem.Table).FirstOrDefault();

                if (nvm_table != null)
                {
                    var nvm_group = nvm_table.Children.Where(g => g.Name == filterItem.Group).FirstOrDefault();

                    if (nvm_group != null)
                    {
                        if (!string.IsNullOrEmpty(filterItem.Value))
                        {
                            // when value not empty, full attribute (with value) in filter but not in tree
                            if (nvm_group.Children.Where(a => a.Name == filterItem.Attribute).FirstOrDefault() == null)
                            {
                                continue;
                            }

                            nvm_att = nvm_group.Children.Where(a => a.Name == filterItem.Attribute).FirstOrDefault().Children
                                .Where(v => v.Name == filterItem.Value && v.IsValid == filterItem.IsValid).FirstOrDefault();
                        }
                        else
                        {
                            nvm_att = nvm_group.Children.Where(a => a.Name == filterItem.Attribute && a.IsValid == filterItem.IsValid).FirstOrDefault();
                        }

                        if (nvm_att != null)
                        {
                            nvm_att.IsUsed = true;
                            nvm_att.Children.ForEach(x => { x.IsUsed = true; });
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Uses the same name lookup as MarkUsedNodes, returning early at the first level that is
        /// not found.
        /// </summary>
        private void UnmarkRemovedFilterNodes(AttributeFilter filterItem)
        {
            NodeViewModel nvm_att = null;
            var nvm_table = TreeItems.Where(t => t.Name == filterItem.Table).FirstOrDefault();

            if (nvm_table == null)
                return;

            var nvm_group = nvm_table.Children.Where(g => g.Name == filterItem.Group).FirstOrDefault();

            if (nvm_group == null)
                return;

            if (!string.IsNullOrEmpty(filterItem.Value))
            {
                if (nvm_group.Children.Where(a => a.Name == filterItem.Attribute).FirstOrDefault() == null)
                {
                    return;
                }

                nvm_att = nvm_group.Children.Where(a => a.Name == filterItem.Attribute).FirstOrDefault().Children
                    .Where(v => v.Name == filterItem.Value && v.IsValid == filterItem.IsValid).FirstOrDefault();
            }
            else
            {
                nvm_att = nvm_group.Children.Where(a => a.Name == filterItem.Attribute && a.IsValid == filterItem.IsValid).FirstOrDefault();
            }

            if (nvm_att != null)
            {
                nvm_att.IsUsed = false;
                // Each child stays used only while some item that is neither removed nor useless
                // names the same table, group and attribute and that child's value and validity.
                // For example, removing a whole-attribute item while a restored value item for
                // child X remains keeps X marked.
                nvm_att.Children.ForEach(x =>
                {
                    x.IsUsed = FilterItems.Any(f => !f.IsRemoved && !f.IsUseless && f.Table == filterItem.Table && f.Group == filterItem.Group
                                                    && f.Attribute == filterItem.Attribute && f.Value == x.Name && f.IsValid == x.IsValid);
                });
            }
        }

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
