// Stand-in for the OrgDb server's schema members that the metadata export (065) reads: the object
// ids of tables, fields and indexes, their SQL names, titles and expressions, a field's input flags
// and lookup values, and the permissions that guard a table. They are attributes of the database
// file's elements; an absent attribute is an item without that value:
//   <table name="Address" oid="{guid}" sqlName="ADR" staticTitle="Addresses" titleExpression="..."
//          multitenancy="alltenants" filter="..." deleteExpression="..." readPermissionList="..."
//          readUserList="..." writePermissionList="..." writeUserList="..."
//          readPermission="Sales" writePermission="..." deletePermission="..." insertPermission="...">
//     <field name="Name" oid="{guid}" sqlName="NAME" noInput="true" noUpdate="true" saveValue="..."
//            saveCheckErrorMessage="..." lookupValues="NameList"/>   (lookupValues: a <variable>)
//     <index name="ID" field="Name" oid="{guid}" titleExpression="..."/>
// The server hands an object id out as its 16 bytes in a BSTR (_Oid), Oid gives it as text.
using System;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal static class SchemaOid
    {
        // Each 16-bit unit holds two of the bytes, low byte first (no text decoding, which would replace a lone surrogate).
        public static string Raw(string oid)
        {
            if (!Guid.TryParse(oid, out var guid)) return null;
            var bytes = guid.ToByteArray();
            return new string(Enumerable.Range(0, 8).Select(i => (char)(bytes[2 * i] | bytes[2 * i + 1] << 8)).ToArray());
        }
    }

    internal sealed partial class TableImpl
    {
        private string Attribute(string name) => (string)Element.Attribute(name);
        private ParserRequest Request(string name) => Attribute(name) == null ? null : new ParserRequestImpl(new ParserImpl(Db), Attribute(name)) { Table = this };
        private Permission NamedPermission(string name) => PermissionImpl.Named(Db, Attribute(name));

        string _Table._Oid => SchemaOid.Raw(Attribute("oid"));
        string _Table.Oid => Attribute("oid");
        string _Table.SqlName => Attribute("sqlName");
        string _Table.StaticTitle => Attribute("staticTitle");
        OrgDbMultitenancyOptionsEnum _Table.MultitenancyOptions => string.Equals(Attribute("multitenancy"), "alltenants", StringComparison.OrdinalIgnoreCase)
            ? OrgDbMultitenancyOptionsEnum.ORGDB_MULTITENANCY_ALLTENANTS : OrgDbMultitenancyOptionsEnum.ORGDB_MULTITENANCY_DEFAULT;

        ParserRequest _Table.get_TitlePrq() => Request("titleExpression");
        ParserRequest _Table.get_FilterPrq() => Request("filter");
        ParserRequest _Table.get_DeletePermissionPrq() => Request("deleteExpression");
        ParserRequest _Table.get_ReadPermissionListPrq() => Request("readPermissionList");
        ParserRequest _Table.get_ReadUserListPrq() => Request("readUserList");
        ParserRequest _Table.get_WritePermissionListPrq() => Request("writePermissionList");
        ParserRequest _Table.get_WriteUserListPrq() => Request("writeUserList");

        Permission _Table.get_ReadPermission() => NamedPermission("readPermission");
        Permission _Table.get_WritePermission() => NamedPermission("writePermission");
        Permission _Table.get_DeletePermission() => NamedPermission("deletePermission");
        Permission _Table.get_InsertPermission() => NamedPermission("insertPermission");
    }

    internal sealed partial class FieldImpl
    {
        string Field._Oid => SchemaOid.Raw(Attribute("oid"));
        string Field.SqlName => Attribute("sqlName");
        int Field.ItemIndex => _element.ElementsBeforeSelf("field").Count();

        bool Field.NoInput
        {
            get => (bool?)_element.Attribute("noInput") ?? false;
            set { _element.SetAttributeValue("noInput", value); _parent.Table.Db.File.Changed(); }
        }

        bool Field.NoUpdate
        {
            get => (bool?)_element.Attribute("noUpdate") ?? false;
            set { _element.SetAttributeValue("noUpdate", value); _parent.Table.Db.File.Changed(); }
        }

        ParserRequest Field.get_SaveValuePrq() => Request(Attribute("saveValue"));
        ParserRequest Field.get_SaveCheckErrorMessagePrq() => Request(Attribute("saveCheckErrorMessage"));

        // The lookup values are a persisted variable of the database, named by the field.
        PersistVar Field.get_LookupValues() => Attribute("lookupValues") == null ? null : _parent.Table.Db.PersistVars[Attribute("lookupValues")];
    }

    internal sealed partial class IndexImpl
    {
        string Index._Oid => SchemaOid.Raw((string)Element?.Attribute("oid"));
        ParserRequest Index.get_TitlePrq() => (string)Element?.Attribute("titleExpression") == null ? null
            : new ParserRequestImpl(new ParserImpl(Table.Db), (string)Element.Attribute("titleExpression"));
    }
}

namespace braraVio.Interop.DbServer
{
    using System.Collections;
    using System.Collections.Generic;
    using System.Globalization;

    // What 003's engine and 065's exporters read beyond the schema above. An index with unique="true"
    // is unique; its duplicates are the keys that more than one record holds; the stand-in orders the
    // records on each read, so rebuilding an index's tree has nothing to do. A permission is the one
    // that users and items name; its oid and <property> children stand on the first <permission>
    // element of that name in the file. The database and a field may name their read and write
    // permission (readPermission="..." writePermission="..."). A persisted variable may hold its
    // expression="..." and table="..."; a tenant its titleExpression, a relation primary="true".
    // The file holds no sum expressions, user marks, mark expressions or binary objects: their
    // collections are empty. The parser's custom functions are the file's <functions>.
    internal sealed partial class IndexImpl
    {
        private XElement KeyField => OrgDbFile.Named(Table.Element, "field", (string)Element?.Attribute("field"));

        bool Index.Unique => (bool?)Element?.Attribute("unique") ?? false;
        bool Index.AutoCount => (bool?)KeyField?.Attribute("counter") ?? false;
        string Index.StaticTitle => (string)Element?.Attribute("title") ?? "";
        int Index.StringLength => (int?)KeyField?.Attribute("length") ?? 0;
        string Index.SqlExpression => Table.IndexExpression(Name);
        int Index.ItemIndex => Element.ElementsBeforeSelf("index").Count();
        Properties Index.Properties => new PropertiesImpl(Table.Db.File, Element);
        OrgDbValTypesEnum Index.KeyValType => KeyField == null ? OrgDbValTypesEnum.ORGDB_VALTYPE_BSTR : FieldImpl.ValType(new FieldImpl((FieldsImpl)Table.Fields, KeyField).Type);

        void Index.CreateIsamTree() { }
        void Index.Drop() { Element.Remove(); Table.Db.File.Changed(); }

        object Index.FindDuplicates() => Table.Element.Elements("record").GroupBy(r => Table.IndexKey(r, Name), StringComparer.OrdinalIgnoreCase)
            .Where(g => g.Count() > 1).Select(g => (object)g.Key).ToArray();
    }

    internal sealed partial class FieldImpl
    {
        Permission Field.get_ReadPermission() => PermissionImpl.Named(_parent.Table.Db, Attribute("readPermission"));
        Permission Field.get_WritePermission() => PermissionImpl.Named(_parent.Table.Db, Attribute("writePermission"));
        void Field.Drop() { _element.Remove(); _parent.Table.Db.File.Changed(); }

        internal static OrgDbValTypesEnum ValType(OrgDbFieldTypesEnum type)
        {
            switch (type)
            {
                case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_LONG: return OrgDbValTypesEnum.ORGDB_VALTYPE_LONG;
                case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DOUBLE: return OrgDbValTypesEnum.ORGDB_VALTYPE_DOUBLE;
                case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_DATE: return OrgDbValTypesEnum.ORGDB_VALTYPE_DATE;
                case OrgDbFieldTypesEnum.ORGDB_FIELDTYPE_BOOL: return OrgDbValTypesEnum.ORGDB_VALTYPE_BOOL;
                default: return OrgDbValTypesEnum.ORGDB_VALTYPE_BSTR;
            }
        }
    }

    public partial class DatabaseClass
    {
        Permission _Database.get_ReadPermission() => PermissionImpl.Named(this, (string)Db.Root.Attribute("readPermission"));
        Permission _Database.get_WritePermission() => PermissionImpl.Named(this, (string)Db.Root.Attribute("writePermission"));
        BinaryObjects _Database.BinaryObjects => new EmptyItemsImpl();
    }

    internal sealed partial class PermissionImpl
    {
        internal static Permission Named(DatabaseClass db, string name) => name == null ? null : new PermissionImpl(name) { Db = db };
        private XElement Element => Db?.File.Root.Descendants("permission").FirstOrDefault(p => string.Equals((string)p.Attribute("name"), Name, StringComparison.OrdinalIgnoreCase));

        string Permission._Oid => SchemaOid.Raw((string)Element?.Attribute("oid"));
        Properties Permission.Properties => new PropertiesImpl(Db.File, Element);
    }

    internal sealed partial class TableImpl
    {
        SumExpressions _Table.SumExpressions => new EmptyItemsImpl();
        UserMarks _Table.UserMarks => new EmptyItemsImpl();
        UserMarkExpressions _Table.UserMarkExpressions => new EmptyItemsImpl();

        // The title: the title expression evaluated, else the static title (callers fall back to the name).
        public string Title => Attribute("titleExpression") != null ? Convert.ToString(Request("titleExpression").Evaluate(), CultureInfo.InvariantCulture) : Attribute("staticTitle") ?? "";
    }

    // A user's activity (activity="passive|concurrent", else a permanent user), admin rights
    // (adminRights="65536") and Windows account (windowsName, windowsSid); the licences that the user
    // holds: none, as the licence server holds none.
    internal sealed partial class UserImpl
    {
        OrgDbUserActivityEnum User.this[object varLicense]
        {
            get => Enum.TryParse("ORGDB_USERACTIVITY_" + ((string)_e.Attribute("activity") ?? "permanent").ToUpperInvariant(), out OrgDbUserActivityEnum activity) ? activity : OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT;
            set { _e.SetAttributeValue("activity", value.ToString().Substring("ORGDB_USERACTIVITY_".Length).ToLowerInvariant()); _db.File.Changed(); }
        }
        OrgDbAdminRightsEnum User.AdminRights { get => (OrgDbAdminRightsEnum)((int?)_e.Attribute("adminRights") ?? 0); set { _e.SetAttributeValue("adminRights", (int)value); _db.File.Changed(); } }
        string User.WindowsName { get => (string)_e.Attribute("windowsName") ?? ""; set { _e.SetAttributeValue("windowsName", value); _db.File.Changed(); } }
        string User.WindowsSID { get => (string)_e.Attribute("windowsSid") ?? ""; set { _e.SetAttributeValue("windowsSid", value); _db.File.Changed(); } }
        ActiveLicenses User.get_Licenses(OrgDbUserActivityEnum Activity) => new EmptyItemsImpl();
    }

    // The collections of which the file holds no items.
    internal sealed partial class EmptyItemsImpl : SumExpressions, UserMarks, UserMarkExpressions, BinaryObjects, ActiveLicenses
    {
        public int Count => 0;
        public IEnumerator GetEnumerator() => Enumerable.Empty<object>().GetEnumerator();
        public void Refresh() { }
        public bool IsItem(object varItem) => false;
        public int IndexOfItem(object varItem) => -1;
        UserMarkExpression UserMarkExpressions.this[object varItem] => throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown mark expression: " + varItem);
    }

    internal sealed partial class ParserImpl
    {
        CustomFunctions _Parser.CustomFunctions => new CustomFunctionsImpl(this);
    }

    internal sealed partial class CustomFunctionsImpl : CustomFunctions
    {
        private readonly ParserImpl _parser;
        public CustomFunctionsImpl(ParserImpl parser) { _parser = parser; }
        private XElement Owner => _parser.Db.File.Section("functions");
        public int Count => Owner.Elements("function").Count();
        public IEnumerator GetEnumerator() => Owner.Elements("function").Select(f => (CustomFunction)new CustomFunctionImpl(this, f)).ToList().GetEnumerator();
        public void Refresh() { }
        public Parser Parent => _parser;
        public CustomFunction this[object varItem] => new CustomFunctionImpl(this, OrgDbFile.Named(Owner, "function", varItem)
            ?? throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "Unknown function: " + varItem));
        public bool IsItem(object varItem) => OrgDbFile.Named(Owner, "function", varItem) != null;
        public int IndexOfItem(object varItem) => Owner.Elements("function").ToList().IndexOf(OrgDbFile.Named(Owner, "function", varItem));
        internal OrgDbFile File => _parser.Db.File;
    }

    // A function of the file: its expression is its text, without arguments.
    internal sealed partial class CustomFunctionImpl : CustomFunction
    {
        private readonly XElement _e;
        public CustomFunctionImpl(CustomFunctionsImpl parent, XElement e) { Parent = parent; _e = e; }
        public CustomFunctions Parent { get; }
        public string _Oid => SchemaOid.Raw((string)_e.Attribute("oid"));
        public string Name => (string)_e.Attribute("name");
        internal string SourceCode => string.Concat(_e.Nodes().OfType<XText>().Select(t => t.Value));
        public OrgDbValTypesEnum ReturnType => OrgDbValTypesEnum.ORGDB_VALTYPE_UNKNOWN;
        public Array ArgumentNames => new string[0];
        public Array ArgumentTypes => new OrgDbValTypesEnum[0];
        public Properties Properties => new PropertiesImpl(((CustomFunctionsImpl)Parent).File, _e);
        public int ItemIndex => _e.ElementsBeforeSelf("function").Count();
    }

    public partial class PersistVarClass
    {
        ParserRequest _PersistVar.get_ParserRequest() => (string)_e.Attribute("expression") == null ? null : new ParserRequestImpl(new ParserImpl(_db), (string)_e.Attribute("expression"));
        Properties _PersistVar.Properties => new PropertiesImpl(_file, _e);
        Table _PersistVar.Table => (string)_e.Attribute("table") == null ? null : _db.Tables[(string)_e.Attribute("table")];
        // The entry is selected in the field that the caller set; an entry the list lacks is refused.
        void _PersistVar.SelectIndex(int lIndex) { if (!(Value is string[] items) || lIndex < 0 || lIndex >= items.Length) throw OrgDbFile.Error(OrgDbErrorEnum.ORGDB_E_KEYNOTFOUND, "No entry " + lIndex + " in " + Name); }
    }

    internal sealed partial class RelationImpl
    {
        string Relation._Oid => SchemaOid.Raw((string)_e.Attribute("oid"));
        bool Relation.Primary { get => (bool?)_e.Attribute("primary") ?? false; set { _e.SetAttributeValue("primary", value); _db.File.Changed(); } }
        Properties Relation.Properties => new PropertiesImpl(_db.File, _e);
        int Relation.ItemIndex => _e.ElementsBeforeSelf("relation").Count();
    }

    internal sealed partial class TenantImpl
    {
        string Tenant._Oid => SchemaOid.Raw((string)_e.Attribute("oid"));
        ParserRequest Tenant.get_TitlePrq() => (string)_e.Attribute("titleExpression") == null ? null : new ParserRequestImpl(new ParserImpl(((TenantsImpl)Parent).Db), (string)_e.Attribute("titleExpression"));
        string Tenant.StaticTitle { get => (string)_e.Attribute("title") ?? ""; set { _e.SetAttributeValue("title", value); ((TenantsImpl)Parent).Db.File.Changed(); } }
        Properties Tenant.Properties => new PropertiesImpl(((TenantsImpl)Parent).Db.File, _e);
        int Tenant.ItemIndex => _e.ElementsBeforeSelf("tenant").Count();
        Permission Tenant.get_Permission() => PermissionImpl.Named(((TenantsImpl)Parent).Db, (string)_e.Attribute("permission"));
    }
}
