// Stand-in for the OrgDb server's members that the task manager (084, 100) and the OneNote add-ins
// (079, 094) call beyond the rest of the stand-in:
//   - the database's permissions (the groups named by the users' <permission name="..."/>), their
//     member users, and a user's permissions as a property;
//   - the database's sessions: the stand-in holds one transaction per file, so the list is this
//     session, transacting while the file is;
//   - the server's version for the database (the version of ServerClass);
//   - an index whose key is an expression: <index name="X" expression="T->A & T->B"/>; its key
//     is evaluated on each record, and its parser request is the expression;
//   - a field with guid="true", which gets a new GUID on Insert when it is empty (as counter="true"
//     gets the next number);
//   - the parser's core function RecordOid("Table"), the oid of that table's current record, and
//     a request's SQL form, which for the stand-in's file is the expression itself once the parser
//     can read it;
//   - a link to something that is no file (a URL such as onenote:...), kept as a link document
//     without content: the record's value carries link="true", IsUrl and LinkName tell the link;
//   - the table's title, delete permission and a request's SQL form also by name, as late-bound
//     (Visual Basic) callers ask for them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    public partial class DatabaseClass
    {
        Permissions _Database.Permissions => new PermissionsImpl(this);
        Sessions _Database.Sessions => new SessionsImpl(this);
        string _Database.ServerVersion => new ServerClass().Version;
    }

    internal sealed partial class UserImpl
    {
        GrantedPermissions User.Permissions => get_Permissions();
    }

    internal sealed class PermissionsImpl : Permissions
    {
        private readonly DatabaseClass _db;
        public PermissionsImpl(DatabaseClass db) { _db = db; }
        private List<string> Names => _db.File.Section("users").Elements("user").Elements("permission")
            .Select(p => (string)p.Attribute("name")).Distinct(StringComparer.OrdinalIgnoreCase).ToList();
        public int Count => Names.Count;
        public IEnumerator GetEnumerator() => Names.Select(n => (Permission)new PermissionImpl(n) { Db = _db }).ToList().GetEnumerator();
        public bool IsItem(object varItem) => IndexOfItem(varItem) >= 0;
        public int IndexOfItem(object varItem) => varItem is int i ? (i < Count ? i : -1) : Names.FindIndex(n => string.Equals(n, Convert.ToString(varItem, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase));
        public Permission this[object varItem] => IsItem(varItem) ? new PermissionImpl(Names[IndexOfItem(varItem)]) { Db = _db }
            : throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown permission: " + varItem);
        public Database Parent => _db;
        public void Refresh() { }
        public Permission Create(string bstrName) => throw new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed partial class PermissionImpl
    {
        internal DatabaseClass Db;

        // The users who list the permission; every kind of membership answers with them.
        PermittedUsers Permission.get_Users(OrgDbMemberPermissionsEnum Type) => new PermittedUsersImpl(Db, Name);
        public PermittedUsers Users(OrgDbMemberPermissionsEnum Type = OrgDbMemberPermissionsEnum.ORGDB_PERM_MEMBER) => new PermittedUsersImpl(Db, Name);   // late bound (Visual Basic)
    }

    internal sealed class PermittedUsersImpl : PermittedUsers
    {
        private readonly DatabaseClass _db;
        private readonly string _permission;
        public PermittedUsersImpl(DatabaseClass db, string permission) { _db = db; _permission = permission; }
        private List<User> Items => _db == null ? new List<User>() : _db.File.Section("users").Elements("user")
            .Where(u => u.Elements("permission").Any(p => string.Equals((string)p.Attribute("name"), _permission, StringComparison.OrdinalIgnoreCase)))
            .Select(u => (User)new UserImpl(_db, u)).ToList();
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        public User this[object varItem] => varItem is int i ? Items[i] : Items.First(u => string.Equals(u.Name, Convert.ToString(varItem, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase));
        public bool IsMember(object varUser = null) => Items.Any(u => string.Equals(u.Name, varUser is User user ? user.Name : Convert.ToString(varUser, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase));
        public Permission Parent => new PermissionImpl(_permission) { Db = _db };
        public OrgDbMemberPermissionsEnum Type => OrgDbMemberPermissionsEnum.ORGDB_PERM_MEMBER;
        public void Refresh() { }
        public void Add(object varUser) => throw new NotSupportedException("Not part of the OrgDb stand-in.");
        public void Remove(object varUser) => throw new NotSupportedException("Not part of the OrgDb stand-in.");
    }

    internal sealed class SessionsImpl : Sessions
    {
        private readonly DatabaseClass _db;
        public SessionsImpl(DatabaseClass db) { _db = db; }
        public int Count => 1;
        public IEnumerator GetEnumerator() { yield return new SessionImpl(this, _db); }
        public Session this[object varItem] => new SessionImpl(this, _db);
        public void Refresh() { }
    }

    internal sealed class SessionImpl : Session
    {
        private readonly DatabaseClass _db;
        public SessionImpl(Sessions parent, DatabaseClass db) { Parent = parent; _db = db; }
        public string _Oid => _db.Users.CurrentUser.Name;
        public Sessions Parent { get; }
        public DateTime LoginTime => DateTime.Today;
        public User User => _db.Users.CurrentUser;
        public bool Reading => false;
        public bool Transacting => _db.File.Transacting;
        public int ItemIndex => 0;
    }

    internal sealed partial class TableImpl
    {
        private XElement IndexElement(string index) => index == null ? null : OrgDbFile.Named(Element, "index", index);

        // The index's expression, or its field for a plain index.
        internal string IndexExpression(string index) => (string)IndexElement(index)?.Attribute("expression") ?? IndexField(index);

        // The key of a record in the index: its field, or its expression evaluated on the record.
        internal string IndexKey(XElement record, string index)
        {
            var expression = (string)IndexElement(index)?.Attribute("expression");
            if (expression == null) return Convert.ToString(ValueOf(record, IndexField(index)), CultureInfo.InvariantCulture);
            var buffer = Buffer;
            Buffer = record;   // the record is current while its key is evaluated
            try { return Convert.ToString(new ParserRequestImpl(new ParserImpl(Db), expression) { Table = this }.Resolve(), CultureInfo.InvariantCulture); }
            finally { Buffer = buffer; }
        }

        // The table's title, delete permission and its request, which callers ask for by name (late bound).
        public string DisplayName(OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => get_DisplayName(Options);
        public Permission DeletePermission => ((_Table)this).get_DeletePermission();
        public ParserRequest DeletePermissionPrq => ((_Table)this).get_DeletePermissionPrq();

        // Fields with guid="true" get a new GUID when a record is inserted without one.
        internal void FillGuids(XElement record)
        {
            foreach (var field in Element.Elements("field").Where(f => (bool?)f.Attribute("guid") == true))
            {
                var name = (string)field.Attribute("name");
                if (string.IsNullOrEmpty(Convert.ToString(ValueOf(record, name), CultureInfo.InvariantCulture))) SetCell(record, name, Guid.NewGuid().ToString());
            }
        }
    }

    internal sealed partial class ParserRequestImpl
    {
        private static readonly Regex RecordOidCall = new Regex(@"^RecordOid\(\s*""([^""]*)""\s*\)$", RegexOptions.IgnoreCase);

        // RecordOid("Table"): the oid of the table's current record in this session.
        private bool TryResolveTaskManager(string e, out object value)
        {
            var match = RecordOidCall.Match(e);
            value = match.Success ? _parser.Db.Tables[match.Groups[1].Value].RecordOid : null;
            return match.Success;
        }

        // Its SQL form, which callers ask for by name (late bound) or by accessor.
        public string SqlExpression(OrgDbSqlExpressionEnum Options = OrgDbSqlExpressionEnum.ORGDB_SQLEX_NORMAL) { Resolve(); return Expression; }
        string ParserRequest.get_SqlExpression(OrgDbSqlExpressionEnum Options) => SqlExpression(Options);
        string ParserRequest.SqlExpression1 { get { Resolve(); return Expression; } }
    }

    internal sealed partial class DocumentImpl
    {
        // A link to something that is no file: the document holds no content, its name is the link.
        internal static DocumentImpl Link(string linkName) => new DocumentImpl(linkName, new byte[0]) { IsLink = true };

        // A link document; in the file its value carries link="true".
        private bool _isLink;
        internal bool IsLink { get => _isLink || (bool?)Cell?.Attribute("link") == true; set => _isLink = value; }
    }
}
