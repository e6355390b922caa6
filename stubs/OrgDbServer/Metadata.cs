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
using System.Text;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal static class SchemaOid
    {
        public static string Raw(string oid) => Guid.TryParse(oid, out var guid) ? Encoding.Unicode.GetString(guid.ToByteArray()) : null;
    }

    internal sealed partial class TableImpl
    {
        private string Attribute(string name) => (string)Element.Attribute(name);
        private ParserRequest Request(string name) => Attribute(name) == null ? null : new ParserRequestImpl(new ParserImpl(Db), Attribute(name)) { Table = this };
        private Permission NamedPermission(string name) => Attribute(name) == null ? null : new PermissionImpl(Attribute(name));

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
