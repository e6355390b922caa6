// Stand-in for the OrgDb item objects: properties (of the database, tables, fields and users),
// users with their private properties, persisted variables, tenants, relations, licences (none),
// documents held in document fields, and the parser, which resolves literals and field references
// (Table.Field or Field of the parser's table) and hands longer expressions to Expressions.cs.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class PropertiesImpl : Properties
    {
        private readonly OrgDbFile _file;
        private readonly XElement _owner;
        public PropertiesImpl(OrgDbFile file, XElement owner) { _file = file; _owner = owner; }
        private IEnumerable<XElement> Items => _owner.Elements("property");
        public int Count => Items.Count();
        public IEnumerator GetEnumerator() => Items.Select(p => (Property)new PropertyImpl(this, _file, p)).ToList().GetEnumerator();
        public bool IsItem(object varItem) => OrgDbFile.Named(_owner, "property", varItem) != null;
        public Property this[object varItem] => new PropertyImpl(this, _file, OrgDbFile.Named(_owner, "property", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown property: " + varItem));
        public Property Create(string bstrName, object varValue = null)
        {
            var e = new XElement("property", new XAttribute("name", bstrName));
            if (varValue != null) OrgDbFile.Write(e, varValue);
            _owner.Add(e);
            _file.Changed();
            return new PropertyImpl(this, _file, e);
        }
    }

    internal sealed partial class PropertyImpl : Property
    {
        private readonly OrgDbFile _file;
        private readonly XElement _e;
        public PropertyImpl(Properties parent, OrgDbFile file, XElement e) { Parent = parent; _file = file; _e = e; }
        public Properties Parent { get; }
        public string Name { get => (string)_e.Attribute("name"); set { _e.SetAttributeValue("name", value); _file.Changed(); } }
        public object Value { get => OrgDbFile.Read(_e); set { OrgDbFile.Write(_e, value); _file.Changed(); } }
        public void Drop() { _e.Remove(); _file.Changed(); }
    }

    internal sealed partial class UsersImpl : Users
    {
        private readonly DatabaseClass _db;
        public UsersImpl(DatabaseClass db, User current) { _db = db; CurrentUser = current; }
        private IEnumerable<XElement> Items => _db.File.Section("users").Elements("user");
        public int Count => Items.Count();
        public IEnumerator GetEnumerator() => Items.Select(u => (User)new UserImpl(_db, u)).ToList().GetEnumerator();
        public Database Parent => _db;
        public User CurrentUser { get; }
        public bool IsItem(object varItem) => OrgDbFile.Named(_db.File.Section("users"), "user", varItem) != null;
        public User this[object varItem] => new UserImpl(_db, OrgDbFile.Named(_db.File.Section("users"), "user", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_INVALIDUSERNAME, "Unknown user: " + varItem));
    }

    internal sealed partial class UserImpl : User
    {
        private readonly DatabaseClass _db;
        private readonly XElement _e;
        public UserImpl(DatabaseClass db, XElement e) { _db = db; _e = e; }
        public string Name { get => (string)_e.Attribute("name"); set { _e.SetAttributeValue("name", value); _db.File.Changed(); } }
        public string Oid => (string)_e.Attribute("oid") ?? Name;
        public Properties Properties => new PropertiesImpl(_db.File, Section("properties"));
        public Properties PrivateProperties => new PropertiesImpl(_db.File, Section("private"));
        private XElement Section(string name) { var s = _e.Element(name); if (s == null) _e.Add(s = new XElement(name)); return s; }
        public string get_DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => (string)_e.Attribute("title") ?? Name;
        public void ChangePassword(string bstrOldPassword, string bstrNewPassword)
        {
            if (((string)_e.Attribute("password") ?? "") != (bstrOldPassword ?? "")) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_WRONGPASSWORD, "Wrong password");
            _e.SetAttributeValue("password", bstrNewPassword);
            _db.File.Changed();
        }
    }

    internal sealed partial class PersistVarsImpl : PersistVars
    {
        private readonly DatabaseClass _db;
        public PersistVarsImpl(DatabaseClass db) { _db = db; }
        private XElement Owner => _db.File.Section("variables");
        public int Count => Owner.Elements("variable").Count();
        public IEnumerator GetEnumerator() => Owner.Elements("variable").Select(v => (PersistVar)new PersistVarClass(_db, v)).ToList().GetEnumerator();
        public bool IsItem(object varItem) => OrgDbFile.Named(Owner, "variable", varItem) != null;
        public PersistVar this[object varItem] => new PersistVarClass(_db, OrgDbFile.Named(Owner, "variable", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown variable: " + varItem));
    }

    public partial class PersistVarClass : PersistVar
    {
        private readonly DatabaseClass _db;
        private readonly OrgDbFile _file;
        private readonly XElement _e;
        internal PersistVarClass(DatabaseClass db, XElement e) { _db = db; _file = db.File; _e = e; }
        // A list (a selection list) holds its entries as <item> elements and is read as a string array;
        // the variable's properties are its <property> children.
        public object Value
        {
            get => _e.Element("item") != null || (string)_e.Attribute("type") == "list" ? _e.Elements("item").Select(i => i.Value).ToArray()
                : OrgDbFile.Read(new XElement(_e.Name, _e.Attributes(), _e.Nodes().OfType<XText>()));
            set
            {
                var properties = _e.Elements("property").ToList();
                if (value is Array list) { _e.RemoveNodes(); _e.SetAttributeValue("type", "list"); _e.Add(list.Cast<object>().Select(i => new XElement("item", Convert.ToString(i, CultureInfo.InvariantCulture)))); }
                else OrgDbFile.Write(_e, value);
                _e.Add(properties);
                _file.Changed();
            }
        }
        public string Name => (string)_e.Attribute("name");
        public void Select(object varValue) => Value = varValue;
        public void Drop() { _e.Remove(); _file.Changed(); }
    }

    internal sealed partial class TenantsImpl : Tenants
    {
        private readonly DatabaseClass _db;
        public TenantsImpl(DatabaseClass db) { _db = db; }
        internal DatabaseClass Db => _db;
        private XElement Owner => _db.File.Section("tenants");
        public int Count => Owner.Elements("tenant").Count();
        public IEnumerator GetEnumerator() => Owner.Elements("tenant").Select(t => (Tenant)new TenantImpl(this, t)).ToList().GetEnumerator();
        public bool IsItem(object varItem) => OrgDbFile.Named(Owner, "tenant", varItem) != null;
        public Tenant this[object varItem] => new TenantImpl(this, OrgDbFile.Named(Owner, "tenant", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown tenant: " + varItem));
    }

    internal sealed partial class TenantImpl : Tenant
    {
        private readonly XElement _e;
        public TenantImpl(Tenants parent, XElement e) { Parent = parent; _e = e; }
        public Tenants Parent { get; }
        public string Name { get => (string)_e.Attribute("name"); set => _e.SetAttributeValue("name", value); }
        public string Title => (string)_e.Attribute("title") ?? Name;
        public string Oid => (string)_e.Attribute("oid") ?? Name;
    }

    internal sealed partial class RelationsImpl : Relations
    {
        private readonly DatabaseClass _db;
        public RelationsImpl(DatabaseClass db) { _db = db; }
        private XElement Owner => _db.File.Section("relations");
        public int Count => Owner.Elements("relation").Count();
        public IEnumerator GetEnumerator() => Owner.Elements("relation").Select(r => (Relation)new RelationImpl(_db, r)).ToList().GetEnumerator();
        public bool IsItem(object varItem) => OrgDbFile.Named(Owner, "relation", varItem) != null;
        public Relation this[object varItem] => new RelationImpl(_db, OrgDbFile.Named(Owner, "relation", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown relation: " + varItem));
    }

    // The relations in which a table is the detail ("detail") or the master ("master") side.
    internal sealed partial class RelatedRelationsImpl : RelatedRelations
    {
        private readonly DatabaseClass _db;
        private readonly string _table, _side;
        public RelatedRelationsImpl(DatabaseClass db, string table, string side) { _db = db; _table = table; _side = side; }
        private IEnumerable<XElement> Items => _db.File.Section("relations").Elements("relation").Where(r => string.Equals((string)r.Attribute(_side), _table, StringComparison.OrdinalIgnoreCase));
        public int Count => Items.Count();
        public IEnumerator GetEnumerator() => Items.Select(r => (Relation)new RelationImpl(_db, r)).ToList().GetEnumerator();
    }

    internal sealed partial class RelationImpl : Relation
    {
        private readonly DatabaseClass _db;
        private readonly XElement _e;
        public RelationImpl(DatabaseClass db, XElement e) { _db = db; _e = e; }
        public string Name => (string)_e.Attribute("name");
        public Table MasterTable => _db.Tables[(string)_e.Attribute("master")];
        public Table DetailTable => _db.Tables[(string)_e.Attribute("detail")];
    }

    // The licence server's answer: no licence is held, and the collection offers no way to add one.
    internal sealed partial class LicensesImpl : Licenses
    {
        public LicensesImpl(DatabaseClass db) { }
        public int Count => 0;
        public IEnumerator GetEnumerator() => Enumerable.Empty<License>().GetEnumerator();
        public bool IsItem(object varItem) => false;
        public License this[object varItem] => throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_INVALIDLICENSE, "Not licensed: " + varItem);
    }

    internal sealed partial class DocumentImpl : Document
    {
        public DocumentImpl(string name, byte[] data) { Name = name; Data = data; }
        internal string Name { get; }
        internal byte[] Data { get; }
        public static DocumentImpl FromFile(string path) => new DocumentImpl(Path.GetFileName(path), File.ReadAllBytes(path));
        public void SaveAs(string bstrFileName, OrgDbDocSaveAsEnum Options = OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE) => File.WriteAllBytes(bstrFileName, Data);
        public Array ReadData(int lOffset, int lBytes) => Data.Skip(lOffset).Take(lBytes).ToArray();
    }

    // A new document is read from a file; assigned to a document field's Value, it is packed into the record.
    internal sealed partial class DocumentsImpl : Documents
    {
        public Document CreateDocumentFromTemplate(string bstrTemplateFileName) => DocumentImpl.FromFile(bstrTemplateFileName);
    }

    internal sealed partial class ParserImpl : Parser
    {
        internal readonly DatabaseClass Db;
        public ParserImpl(DatabaseClass db) { Db = db; }
        public PersistVars PersistVars => Db.PersistVars;
        public ParserRequest CreateRequest(string bstrExpr, OrgDbCreateRequestEnum Options = OrgDbCreateRequestEnum.ORGDB_CREATEREQUEST_NORMAL)
        {
            var request = new ParserRequestImpl(this, bstrExpr);
            if (Options != OrgDbCreateRequestEnum.ORGDB_CREATEREQUEST_NOCHECK) request.Check();
            return request;
        }
        public int CheckExpression(string bstrExpr, out int plErrorNumber)
        {
            try { new ParserRequestImpl(this, bstrExpr).Resolve(); plErrorNumber = 0; return -1; }
            catch (System.Runtime.InteropServices.COMException e) { plErrorNumber = e.ErrorCode; return 0; }
        }
    }

    internal sealed partial class ParserRequestImpl : ParserRequest
    {
        private readonly ParserImpl _parser;
        public ParserRequestImpl(ParserImpl parser, string expression) { _parser = parser; Expression = expression?.Trim() ?? ""; }
        public string Expression { get; }
        public Parser Parent => _parser;

        // A literal ("text", 'text', a number, True/False) or a field reference Table.Field.
        public object Evaluate(OrgDbFieldEvalModesEnum Mode = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ) => Resolve();

        internal object Resolve()
        {
            var e = Expression;
            if (e.Length >= 2 && (e[0] == '"' || e[0] == '\'') && e[e.Length - 1] == e[0]) return e.Substring(1, e.Length - 2);
            if (int.TryParse(e, NumberStyles.Integer, CultureInfo.InvariantCulture, out var i)) return i;
            if (double.TryParse(e, NumberStyles.Float, CultureInfo.InvariantCulture, out var d)) return d;
            if (bool.TryParse(e, out var b)) return b;
            e = e.Replace("->", ".");   // the server's own spelling of a field reference: Table->Field
            var dot = e.IndexOf('.');
            var tables = _parser.Db.Tables;
            if (dot > 0 && tables.IsItem(e.Substring(0, dot)))
            {
                var fields = tables[e.Substring(0, dot)].Fields;
                if (fields.IsItem(e.Substring(dot + 1))) return fields[e.Substring(dot + 1)].Value;
            }
            // A bare field name of the request's table, or a function that the file defines:
            // <functions><function name="TelefonPerson">Ansprechpartner.Telefon</function></functions>.
            if (Table != null && Table.Fields.IsItem(e)) return Table.Fields[e].Value;
            if (Table == null && Checking && _parser.Db.Tables.Cast<Table>().Any(t => t.Fields.IsItem(e))) return null;   // read where the condition is applied
            var functions = _parser.Db.File.Root.Element("functions");
            var function = functions == null || !e.EndsWith("()") ? null : OrgDbFile.Named(functions, "function", e.Substring(0, e.Length - 2));
            if (function != null) return new ParserRequestImpl(_parser, function.Value) { Table = Table, Checking = Checking }.Resolve();
            if (OrgDbExpression.TryEvaluate(this, e, out var evaluated)) return evaluated;   // operators and functions (Expressions.cs)
            if (TryResolveMore(e, out var more)) return more;   // ActiveTenant(), a=b (HtmlEMails.cs)
            if (TryResolveTaskManager(e, out var oid)) return oid;   // RecordOid("Table") (TaskManager.cs)
            throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "The stand-in's parser knows no '" + e + "'");
        }
    }
}
