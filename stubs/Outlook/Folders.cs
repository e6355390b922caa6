// Stand-in for Outlook's folders (MAPIFolder, Folder, Folders), their item collections (Items) and
// the table view of a folder (Table, Columns): all answer from the items held in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Office.Interop.Outlook
{
    public class MAPIFolder
    {
        internal MAPIFolder(Store store, Folder parent, string name, OlItemType defaultItemType)
        {
            Store = store;
            ParentFolder = parent;
            Name = name;
            DefaultItemType = defaultItemType;
            EntryID = Guid.NewGuid().ToString("N").ToUpperInvariant();
            Items = new Items((Folder)this);
            Folders = new Folders((Folder)this, new List<Folder>());
        }

        internal Folder ParentFolder { get; }
        public Store Store { get; }
        public string Name { get; set; }
        public string EntryID { get; }
        public string StoreID => Store.StoreID;
        public OlItemType DefaultItemType { get; }
        public dynamic Parent => (object)ParentFolder ?? Store.Session;
        public Items Items { get; }
        public Folders Folders { get; }
        public UserDefinedProperties UserDefinedProperties { get; } = new UserDefinedProperties();
        public NameSpace Session => Store.Session;
        public Application Application => new ApplicationClass();

        /// <summary>A table of the folder's items that pass the filter (Jet "[Start] >= '...'" or DASL "@SQL=...").</summary>
        public Table GetTable(object Filter = null, object TableContents = null)
            => new Table(Items.All.Where(ItemFilter.Parse(Filter as string)).ToList());
    }

    public class Folder : MAPIFolder
    {
        internal Folder(Store store, Folder parent, string name, OlItemType defaultItemType) : base(store, parent, name, defaultItemType) { }
    }

    public class Folders : IEnumerable
    {
        private readonly Folder _owner;
        private readonly List<Folder> _folders;
        internal Folders(Folder owner, List<Folder> folders) { _owner = owner; _folders = folders; }

        public int Count => _folders.Count;
        /// <summary>
        /// A name that no subfolder has gives null in this stub, unlike Outlook, which throws.
        /// </summary>
        public MAPIFolder this[object Index] => Index is int i ? _folders[i - 1] : _folders.FirstOrDefault(f => string.Equals(f.Name, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase));
        public IEnumerator GetEnumerator() => _folders.ToList().GetEnumerator();

        /// <summary>
        /// A name that a sibling folder already has is added again here, while Outlook refuses it
        /// with an error.
        /// </summary>
        public MAPIFolder Add(string Name, object Type = null)
        {
            var itemType = Type is OlDefaultFolders kind ? OlItemTypes.ItemTypeOf(kind) : Type is OlItemType t ? t : _owner?.DefaultItemType ?? OlItemType.olMailItem;
            var folder = new Folder(_owner.Store, _owner, Name, itemType);
            _folders.Add(folder);
            return folder;
        }
    }

    /// <summary>The saved items of a folder.</summary>
    public class Items : IEnumerable
    {
        private readonly Folder _folder;
        private readonly List<OutlookItem> _items;
        private IEnumerator<OutlookItem> _found;

        internal Items(Folder folder, List<OutlookItem> items = null) { _folder = folder; _items = items ?? new List<OutlookItem>(); }

        /// <summary>
        /// Outlook takes calls one after the other, from whichever thread: each read (a copy) and each
        /// change of the item list is done under the list's lock.
        /// </summary>
        internal List<OutlookItem> All { get { lock (_items) return _items.ToList(); } }
        internal void Change(Action<List<OutlookItem>> change) { lock (_items) change(_items); }
        public int Count { get { lock (_items) return _items.Count; } }
        public dynamic this[object Index] { get { lock (_items) return Index is int i ? _items[i - 1] : _items.FirstOrDefault(x => string.Equals(x.Subject, Convert.ToString(Index), StringComparison.OrdinalIgnoreCase)); } }
        public IEnumerator GetEnumerator() => All.GetEnumerator();

        /// <summary>A new item of the folder: it belongs to the folder once it is saved.</summary>
        public dynamic Add(object Type = null)
            => OutlookItem.Create(Type is OlItemType t ? t : Type is string messageClass ? OlItemTypes.ItemTypeOf(messageClass) : _folder.DefaultItemType, _folder);

        public dynamic Find(string Filter)
        {
            lock (_items)
            {
                _found = _items.Where(ItemFilter.Parse(Filter)).ToList().GetEnumerator();
                return FindNext();
            }
        }

        public dynamic FindNext() { lock (_items) return _found != null && _found.MoveNext() ? _found.Current : null; }

    }

    /// <summary>A table view of items: the columns are item properties (built-in, user or DASL names).</summary>
    public class Table
    {
        private readonly List<OutlookItem> _rows;
        private int _position;

        internal Table(List<OutlookItem> rows)
        {
            _rows = rows;
            Columns = new Columns();
            foreach (var name in new[] { "EntryID", "Subject", "CreationTime", "LastModificationTime", "MessageClass" }) Columns.Add(name);
        }

        public Columns Columns { get; }
        public int GetRowCount() => _rows.Count;

        /// <summary>Up to MaxRows rows from the current position, one column per table column.</summary>
        public dynamic GetArray(int MaxRows)
        {
            var count = Math.Min(MaxRows, _rows.Count - _position);
            var names = Columns.Names;
            var array = new object[count, names.Count];
            for (var r = 0; r < count; r++, _position++)
                for (var c = 0; c < names.Count; c++)
                    array[r, c] = _rows[_position].GetValueByName(names[c]);
            return array;
        }
    }

    public class Columns : IEnumerable
    {
        internal readonly List<string> Names = new List<string>();
        public int Count => Names.Count;
        /// <summary>
        /// Any name is accepted in this stub; Outlook rejects some properties, such as Body, when
        /// they are added as table columns.
        /// </summary>
        public Column Add(string Name) { Names.Add(Name); return new Column(Name); }
        public void RemoveAll() => Names.Clear();
        public Column this[object Index] => new Column(Index is int i ? Names[i - 1] : Convert.ToString(Index));
        public IEnumerator GetEnumerator() => Names.Select(n => new Column(n)).ToList().GetEnumerator();
    }

    public class Column
    {
        internal Column(string name) { Name = name; }
        public string Name { get; }
    }

    /// <summary>The fields a folder defines for its items' user properties.</summary>
    public class UserDefinedProperties : IEnumerable
    {
        private readonly List<UserDefinedProperty> _properties = new List<UserDefinedProperty>();
        public int Count => _properties.Count;
        /// <summary>
        /// DisplayFormat and Formula are ignored in this stub; Outlook applies them to the new
        /// field.
        /// </summary>
        public UserDefinedProperty Add(string Name, OlUserPropertyType Type, object DisplayFormat = null, object Formula = null)
        {
            var property = new UserDefinedProperty(Name, Type);
            _properties.Add(property);
            return property;
        }
        public UserDefinedProperty Find(string Name) => _properties.FirstOrDefault(p => string.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase));
        public IEnumerator GetEnumerator() => _properties.ToList().GetEnumerator();
    }

    public class UserDefinedProperty
    {
        internal UserDefinedProperty(string name, OlUserPropertyType type) { Name = name; Type = type; }
        public string Name { get; }
        public OlUserPropertyType Type { get; }
    }
}
