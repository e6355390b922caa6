// Stand-in for the OrgDb members that the parts call beyond the rest of the stand-in, each answered
// from the database file or, where the file holds nothing of it, with the server's empty answer:
//   - the database's title, oid, replica id and minimum password length (root attributes title,
//     oid, replicaId, minPasswordLength), its latest access (the file's last write), its licence
//     string (none: the licence server holds none); SaveAs writes a copy of the file (without the
//     records when asked) and opens it; ResetFieldSqlNames drops the fields' own SQL names; the
//     stand-in keeps no error log and no document index, so clearing and updating them do nothing;
//   - a request's fields (Table.Field, Table->Field, or a bare field of its table), whether it is
//     one field alone and whether it uses a field;
//   - a user's activity as a flag, its permissions by name, its collection;
//   - a table's record oid in 16-byte form, its mark filters, marks set by a condition or cleared,
//     the user's number for the SQL marks (the user's place among the users), the tenants of the
//     current record (<record tenants="Nord Sued">; without: every tenant of the file), added and
//     removed; the visible and related records counted, the marks set to a list of records;
//   - a permission's users (IsPermitted) and Windows descriptor, a relation's SQL join, a new
//     persisted variable;
//   - a packed document's file name, record, text (none), header (none: the stand-in packs no OLE
//     header); it is open in no other session, and a verb shows nothing (no window here).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    public partial class DatabaseClass
    {
        private string RootAttribute(string name) => (string)Db.Root.Attribute(name);
        private void SetRootAttribute(string name, object value) { Db.Root.SetAttributeValue(name, value); Db.Changed(); }

        string _Database.Title { get => RootAttribute("title") ?? ""; set => SetRootAttribute("title", value); }
        string _Database.Oid => RootAttribute("oid");
        string _Database.ReplicaId => RootAttribute("replicaId") ?? "";
        int _Database.MinPasswordLength { get => int.TryParse(RootAttribute("minPasswordLength"), out var length) ? length : 0; set => SetRootAttribute("minPasswordLength", value); }
        DateTime _Database.LatestAccessTime => System.IO.File.GetLastWriteTime(Db.Path);
        string _Database.License => "";
        void _Database.ClearErrorLog() { }

        void _Database.ResetFieldSqlNames()
        {
            foreach (var name in Db.Section("tables").Descendants("field").Attributes("sqlName").ToList()) name.Remove();
            Db.Changed();
        }

        Database _Database.SaveAs(string bstrPath, OrgDbSaveAsEnum Options, string bstrNewAdminUserName, object varsaTablesToSave)
        {
            var copy = new XElement(Db.Root);
            if ((Options & OrgDbSaveAsEnum.OrgDbSaveAsWithoutData) != 0) copy.Descendants("record").Remove();
            new XDocument(copy).Save(bstrPath);
            return new DatabaseClass { File = new OrgDbFile(bstrPath), OpenOptions = OpenOptions, _user = _user };
        }
    }

    internal sealed partial class DocumentsImpl
    {
        void Documents.UpdateDocExtension() { }
        void Documents.UpdateDocText() { }
    }

    internal sealed partial class DocumentImpl
    {
        bool Document.IsOpenInOtherSession => false;
        string Document.PackedFileName => Name;
        string Document.RecordOid => (string)Cell?.Parent?.Attribute("oid");
        string Document.Text => "";
        Array Document.ReadHeader() => new byte[0];
        void Document.DoVerb2(OrgDbStdVerbsEnum VerbId, OrgDbDoVerbEnum Options) { }
    }

    internal sealed partial class ParserRequestImpl
    {
        private IEnumerable<Field> Fields()
        {
            var tables = _parser.Db.Tables;
            foreach (Match m in Regex.Matches(Expression.Replace("->", "."), @"""[^""]*""|'[^']*'|([\p{L}_][\w]*)(?:\.([\p{L}_][\w]*))?"))
            {
                if (m.Groups[2].Success && tables.IsItem(m.Groups[1].Value) && tables[m.Groups[1].Value].Fields.IsItem(m.Groups[2].Value)) yield return tables[m.Groups[1].Value].Fields[m.Groups[2].Value];
                else if (m.Groups[1].Success && !m.Groups[2].Success && Table != null && Table.Fields.IsItem(m.Groups[1].Value)) yield return Table.Fields[m.Groups[1].Value];
            }
        }

        Array ParserRequest.UsedFields => Fields().ToArray();
        bool ParserRequest.OneField => Fields().Count() == 1 && !OrgDbExpression.TryEvaluate(this, Expression.Replace("->", "."), out _);
        bool ParserRequest.this[object varField] => Fields().Any(f => varField is Field field ? f.Name == field.Name && f.Parent.Parent.Name == field.Parent.Parent.Name : string.Equals(f.Name, Convert.ToString(varField, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase));
    }

    internal sealed partial class UserImpl
    {
        bool User.Active { get => ((User)this)[null] != OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PASSIVE; set => ((User)this)[null] = value ? OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT : OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PASSIVE; }
        bool User.get_IsPermitted(object varPermission) => _e.Elements("permission").Any(p => string.Equals((string)p.Attribute("name"), varPermission is Permission permission ? permission.Name : Convert.ToString(varPermission, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase));
        Users User.Parent => _db.Users;
    }

    internal sealed partial class TableImpl
    {
        string _Table._RecordOid => SchemaOid.Raw(RecordOid) ?? RecordOid;
        bool _Table.ShowMarked { get => _showMarked; set => SetShowMarked(value); }
        bool _Table.ShowNotMarked { get => _showNotMarked; set => SetShowNotMarked(value); }
        int _Table.SqlUserMarksCookie => Db.File.Section("users").Elements("user").ToList().FindIndex(u => string.Equals((string)u.Attribute("name"), Db.UserName, StringComparison.OrdinalIgnoreCase));
        void _Table.RepairMarkedRecCount() { }

        void _Table.UnmarkAll()
        {
            foreach (var record in Element.Elements("record").Where(IsMarked).ToList()) SetMark(record, false);
            Db.File.Changed();
        }

        void _Table.MarkCondition(ParserRequest pParserRequest, ref int plMarkedCount)
        {
            foreach (var record in Element.Elements("record").Where(r => !IsMarked(r) && Meets(ConditionRequest(pParserRequest.Expression), r)).ToList())
            {
                SetMark(record, true);
                plMarkedCount++;
            }
            Db.File.Changed();
        }

        PermittedTenants _Table.Tenants => new PermittedTenantsImpl(this, Eof ? null : Current);
        int _Table.VisibleRecCount => Element.Elements("record").Count(IsVisible);
        int _Table.RelatedRecCount => Element.Elements("record").Count(IsRelated);

        // The user's marks become the records named (NORMAL: exactly these), as SetMarkedRecords hands them.
        void _Table.SetMarkedRecords(ref Array ppsaMarkedRecords, OrgDbUserMarksEnum Options, OrgDbNavEnum Nav)
        {
            var oids = ppsaMarkedRecords.Cast<object>().Select(o => Convert.ToString(o, CultureInfo.InvariantCulture)).ToList();
            foreach (var record in Element.Elements("record").ToList()) SetMark(record, oids.Any(oid => SameOid((string)record.Attribute("oid"), oid)));
            Db.File.Changed();
        }
    }

    // The tenants of a record (<record tenants="Nord Sued" includeNewTenants="false">; without: every
    // tenant of the file, and tenants made later too).
    internal sealed partial class PermittedTenantsImpl : PermittedTenants
    {
        private readonly TableImpl _table;
        private readonly XElement _record;
        public PermittedTenantsImpl(TableImpl table, XElement record) { _table = table; _record = record; }
        private List<Tenant> Items => (string)_record?.Attribute("tenants") == null ? _table.Db.Tenants.Cast<Tenant>().ToList()
            : ((string)_record.Attribute("tenants")).Split(' ').Where(_table.Db.Tenants.IsItem).Select(t => _table.Db.Tenants[t]).ToList();
        private string NameOf(object varTenant) => varTenant is Tenant tenant ? tenant.Name : _table.Db.Tenants[varTenant].Name;
        private void Keep(IEnumerable<string> names) { _record.SetAttributeValue("tenants", string.Join(" ", names)); _table.Db.File.Changed(); }
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        public void Refresh() { }
        public Table Parent => _table;
        public Tenant this[object varItem] => varItem is int i ? Items[i] : Items.First(t => string.Equals(t.Name, Convert.ToString(varItem, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase));
        public bool IsMember(object varTenant) => Items.Any(t => string.Equals(t.Name, NameOf(varTenant), StringComparison.OrdinalIgnoreCase));
        public void Add(object varTenant) { if (!IsMember(varTenant)) Keep(Items.Select(t => t.Name).Concat(new[] { NameOf(varTenant) })); }
        public void Remove(object varTenant) => Keep(Items.Select(t => t.Name).Where(n => !string.Equals(n, NameOf(varTenant), StringComparison.OrdinalIgnoreCase)));
        public bool IncludeNew { get => (bool?)_record?.Attribute("includeNewTenants") ?? true; set { _record.SetAttributeValue("includeNewTenants", value); _table.Db.File.Changed(); } }
    }

    // A user is permitted who lists the permission; the permission's Windows security descriptor is its windowsSD="...".
    internal sealed partial class PermissionImpl
    {
        bool Permission.this[object varUser] => new PermittedUsersImpl(Db, Name).IsMember(varUser);
        string Permission.WindowsSD { get => (string)Element?.Attribute("windowsSD") ?? ""; set => throw new NotSupportedException("Not part of the OrgDb stand-in."); }
    }

    // A relation's SQL form joins the key fields of its indexes, table names in double quotes.
    internal sealed partial class RelationImpl
    {
        string Relation.SqlExpression => string.Format(CultureInfo.InvariantCulture, "\"{0}\".\"{1}\" = \"{2}\".\"{3}\"", MasterTable.Name,
            ((TableImpl)MasterTable).IndexExpression((string)_e.Attribute("masterIndex")), DetailTable.Name, ((TableImpl)DetailTable).IndexExpression((string)_e.Attribute("detailIndex")));
    }

    // A new persisted variable (120 saves its settings so); Users.Refresh has nothing to reread.
    internal sealed partial class PersistVarsImpl
    {
        PersistVar PersistVars.Create(string bstrName, object varValue, Table pTable, object varParserRequest)
        {
            var variable = new XElement("variable", new XAttribute("name", bstrName), pTable == null ? null : new XAttribute("table", pTable.Name),
                varParserRequest is ParserRequest request ? new XAttribute("expression", request.Expression) : varParserRequest is string expression ? new XAttribute("expression", expression) : null);
            Owner.Add(variable);
            var created = new PersistVarClass(_db, variable);
            created.Value = varValue is System.Reflection.Missing ? "" : varValue;
            return created;
        }
    }

    internal sealed partial class UsersImpl
    {
        void Users.Refresh() { }
    }
}
