/*
 * Describes one database column for the search UI. The user-editable flags Search, Select and
 * UsePhonetic raise PropertyChanged when they change, while schema facts such as type, length, key
 * and permission markers have internal setters. Copy clones a column by reflection. The file also
 * defines serializable permission settings and RelationModel, which links a master table and
 * column to a detail table and column under a fresh Guid.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace braraVio.Search.Model
{
    [DebuggerDisplay("{Name} r:{CanRead}")]
    public class ColumnModel : INotifyPropertyChanged
    {
        private bool _search = false;
        private bool _select = false;
        private bool _usePhonetic = false;

        /// <summary>
        /// Search, Select and UsePhonetic all skip unchanged values, so bindings get no redundant
        /// notifications.
        /// </summary>
        public bool Search
        {
            get { return _search; }
            set
            {
                if (value == _search)
                {
                    return;
                }
                _search = value;
                OnPropertyChanged();
            }
        }

        public bool Select
        {
            get { return _select; }
            set
            {
                if (value == _select)
                {
                    return;
                }
                _select = value;
                OnPropertyChanged();
            }
        }

        public bool UsePhonetic
        {
            get { return _usePhonetic; }
            set
            {
                if (value == _usePhonetic)
                {
                    return;
                }
                _usePhonetic = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// GetProperties returns the public properties, and SetMethod also finds their internal
        /// setters, so the schema facts are copied as well. The computed IsLargeField and
        /// CanUsePhonetic have no setter and are skipped. PropertyChanged subscribers are not
        /// carried over, because events are not properties.
        /// </summary>
        public ColumnModel Copy()
        {
            ColumnModel c = new ColumnModel();
            foreach (PropertyInfo p in typeof(ColumnModel).GetProperties())
            {
                if (p.SetMethod != null)
                {
                    p.SetValue(c, p.GetValue(this));
                }
            }
            return c;
        }


        /// <summary>
        /// The bound is strict: a MaxLenght of 300 gives false and 301 gives true.
        /// </summary>
        public bool IsLargeField { get { return MaxLenght > 300; } }

        public string Name { get; internal set; }
        public string Table { get; internal set; }

        public string TypeString { get; internal set; }
        public SQLFieldType Type { get; internal set; }
        public bool IsUnique { get; internal set; }

        /// <summary>
        /// Kennzeichnet ob für diese Spalte ein Fulltextindex vorhanden ist.
        /// </summary>
        public bool HasFullTextIndex { get; internal set; }

        public bool CanRead { get; internal set; }
        public bool CanWrite { get; internal set; }

        public bool IsDocumentColumn { get; internal set; }

        public bool IsOrgGroupPermissionColumn { get; internal set; }

        public bool IsOrgUserPermissionColumn { get; internal set; }

        public bool IsHiddenColumn { get; internal set; }

        public bool IsPrimaryKey { get; internal set; }

        public int MaxLenght { get; internal set; }

        /// <summary>
        /// Only Text columns qualify, which includes String because it has the same enum value, and
        /// only with MaxLenght below 50: 49 qualifies, 50 does not.
        /// </summary>
        public bool CanUsePhonetic { get { return this.Type == SQLFieldType.Text && MaxLenght < 50; } }

        public event PropertyChangedEventHandler PropertyChanged;

        public void OnPropertyChanged([CallerMemberName] string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

    }

    [Serializable]
    public class PermissionsConfig
    {
        public List<string> ExcludedTables { get; set; } = new List<string>();

        public Dictionary<string, List<ColumnPermission>> FieldConfig { get; set; } = new Dictionary<string, List<ColumnPermission>>();
    }

    [Serializable]
    public class ColumnPermission
    {
        public string Name { get; set; }
        public bool Exclude { get; set; }
        public bool DisplayMember { get; set; }
        /// <summary>
        /// Groups has no initializer, so it is null unless it is assigned or deserialized.
        /// </summary>
        public List<string> Groups { get; set; }
    }

    public class RelationModel
    {
        public Guid Id { get; private set; }
        public TableModel MasterTable { get; set; }
        public TableModel DetailTable { get; set; }
        public ColumnModel MasterColumn { get; set; }
        public ColumnModel DetailColumn { get; set; }

        /// <summary>
        /// Each instance gets a new Guid at construction, and the private setter keeps outside code
        /// from replacing it.
        /// </summary>
        public RelationModel()
        {
            Id = Guid.NewGuid();
        }
    }
}
