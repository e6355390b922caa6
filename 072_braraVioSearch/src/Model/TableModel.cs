/*
 * Describes a database table for the search UI: its columns, its read and write rights, and the
 * Search and IsFavorite flags, which raise PropertyChanged on change. UserColumns filters out
 * internal "__Org_" columns. Copy duplicates each column as well, so a copy can be edited without
 * touching the source.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace braraVio.Search.Model
{
    [DebuggerDisplay("{Name} r:{CanRead}")]
    public class TableModel : INotifyPropertyChanged
    {
        private bool _search = false;
        public string Name { get; set; }
        public SmartCollection<ColumnModel> Columns { get; private set; } = new SmartCollection<ColumnModel>();

        public IList UserColumns
        {
            get
            {
                // Columns without the "__Org_" prefix are always kept, and prefixed ones only when
                // they are flagged as group or user permission or hidden. For example, "__Org_X"
                // with none of those flags is dropped. Each call builds a new list.
                return Columns.Where(column => ((column.Name.StartsWith("__Org_") && (column.IsOrgGroupPermissionColumn || column.IsOrgUserPermissionColumn || column.IsHiddenColumn)) || !column.Name.StartsWith("__Org_"))).ToList();
            }
        }

        public bool CanRead { get; internal set; }
        public bool CanWrite { get; internal set; }
        private bool _isFavorite;

        public bool IsFavorite
        {
            get { return _isFavorite; }
            set
            {
                if (value == _isFavorite)
                {
                    return;
                }
                _isFavorite = value;
                OnPropertyChanged();
            }
        }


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

        /// <summary>
        /// Erstellt eine Kopie der Instanze
        /// </summary>
        /// <returns></returns>
        public TableModel Copy()
        {
            TableModel c = new TableModel();
            // UserColumns has no setter, so SetValue would throw on it. Columns is skipped so that
            // the copy keeps its own new collection instead of sharing the source's. Reflection
            // still reaches the internal setters of CanRead and CanWrite.
            foreach (PropertyInfo p in typeof(TableModel).GetProperties())
            {
                if (p.Name != "Columns" && p.Name != "UserColumns")
                {
                    p.SetValue(c, p.GetValue(this));
                }
            }
            // Every column goes through ColumnModel.Copy, so changing a flag on the copy's columns
            // leaves the source table unchanged.
            c.Columns.AddRange(Columns.Select(x => x.Copy()));
            return c;
        }

        /// <summary>
        /// Gibt an ob Eigenschaftswert einer Eigenschaft der Klasse geändert worden ist.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged([CallerMemberName]string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
    }
}
