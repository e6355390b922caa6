// Stand-in for the members of the OrgDb server's table, field, index, persisted-variable and
// document objects that the org data facade (070) reads and writes: record permissions (the file
// holds no permissions, so every record may be read, written, inserted and deleted), the default
// record as an indexer, a field's empty value, string length and save check,
// an index's title and key request, the check of a new request, a persisted variable's type and
// place, and the facts of a document packed in a record.
// (The new record, Insert and the table objects are in Records.cs.)
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class TableImpl
    {
        internal Field LastErrorField;   // the field whose value the server refused last; none here

        bool _Table.CanWriteRecord => !Eof;
        bool _Table.CanDeleteRecord => !Eof;
        bool _Table.CanInsert => true;
        Field _Table.LastSaveErrorField => LastErrorField;
        Array _Table.this[bool bStrict] => get_DefaultRecord(bStrict);

        internal static bool SameOid(string a, string b)
            => Guid.TryParse(a, out var ga) && Guid.TryParse(b, out var gb) ? ga == gb : a == b;
    }

    internal sealed partial class FieldImpl
    {
        private string Attribute(string name) => (string)_element.Attribute(name);

        bool Field.CanRead => true;
        bool Field.CanWrite => true;
        int Field.StringLength => int.TryParse(Attribute("length"), out var length) ? length : 0;

        // The empty value of the field's type; any other mode reads the current value.
        object Field.get_SpecialValue(OrgDbFieldEvalModesEnum Mode)
            => Mode == OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_EMPTY ? Empty(_element) : Value;

        // Expressions of the field's definition: <field saveCheck="..." default="...">; none when absent.
        ParserRequest Field.get_SaveCheckPrq() => Request(Attribute("saveCheck"));
        ParserRequest Field.get_DefaultValuePrq() => Request(Attribute("default"));

        private ParserRequest Request(string expression) => expression == null ? null
            : new ParserRequestImpl(new ParserImpl(_parent.Table.Db), expression);
    }

    internal sealed partial class IndexImpl
    {
        private TableImpl Table => (TableImpl)Parent.Parent;
        private XElement Element => OrgDbFile.Named(Table.Element, "index", Name);

        string Index.Title => (string)Element?.Attribute("title") ?? Name;

        // The index key: the index field of the table's current record.
        ParserRequest Index.ParserRequest => new ParserRequestImpl(new ParserImpl(Table.Db), Table.IndexExpression(Name)) { Table = Table };
    }

    internal sealed partial class ParserRequestImpl
    {
        internal TableImpl Table;   // the table whose current record a bare field name reads

        // A new request is checked by evaluating it; a condition is evaluated on the table it is
        // applied to, so without a table the check lets a bare field name of any table pass.
        internal bool Checking;
        internal void Check() { Checking = true; try { Resolve(); } finally { Checking = false; } }
    }

    public partial class PersistVarClass
    {
        bool _PersistVar.CanWrite => true;
        int _PersistVar.ItemIndex => _e.ElementsBeforeSelf("variable").Count();
        OrgDbPersistVarEnum _PersistVar.Options => Value is string[] ? OrgDbPersistVarEnum.ORGDB_PERSISTVAR_ARRAY : OrgDbPersistVarEnum.ORGDB_PERSISTVAR_NORMAL;
        bool _PersistVar.UsedInIndex => false;
        // A GUID oid is handed out in the server's 16-byte form (Metadata.cs), any other as it stands.
        string _PersistVar._Oid => SchemaOid.Raw((string)_e.Attribute("oid")) ?? (string)_e.Attribute("oid") ?? Name;

        OrgDbValTypesEnum _PersistVar.Type
        {
            get
            {
                switch ((string)_e.Attribute("type"))
                {
                    case "int": return OrgDbValTypesEnum.ORGDB_VALTYPE_LONG;
                    case "double": return OrgDbValTypesEnum.ORGDB_VALTYPE_DOUBLE;
                    case "bool": return OrgDbValTypesEnum.ORGDB_VALTYPE_BOOL;
                    case "date": return OrgDbValTypesEnum.ORGDB_VALTYPE_DATE;
                    default: return OrgDbValTypesEnum.ORGDB_VALTYPE_BSTR;
                }
            }
        }
    }

    // A packed document: its oid (the record value's oid attribute, as the server's 16-byte raw
    // form), its extension and size, linked when it is a link; the stand-in holds no document permissions.
    internal sealed partial class DocumentImpl
    {
        internal string Oid { get; set; }

        string Document._Oid => SchemaOid.Raw(Oid);
        string Document.this[OrgDbDocSaveAsEnum Options] => Path.GetExtension(Name);
        OrgDbDocTypesEnum Document.Type => IsLink ? OrgDbDocTypesEnum.ORGDB_DOC_LINKED : OrgDbDocTypesEnum.ORGDB_DOC_PACKED;
        string Document.UserType => Path.GetExtension(Name).TrimStart('.').ToUpper(CultureInfo.InvariantCulture) + " document";
        bool Document.CanRead => true;
        bool Document.CanWrite => true;
        int Document.Size => Data.Length;
        bool Document.IsUrl => IsLink;   // a link to no file (TaskManager.cs)
        string Document.LinkName => IsLink ? Name : null;
    }
}
