// Stand-in for the OrgDb server's membership answers and document links: a user's tenants and
// permissions, listed in the database file under the user, and the table's place among the tables.
//   <user name="ADMIN" ...><tenant name="Intern"/><permission name="Sales"/></user>
// Every kind of permission question (member, containing, effective, explicit) answers with the
// user's listed permissions. A link document is kept like a packed one: the stand-in stores the
// linked file's content in the record.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class UserImpl
    {
        public AuthorizingTenants Tenants => new AuthorizingTenantsImpl(this, _db, _e);
        public GrantedPermissions get_Permissions(OrgDbMemberPermissionsEnum Type = OrgDbMemberPermissionsEnum.ORGDB_PERM_MEMBER) => new GrantedPermissionsImpl(_db, _e);
    }

    internal sealed class AuthorizingTenantsImpl : AuthorizingTenants
    {
        private readonly DatabaseClass _db;
        private readonly XElement _user;
        public AuthorizingTenantsImpl(User parent, DatabaseClass db, XElement user) { Parent = parent; _db = db; _user = user; }
        public User Parent { get; }
        private List<Tenant> Items => _user.Elements("tenant").Select(t => (string)t.Attribute("name"))
            .Where(name => _db.Tenants.IsItem(name)).Select(name => _db.Tenants[name]).ToList();
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        public void Refresh() { }
        public Tenant this[object varItem] => varItem is int i ? Items[i] : Items.First(t => string.Equals(t.Name, Convert.ToString(varItem), StringComparison.OrdinalIgnoreCase));
        public bool IsMember(object varTenant = null) => Items.Any(t => string.Equals(t.Name, varTenant is Tenant tenant ? tenant.Name : Convert.ToString(varTenant), StringComparison.OrdinalIgnoreCase));
    }

    internal sealed class GrantedPermissionsImpl : GrantedPermissions
    {
        private readonly DatabaseClass _db;
        private readonly XElement _user;
        public GrantedPermissionsImpl(DatabaseClass db, XElement user) { _db = db; _user = user; }
        private List<Permission> Items => _user.Elements("permission").Select(p => PermissionImpl.Named(_db, (string)p.Attribute("name"))).ToList();
        public int Count => Items.Count;
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
        public void Refresh() { }
        public Permission this[object varItem] => varItem is int i ? Items[i] : Items.First(p => string.Equals(p.Name, Convert.ToString(varItem), StringComparison.OrdinalIgnoreCase));
    }

    internal sealed partial class PermissionImpl : Permission
    {
        public PermissionImpl(string name) { Name = name; }
        public string Name { get; set; }
    }

    public partial class DatabaseClass
    {
        // The feature question as an indexer: not licensed, like every licence question here.
        public bool this[string bstrFeatureCode] => get_LicenseHasFeature(bstrFeatureCode);
    }

    internal sealed partial class DocumentsImpl
    {
        public Document CreateLink(string bstrLinkName) => System.IO.File.Exists(bstrLinkName) ? DocumentImpl.FromFile(bstrLinkName) : DocumentImpl.Link(bstrLinkName);   // a URL: TaskManager.cs
    }

    internal sealed partial class TableImpl
    {
        public int ItemIndex => Element.Parent.Elements("table").ToList().IndexOf(Element);
    }

    internal sealed partial class PermissionImpl
    {
        Permissions Permission.Parent => throw NotSupported();
        void Permission.Drop() => throw NotSupported();
        PermittedUsers Permission.Users1 => throw NotSupported();
        MemberPermissions Permission.get_Permissions(OrgDbMemberPermissionsEnum Type) => throw NotSupported();
        string Permission.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        int Permission.ItemIndex => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the OrgDb stand-in.");
    }
}
