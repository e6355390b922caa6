// Stand-in for the OrgDb tables, table, fields, field, indexes and index objects: a table of the
// XML database file with its records, a cursor that follows the active index, and an edit buffer
// that Insert stores as a new record and Write stores in the current one.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class TablesImpl : Tables
    {
        private readonly DatabaseClass _db;
        public TablesImpl(DatabaseClass db) { _db = db; }
        private IEnumerable<XElement> Items => _db.File.Section("tables").Elements("table");
        public int Count => Items.Count();
        public IEnumerator GetEnumerator() => Items.Select(t => (Table)_db.TableOf(this, t)).ToList().GetEnumerator();
        public Database Parent => _db;
        public bool IsItem(object varItem) => OrgDbFile.Named(_db.File.Section("tables"), "table", varItem) != null;
        public Table this[object varItem] => _db.TableOf(this, OrgDbFile.Named(_db.File.Section("tables"), "table", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown table: " + varItem));
    }

    internal sealed partial class TableImpl : Table
    {
        internal readonly DatabaseClass Db;
        private readonly TablesImpl _parent;
        private XElement _element;   // Element (Records.cs) finds it again after a rollback
        private int _position;
        internal XElement Buffer;   // record being edited, not yet written
        private bool _bufferIsNew;
        internal string ActiveIndexName;

        public TableImpl(DatabaseClass db, TablesImpl parent, XElement element) { Db = db; _parent = parent; _element = element; }

        internal List<XElement> Records
        {
            get
            {
                var records = Element.Elements("record").Where(IsVisible).ToList();
                var key = IndexExpression(ActiveIndexName);   // a field or an expression (TaskManager.cs)
                return key == null ? records : records.OrderBy(r => IndexKey(r, ActiveIndexName), StringComparer.OrdinalIgnoreCase).ToList();
            }
        }

        internal string IndexField(string index) => index == null ? null : (string)OrgDbFile.Named(Element, "index", index)?.Attribute("field");
        internal static object ValueOf(XElement record, string field) => OrgDbFile.Read(CellOf(record, field));
        internal static XElement CellOf(XElement record, string field) => record?.Elements("value").FirstOrDefault(v => string.Equals((string)v.Attribute("field"), field, StringComparison.OrdinalIgnoreCase));
        internal XElement Current => Evaluated ?? Buffer ?? Records.ElementAtOrDefault(_position);

        public Tables Parent => _parent;
        public string get_DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => Name;
        public string Name { get => (string)Element.Attribute("name"); set { Element.SetAttributeValue("name", value); Db.File.Changed(); } }
        public Fields Fields => new FieldsImpl(this);
        public Indexes Indexes => new IndexesImpl(this);
        public Properties Properties => new PropertiesImpl(Db.File, Section("properties"));
        internal XElement Section(string name) { var e = Element.Element(name); if (e == null) Element.AddFirst(e = new XElement(name)); return e; }
        public int RecCount => Element.Elements("record").Count();
        public bool Eof => Buffer == null && _position >= Records.Count;
        public string RecordOid { get => Eof ? "" : (string)Current.Attribute("oid"); set => FindOid(value); }

        public void GoTop(OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) { Buffer = null; _position = 0; NotifySelection(); }
        public void GoBottom(OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) { Buffer = null; _position = Math.Max(0, Records.Count - 1); NotifySelection(); }
        public void Skip(int lRecs = 1, OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) { Buffer = null; _position = Math.Max(0, Math.Min(Records.Count, _position + lRecs)); NotifySelection(); }

        // Find looks the key up in the active index, FindOid by record oid; both stay put when nothing matches.
        public bool Find(object varKey, OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL)
        {
            if (IndexExpression(ActiveIndexName) == null) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "No active index on table " + Name);
            return MoveTo(r => string.Equals(IndexKey(r, ActiveIndexName), Convert.ToString(varKey, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase))
                || ((Nav & OrgDbNavEnum.ORGDB_NAV_NOEOF) != 0 && FindNext(varKey));   // WebClient.cs
        }

        public bool FindOid(string bstrOid, OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) => MoveTo(r => SameOid((string)r.Attribute("oid"), bstrOid));

        private bool MoveTo(Func<XElement, bool> match)
        {
            var index = Records.FindIndex(r => match(r));
            if (index < 0 && FixRelations(match)) index = Records.FindIndex(r => match(r));
            if (index < 0) return false;
            Buffer = null;
            _position = index;
            NotifySelection();
            return true;
        }

        public void Insert(OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) => InsertBuffer();

        internal XElement Edit()
        {
            if (Buffer == null)
            {
                if (Eof) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "No current record in table " + Name);
                Buffer = new XElement(Current);
                _bufferIsNew = false;
            }
            return Buffer;
        }

        public void Write(OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL)
        {
            if (Buffer == null) return;
            var oid = (string)Buffer.Attribute("oid");
            if (_bufferIsNew) Element.Add(Buffer);
            else Element.Elements("record").First(r => (string)r.Attribute("oid") == oid).ReplaceWith(Buffer);
            Buffer = null;
            Db.File.Changed();
            FindOid(oid);
        }

        public void Delete(OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL)
        {
            if (Buffer != null && _bufferIsNew) { Buffer = null; return; }
            Buffer = null;
            if (Eof) return;
            KeepCounters(Current);
            Current.Remove();
            Db.File.Changed();
        }

        public RelatedRelations MasterRelations => new RelatedRelationsImpl(Db, Name, "detail");
        public RelatedRelations DetailRelations => new RelatedRelationsImpl(Db, Name, "master");
    }

    internal sealed partial class FieldsImpl : Fields
    {
        internal readonly TableImpl Table;
        public FieldsImpl(TableImpl table) { Table = table; }
        private IEnumerable<XElement> Items => Table.Element.Elements("field");
        public int Count => Items.Count();
        public IEnumerator GetEnumerator() => Items.Select(f => (Field)new FieldImpl(this, f)).ToList().GetEnumerator();
        Table Fields.Parent => Table;
        public bool IsItem(object varItem) => OrgDbFile.Named(Table.Element, "field", varItem) != null;
        public Field this[object varItem] => new FieldImpl(this, OrgDbFile.Named(Table.Element, "field", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown field: " + varItem));
    }

    internal sealed partial class FieldImpl : Field
    {
        private readonly FieldsImpl _parent;
        private readonly XElement _element;
        public FieldImpl(FieldsImpl parent, XElement element) { _parent = parent; _element = element; }

        public Fields Parent => _parent;
        public string Name { get => (string)_element.Attribute("name"); set { _element.SetAttributeValue("name", value); _parent.Table.Db.File.Changed(); } }
        public OrgDbFieldTypesEnum Type => Enum.TryParse("ORGDB_FIELDTYPE_" + ((string)_element.Attribute("type") ?? "BSTR").ToUpperInvariant(), out OrgDbFieldTypesEnum t) ? t : OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BSTR;
        public Properties Properties => new PropertiesImpl(_parent.Table.Db.File, _element);

        // The value of this field in the current record; setting it opens the edit buffer that Write stores.
        public object Value
        {
            get => CellValue(_parent.Table.Current);
            set
            {
                var record = _parent.Table.Edit();
                var cell = TableImpl.CellOf(record, Name);
                if (cell == null) record.Add(cell = new XElement("value", new XAttribute("field", Name)));
                if (value is DocumentImpl doc) { cell.SetAttributeValue("type", "document"); cell.SetAttributeValue("name", doc.Name); cell.SetAttributeValue("link", doc.IsLink ? "true" : null); cell.Value = Convert.ToBase64String(doc.Data); Stamp(cell); }
                else OrgDbFile.Write(cell, value);
            }
        }

        // A document stored now is created now (unless the cell held one already) and modified now (TableEvents.cs reads the dates).
        private static void Stamp(XElement cell)
        {
            var now = DateTime.Now.ToString("s", CultureInfo.InvariantCulture);
            cell.SetAttributeValue("created", (string)cell.Attribute("created") ?? now);
            cell.SetAttributeValue("modified", now);
        }

        // A document field holds its document packed in the record: name and base64 content.
        public Document Document => DocumentIn(_parent.Table.Current);

        internal DocumentImpl DocumentIn(XElement record)
        {
            var cell = TableImpl.CellOf(record, Name);
            return cell == null || (string)cell.Attribute("type") != "document" ? null : new DocumentImpl((string)cell.Attribute("name"), Convert.FromBase64String(cell.Value)) { Oid = (string)cell.Attribute("oid"), Owner = this, Cell = cell };
        }
    }

    internal sealed partial class IndexesImpl : Indexes
    {
        private readonly TableImpl _table;
        public IndexesImpl(TableImpl table) { _table = table; }
        private IEnumerable<XElement> Items => _table.Element.Elements("index");
        public int Count => Items.Count();
        public IEnumerator GetEnumerator() => Items.Select(i => (Index)new IndexImpl(this, (string)i.Attribute("name"))).ToList().GetEnumerator();
        Table Indexes.Parent => _table;
        public bool IsItem(object varItem) => OrgDbFile.Named(_table.Element, "index", varItem) != null;
        public Index this[object varItem] => new IndexImpl(this, (string)(OrgDbFile.Named(_table.Element, "index", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown index: " + varItem)).Attribute("name"));
        // A table always has an active index: the one set last, else its first (the server's default).
        public Index ActiveIndex => (_table.ActiveIndexName ?? (string)Items.FirstOrDefault()?.Attribute("name")) is string name ? new IndexImpl(this, name) : null;
        // An index object (as ActiveIndex returned it) or its name; none (null) restores the records' own order.
        // The current record stays current in the new order.
        public void SetActiveIndex(object varIndex, OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL)
        {
            var current = _table.Eof ? null : (string)_table.Current.Attribute("oid");
            _table.ActiveIndexName = varIndex == null ? null : this[varIndex is Index index ? index.Name : varIndex].Name;
            _table.GoTop();
            if (current != null) _table.FindOid(current);
        }
        public void ActivateDefault(OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) { _table.ActiveIndexName = (string)Items.FirstOrDefault()?.Attribute("name"); _table.GoTop(); }
    }

    internal sealed partial class IndexImpl : Index
    {
        public IndexImpl(Indexes parent, string name) { Parent = parent; Name = name; }
        public Indexes Parent { get; }
        public string Name { get; }
    }
}
