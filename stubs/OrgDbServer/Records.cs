// Stand-in for the OrgDb server's record work beyond the cursor (Tables.cs): one table object per
// session and table, the default record and the edit buffer it fills, field values typed by the
// field's declared type, GetValues, master/detail relations and the current user's marks.
//   A relation with index attributes ties a detail to its master:
//     <relation name="R" master="Adressen" detail="Adressmerkmale" masterIndex="ID" detailIndex="AdresseID"/>
//   The detail then shows only the records whose detail index field holds the key of the master's
//   current record; finding a detail record outside them moves the master to its record (the
//   server "fixes the relations"); a new detail record takes the master's key.
//   A field with counter="true" gets the next number on Insert when it is empty: one above the
//   highest number ever handed out or deleted, which the field keeps (last="7"), or held by a record.
//   A record marked by users lists them: <record oid="..." marks="ADMIN">.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    public partial class DatabaseClass
    {
        // The real server hands out one table object per session and table: its cursor, active
        // index and edit buffer stay while the caller fetches the table again by name.
        private readonly Dictionary<string, TableImpl> _tableObjects = new Dictionary<string, TableImpl>(StringComparer.OrdinalIgnoreCase);
        internal string UserName => _user.Name;
        internal Tenant ActiveTenant;
        internal bool ShowRecordsForAllTenants;

        internal TableImpl TableOf(TablesImpl tables, XElement element)
        {
            var name = (string)element.Attribute("name");
            if (!_tableObjects.TryGetValue(name, out var table)) _tableObjects[name] = table = new TableImpl(this, tables, element);
            return table;
        }

        // No licence is held, so the database has no licence type: the value is none of the enum's.
        public OrgDbLicenseEnum LicenseType => (OrgDbLicenseEnum)(-1);
    }

    internal sealed partial class TablesImpl
    {
        // A database without tenants still stands on one, its own (no name, SQL cookie 0): the
        // callers read the active tenant's name and cookie unchecked and count one tenant as none.
        Tenant Tables.get_ActiveTenant() => _db.ActiveTenant ?? _db.Tenants.Cast<Tenant>().FirstOrDefault()
            ?? new TenantImpl(_db.Tenants, new XElement("tenants", new XElement("tenant", new XAttribute("name", ""))).Element("tenant"));
        void Tables.set_ActiveTenant(object ppTenant) => _db.ActiveTenant = (Tenant)ppTenant;
        public bool ShowRecordsForAllTenants { get => _db.ShowRecordsForAllTenants; set => _db.ShowRecordsForAllTenants = value; }
    }

    internal sealed partial class TableImpl
    {
        private bool _showMarked = true, _showNotMarked = true;

        // The table's element, found again by name after a rollback has replaced the file's content.
        internal XElement Element
        {
            get
            {
                if (_element.Parent?.Parent != Db.File.Root)
                    _element = OrgDbFile.Named(Db.File.Section("tables"), "table", (string)_element.Attribute("name")) ?? _element;
                return _element;
            }
        }

        // The master relation with keys: the first one in which this table is the detail.
        private XElement KeyedMasterRelation => Db.File.Section("relations").Elements("relation").FirstOrDefault(r =>
            string.Equals((string)r.Attribute("detail"), Name, StringComparison.OrdinalIgnoreCase) && r.Attribute("masterIndex") != null && r.Attribute("detailIndex") != null);

        private TableImpl TableNamed(string name) => (TableImpl)Db.Tables[name];
        public Table ActiveMaster => KeyedMasterRelation == null ? null : TableNamed((string)KeyedMasterRelation.Attribute("master"));
        public Table PrimaryMaster => ActiveMaster;
        public bool CanRead => true;

        private bool IsMarked(XElement record) => ((string)record.Attribute("marks") ?? "").Split(' ').Contains(Db.UserName, StringComparer.OrdinalIgnoreCase);

        // A record is shown when it belongs to the master's current record and the mark filter lets it through.
        internal bool IsVisible(XElement record) => (IsMarked(record) ? _showMarked : _showNotMarked) && IsRelated(record);

        private bool IsRelated(XElement record)
        {
            var relation = KeyedMasterRelation;
            if (relation == null) return true;
            var master = TableNamed((string)relation.Attribute("master"));
            var masterRecord = master.Eof ? null : master.Current;
            return masterRecord != null && string.Equals(
                Convert.ToString(ValueOf(record, IndexField((string)relation.Attribute("detailIndex"))), CultureInfo.InvariantCulture),
                Convert.ToString(ValueOf(masterRecord, master.IndexField((string)relation.Attribute("masterIndex"))), CultureInfo.InvariantCulture),
                StringComparison.OrdinalIgnoreCase);
        }

        // A record found outside the related ones: the master moves to its record, and so on upwards.
        private bool FixRelations(Func<XElement, bool> match)
        {
            var record = Element.Elements("record").FirstOrDefault(match);
            var relation = KeyedMasterRelation;
            if (record == null || relation == null) return false;
            var master = TableNamed((string)relation.Attribute("master"));
            var key = Convert.ToString(ValueOf(record, IndexField((string)relation.Attribute("detailIndex"))), CultureInfo.InvariantCulture);
            var keyField = master.IndexField((string)relation.Attribute("masterIndex"));
            var masterRecord = master.Element.Elements("record").FirstOrDefault(r => string.Equals(Convert.ToString(ValueOf(r, keyField), CultureInfo.InvariantCulture), key, StringComparison.OrdinalIgnoreCase));
            return masterRecord != null && master.FindOid((string)masterRecord.Attribute("oid"));
        }

        // Insert stores the edit buffer (or a copy of the current record) as a new record and makes it current.
        private void InsertBuffer()
        {
            var record = new XElement(Buffer ?? new XElement("record"));
            record.SetAttributeValue("oid", Guid.NewGuid().ToString("N"));
            record.SetAttributeValue("marks", null);
            var relation = KeyedMasterRelation;
            if (relation != null)
            {
                var master = TableNamed((string)relation.Attribute("master"));
                if (!master.Eof) SetCell(record, IndexField((string)relation.Attribute("detailIndex")), ValueOf(master.Current, master.IndexField((string)relation.Attribute("masterIndex"))));
            }
            foreach (var counter in Element.Elements("field").Where(f => (bool?)f.Attribute("counter") == true))
            {
                var name = (string)counter.Attribute("name");
                if (!string.IsNullOrEmpty(Convert.ToString(ValueOf(record, name), CultureInfo.InvariantCulture))) continue;
                int next = Math.Max((int?)counter.Attribute("last") ?? 0, Element.Elements("record").Select(r => int.TryParse(Convert.ToString(ValueOf(r, name), CultureInfo.InvariantCulture), out var n) ? n : 0).DefaultIfEmpty(0).Max()) + 1;
                counter.SetAttributeValue("last", next);   // a deleted number is not handed out again
                SetCell(record, name, (string)counter.Attribute("type") == "LONG" ? (object)next : next.ToString(CultureInfo.InvariantCulture));
            }
            FillGuids(record);   // guid="true" fields (TaskManager.cs)
            Buffer = null;
            Element.Add(record);
            Db.File.Changed();
            FindOid((string)record.Attribute("oid"));
        }

        // A deleted record's counter numbers stay handed out (last), so Insert does not give them again.
        private void KeepCounters(XElement record)
        {
            foreach (var counter in Element.Elements("field").Where(f => (bool?)f.Attribute("counter") == true))
                if (int.TryParse(Convert.ToString(ValueOf(record, (string)counter.Attribute("name")), CultureInfo.InvariantCulture), out var n) && n > ((int?)counter.Attribute("last") ?? 0))
                    counter.SetAttributeValue("last", n);
        }

        private static void SetCell(XElement record, string field, object value)
        {
            if (field == null) return;
            var cell = CellOf(record, field);
            if (cell == null) record.Add(cell = new XElement("value", new XAttribute("field", field)));
            OrgDbFile.Write(cell, value);
        }

        // The default record: each field's empty value, in the order of the fields; a counter field
        // has none (not yet numbered), so Insert numbers it whatever its type.
        public Array DefaultRecord => Element.Elements("field").Select(f => (bool?)f.Attribute("counter") == true ? null : FieldImpl.Empty(f)).ToArray();
        public Array get_DefaultRecord(bool bStrict = false) => DefaultRecord;

        // Setting the record opens a new edit buffer with these values, which Insert stores.
        public object Record
        {
            set
            {
                var values = ((Array)value).Cast<object>().ToArray();
                var record = new XElement("record", new XAttribute("oid", Guid.NewGuid().ToString("N")));
                var fields = Element.Elements("field").ToList();
                for (int i = 0; i < fields.Count && i < values.Length; i++)
                    if (values[i] != null) SetCell(record, (string)fields[i].Attribute("name"), values[i]);
                Buffer = record;
                _bufferIsNew = true;
            }
        }

        // The values of the shown records, one column per record: row -2 holds the record's oid,
        // row -1 whether the user marked it, rows 0.. the requested fields.
        public Array GetValues(ref Array ppsaFieldsAndPrqs, int lRecCount = -1, OrgDbGetValuesEnum Options = OrgDbGetValuesEnum.ORGDB_GETVALUES_NORMAL, object varPrqCondition = null)
        {
            lock (Db.File) return ReadValues(ppsaFieldsAndPrqs, lRecCount, varPrqCondition);   // one reader of the file at a time (Expressions.cs)
        }

        private Array ReadValues(Array ppsaFieldsAndPrqs, int lRecCount, object varPrqCondition)
        {
            var fields = ppsaFieldsAndPrqs.Cast<object>().ToList();   // fields or parser requests (HtmlEMails.cs)
            var records = Records.Where(r => Meets(ConditionRequest(varPrqCondition), r)).ToList();
            var rows = lRecCount < 0 ? records : records.Skip(_position).Take(lRecCount).ToList();
            var values = Array.CreateInstance(typeof(object), new[] { fields.Count + 2, rows.Count }, new[] { -2, 0 });
            for (int i = 0; i < rows.Count; i++)
            {
                values.SetValue((string)rows[i].Attribute("oid"), -2, i);
                values.SetValue(IsMarked(rows[i]), -1, i);
                for (int f = 0; f < fields.Count; f++) values.SetValue(ValueAt(fields[f], rows[i]), f, i);
            }
            return values;
        }

        public void SetShowMarked(bool bShowMarked, OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) { _showMarked = bShowMarked; GoTop(); }
        public void SetShowNotMarked(bool bShowNotMarked, OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL) { _showNotMarked = bShowNotMarked; GoTop(); }
        public int MarkedRecCount => Element.Elements("record").Count(IsMarked);
    }

    internal sealed partial class FieldImpl
    {
        // A stored value without a type, or no value, is read as the field's declared type says;
        // an empty date is the OLE zero date, as the server returns it; a document is the document.
        internal object CellValue(XElement record)
        {
            if (DocumentIn(record) is DocumentImpl document) return document;
            var value = TableImpl.ValueOf(record, Name);
            var type = (string)_element.Attribute("type");
            if (value == null || (value is string blank && blank.Length == 0 && type != null && type.ToUpperInvariant() != "BSTR")) return Empty(_element);
            if (!(value is string text) || type == null) return value;
            switch (type.ToUpperInvariant())
            {
                case "LONG": return int.Parse(text, CultureInfo.InvariantCulture);
                case "DOUBLE": return double.Parse(text, CultureInfo.InvariantCulture);
                case "BOOL": return bool.Parse(text);
                case "DATE": return DateTime.Parse(text, CultureInfo.InvariantCulture);
                default: return value;
            }
        }

        internal static object Empty(XElement field)
        {
            switch (((string)field.Attribute("type"))?.ToUpperInvariant())
            {
                case "BSTR": return "";
                case "LONG": return 0;
                case "DOUBLE": return 0.0;
                case "BOOL": return false;
                case "DATE": return DateTime.FromOADate(0);
                default: return null;
            }
        }
    }

    internal sealed partial class RelatedRelationsImpl
    {
        public Relation this[object varItem] => varItem is int i ? Items.Cast<XElement>().Select(r => (Relation)new RelationImpl(_db, r)).ElementAt(i)
            : new RelationImpl(_db, Items.First(r => string.Equals((string)r.Attribute("name"), Convert.ToString(varItem, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)));
    }

    internal sealed partial class RelationImpl
    {
        public Index MasterIndex => MasterTable.Indexes[(string)_e.Attribute("masterIndex")];
        public Index DetailIndex => DetailTable.Indexes[(string)_e.Attribute("detailIndex")];
    }

    internal sealed partial class UserImpl
    {
        public string FullName { get => (string)_e.Attribute("title") ?? ""; set { _e.SetAttributeValue("title", value); _db.File.Changed(); } }
    }

    internal sealed partial class TenantImpl
    {
        // The tenant's number in the SQL tables: its place among the tenants.
        public int SqlCookie => _e.Parent.Elements("tenant").ToList().IndexOf(_e);
    }
}
