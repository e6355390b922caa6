// Stand-in for the CRM client's table layouts and workspaces: the client keeps its design data in
// the database, so the stand-in reads them from the open database file:
//   <layouts><layout name="Address" oid="{guid}" table="Address" staticTitle="Addresses"
//                    titleExpression="..." visible="true" height="480"/></layouts>
//   <workspaces><workspace name="Sales" oid="{guid}" title="Sales" titleExpression="..."
//                          viewState="..." visible="true"/></workspaces>
// An object id is handed out as its 16 bytes in a BSTR (_Oid), as the OrgDb server does; the
// title and view-state expressions are parser requests of the database's parser.
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using braraVio.Interop.DbServer;

    public partial class ApplicationClass
    {
        private List<XElement> DesignItems(string section, string item)
            => Database == null ? new List<XElement>()
                : XDocument.Load(Database.FileName).Root.Element(section)?.Elements(item).ToList() ?? new List<XElement>();

        internal List<TableLayout> LayoutItems() => DesignItems("layouts", "layout").Select(e => (TableLayout)new TableLayoutImpl(this, e)).ToList();

        internal List<Workspace> WorkspaceItems() => DesignItems("workspaces", "workspace").Select(e => (Workspace)new WorkspaceImpl(this, e)).ToList();

        // An item by its place in the collection or by its name.
        internal static T Named<T>(List<T> items, object varItem, Func<T, string> name) where T : class
            => varItem is int i ? (i >= 0 && i < items.Count ? items[i] : null)
                : items.FirstOrDefault(x => string.Equals(name(x), Convert.ToString(varItem), StringComparison.OrdinalIgnoreCase));

        internal static string RawOid(XElement e) => braraVio.Interop.DbServer.SchemaOid.Raw((string)e.Attribute("oid"));

        internal ParserRequest Request(XElement e, string attribute)
            => (string)e.Attribute(attribute) == null ? null
                : Database.Parser.CreateRequest((string)e.Attribute(attribute), OrgDbCreateRequestEnum.ORGDB_CREATEREQUEST_NOCHECK);
    }

    internal sealed partial class TableLayoutImpl : TableLayout
    {
        private readonly ApplicationClass _application;
        private readonly XElement _e;
        public TableLayoutImpl(ApplicationClass application, XElement e) { _application = application; _e = e; }

        public string _Oid => ApplicationClass.RawOid(_e);
        public Application Application => _application;
        public TableLayouts Parent => _application.TableLayouts;
        public string Name { get => (string)_e.Attribute("name"); set => throw NotSupported(); }
        public string DisplayName => StaticTitle ?? Name;
        public string StaticTitle { get => (string)_e.Attribute("staticTitle"); set => throw NotSupported(); }
        public ParserRequest TitlePrq => _application.Request(_e, "titleExpression");
        public Table Table => (string)_e.Attribute("table") == null ? null : _application.Database.Tables[(string)_e.Attribute("table")];
        public bool Visible => (bool?)_e.Attribute("visible") ?? true;
        public int FormDefaultHeight { get => (int?)_e.Attribute("height") ?? 0; set => throw NotSupported(); }
    }

    internal sealed partial class WorkspaceImpl : Workspace
    {
        private readonly ApplicationClass _application;
        private readonly XElement _e;
        public WorkspaceImpl(ApplicationClass application, XElement e) { _application = application; _e = e; }

        public string _Oid => ApplicationClass.RawOid(_e);
        public Application Application => _application;
        public Workspaces Parent => _application.Workspaces;
        public bool Visible => (bool?)_e.Attribute("visible") ?? true;
        public string Name { get => (string)_e.Attribute("name"); set => throw NotSupported(); }
        public string Title { get => (string)_e.Attribute("title") ?? Name; set => throw NotSupported(); }
        public string StaticTitle { get => (string)_e.Attribute("title"); set => throw NotSupported(); }
        public int ItemIndex => _e.ElementsBeforeSelf("workspace").Count();
        ParserRequest Workspace.get_TitlePrq() => _application.Request(_e, "titleExpression");
        public ParserRequest get_ViewStatePrq() => _application.Request(_e, "viewState");
    }
}
