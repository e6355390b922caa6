// Stand-in for the OrgDb server's storage: one plain XML database file (format in the README),
// loaded at Open and written back on Commit or after each change outside a transaction.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;

namespace braraVio.Interop.DbServer
{
    internal sealed class OrgDbFile
    {
        public OrgDbFile(string path) { Path = path; Root = XDocument.Load(path).Root; }
        public string Path { get; }
        public XElement Root { get; private set; }
        private XElement _snapshot;

        public bool Transacting => _snapshot != null;
        public void Begin() { if (_snapshot == null) _snapshot = new XElement(Root); }
        public void Commit() { _snapshot = null; Save(); }
        public void Rollback() { if (_snapshot != null) { Root.ReplaceAll(_snapshot.Attributes(), _snapshot.Nodes()); _snapshot = null; } }
        public void Changed() { if (!Transacting) Save(); }
        private void Save() => new XDocument(Root).Save(Path);

        public XElement Section(string name)
        {
            var e = Root.Element(name);
            if (e == null) Root.Add(e = new XElement(name));
            return e;
        }

        public static COMException Error(OrgDbErrorEnum code, string text) => new COMException(text, (int)code);

        // Values are stored as text with a type attribute: string, int, double, bool or date.
        public static object Read(XElement e)
        {
            if (e == null || (e.IsEmpty && e.Attribute("type") == null)) return null;
            var v = e.Value;
            switch ((string)e.Attribute("type"))
            {
                case "int": return int.Parse(v, CultureInfo.InvariantCulture);
                case "double": return double.Parse(v, CultureInfo.InvariantCulture);
                case "bool": return bool.Parse(v);
                case "date": return DateTime.Parse(v, CultureInfo.InvariantCulture);
                default: return v;
            }
        }

        public static void Write(XElement e, object value)
        {
            if (value is Enum) value = Convert.ToInt32(value, CultureInfo.InvariantCulture);   // an enum reaches COM as its number
            string type = value is int || value is short || value is long ? "int" : value is double || value is float || value is decimal ? "double"
                : value is bool ? "bool" : value is DateTime ? "date" : null;
            e.SetAttributeValue("type", type);
            e.Value = value is DateTime d ? d.ToString("o", CultureInfo.InvariantCulture) : Convert.ToString(value, CultureInfo.InvariantCulture) ?? "";
        }

        public static XElement Named(XElement parent, string child, object item)
        {
            if (item is int i) return parent.Elements(child).ElementAtOrDefault(i);
            var name = Convert.ToString(item, CultureInfo.InvariantCulture);
            return parent.Elements(child).FirstOrDefault(x => string.Equals((string)x.Attribute("name"), name, StringComparison.OrdinalIgnoreCase));
        }
    }
}
