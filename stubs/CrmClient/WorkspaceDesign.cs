// Stand-in for the CRM client's workspace groups, the columns and frames of its workspaces, its
// fonts and image lists, as the client keeps them in the database; the stand-in reads them from the
// open database file (beside the layouts and workspaces of Design.cs):
//   <orgdb selectViewWidth="3000">
//   <workspaceGroups><workspaceGroup name="Sales" title="Sales" titleExpression="..." permission="Sales">
//       <properties><property name="Color">blue</property></properties>
//       <workspace name="Customers"/></workspaceGroup></workspaceGroups>
//   <workspaces><workspace name="Customers" permission="Sales"><icon>base64 of an .ico</icon><properties/>
//       <column width="3000"><frame layout="Address" height="1500"/><frame><column>...</column></frame></column>
//   </workspace></workspaces>
//   <fonts><font name="Highlight" face="Arial" size="10" bold="true" italic="false" underline="false" color="255"/></fonts>
//   <defaultFonts><staticFont face="Tahoma" size="8"/><dynamicFont/><editableFont/><listFont/></defaultFonts>
//   <imageLists><imageList name="Status"><image key="open">base64 of an .ico</image></imageList></imageLists>
// A frame with a layout shows that table layout, a frame with columns holds them. A group or
// workspace with a permission can be used by the users who hold it. The mode (use or design) is
// kept as set.
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml.Linq;
    using braraVio.Interop.DbServer;

    public partial class ApplicationClass
    {
        public OrgDataModeEnum Mode { get; set; }

        public int SelectViewWidth => (int?)DesignRoot()?.Attribute("selectViewWidth") ?? 0;

        public Fonts Fonts => new FontsImpl(this, DesignItems("fonts", "font"));

        public DefaultFonts DefaultFonts => new DefaultFontsImpl(this, DesignRoot()?.Element("defaultFonts"));

        public ImageLists ImageLists => new ImageListsImpl(this, DesignItems("imageLists", "imageList"));

        internal List<WorkspaceGroup> WorkspaceGroupItems() => DesignItems("workspaceGroups", "workspaceGroup").Select(e => (WorkspaceGroup)new WorkspaceGroupImpl(this, e)).ToList();

        private XElement DesignRoot() => Database == null ? null : XDocument.Load(Database.FileName).Root;

        internal Permission Permission(XElement e)
            => (string)e.Attribute("permission") == null ? null : new PermissionImpl((string)e.Attribute("permission"));

        // Without a permission everybody may use the item, else the users who hold it.
        internal bool CanUse(XElement e)
            => (string)e.Attribute("permission") == null
               || Database.Users.CurrentUser.get_Permissions().Cast<Permission>().Any(p => string.Equals(p.Name, (string)e.Attribute("permission"), StringComparison.OrdinalIgnoreCase));

        internal static IEnumerable<XElement> Children(XElement e, string name) => e?.Elements(name) ?? Enumerable.Empty<XElement>();
    }

    internal sealed class WorkspaceGroupImpl : WorkspaceGroup
    {
        private readonly ApplicationClass _application;
        private readonly XElement _e;
        public WorkspaceGroupImpl(ApplicationClass application, XElement e) { _application = application; _e = e; }

        public string _Oid => ApplicationClass.RawOid(_e);
        public Application Application => _application;
        public WorkspaceGroups Parent => _application.WorkspaceGroups;
        public string Name { get => (string)_e.Attribute("name"); set => throw NotSupported(); }
        public string Title { get => (string)_e.Attribute("title") ?? Name; set => throw NotSupported(); }
        public string StaticTitle { get => (string)_e.Attribute("title"); set => throw NotSupported(); }
        public ParserRequest TitlePrq => _application.Request(_e, "titleExpression");
        public ParserRequest get_ViewStatePrq() => _application.Request(_e, "viewState");
        public GroupedWorkspaces Workspaces => new GroupedWorkspacesImpl(this, ApplicationClass.Children(_e, "workspace")
            .Select(w => _application.Workspaces.IsItem((string)w.Attribute("name")) ? _application.Workspaces[(string)w.Attribute("name")] : null).Where(w => w != null).ToList());
        public bool CanUse => _application.CanUse(_e);
        public Permission Permission => _application.Permission(_e);
        Permission WorkspaceGroup.get_Permission() => Permission;
        public Properties Properties => new PropertiesImpl(_e.Element("properties"));
        public int ItemIndex => _e.ElementsBeforeSelf("workspaceGroup").Count();
        void WorkspaceGroup.Drop() => throw NotSupported();
        void WorkspaceGroup.set_Permission(object ppPermission) => throw NotSupported();
        void WorkspaceGroup.set_TitlePrq(object ppTitlePrq) => throw NotSupported();
        void WorkspaceGroup.set_ViewStatePrq(object ppPrq) => throw NotSupported();
        string WorkspaceGroup.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class GroupedWorkspacesImpl : GroupedWorkspaces
    {
        private readonly List<Workspace> _items;
        public GroupedWorkspacesImpl(WorkspaceGroup parent, List<Workspace> items) { Parent = parent; _items = items; }
        public Application Application => Parent.Application;
        public WorkspaceGroup Parent { get; }
        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public bool IsItem(object varItem) => ApplicationClass.Named(_items, varItem, w => w.Name) != null;
        public Workspace this[object varItem] => ApplicationClass.Named(_items, varItem, w => w.Name) ?? throw ApplicationClass.NotFound(varItem);
    }

    internal sealed partial class WorkspaceImpl
    {
        public WorkspaceColumns Columns => new WorkspaceColumnsImpl(_application, this, _e);
        public bool CanUse => _application.CanUse(_e);
        public Permission Permission => _application.Permission(_e);
        Permission Workspace.get_Permission() => Permission;
        public ParserRequest TitlePrq => _application.Request(_e, "titleExpression");
        public bool HasIcon => _e.Element("icon") != null;
        public void SaveIcon(string bstrFileName) => File.WriteAllBytes(bstrFileName, Convert.FromBase64String(_e.Element("icon")?.Value ?? throw ApplicationClass.NotFound("icon")));
        public Properties Properties => new PropertiesImpl(_e.Element("properties"));
    }

    internal sealed class WorkspaceColumnsImpl : WorkspaceColumns
    {
        private readonly ApplicationClass _application;
        private readonly List<WorkspaceColumn> _items;
        public WorkspaceColumnsImpl(ApplicationClass application, object parent, XElement e)
        {
            _application = application;
            Parent = parent;
            _items = ApplicationClass.Children(e, "column").Select(c => (WorkspaceColumn)new WorkspaceColumnImpl(application, this, c)).ToList();
        }

        public Application Application => _application;
        public object Parent { get; }
        public Workspace _Parent => Parent as Workspace;
        public bool Visible => true;
        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public WorkspaceColumn this[object varItem] => varItem is int i && i >= 0 && i < _items.Count ? _items[i] : throw ApplicationClass.NotFound(varItem);
        public bool IsItem(object varItem) => varItem is int i && i >= 0 && i < _items.Count;
        public int IndexOfItem(object varItem) => _items.IndexOf(varItem as WorkspaceColumn);
        public WorkspaceColumn Create(int lIndex) => throw new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class WorkspaceColumnImpl : WorkspaceColumn
    {
        private readonly ApplicationClass _application;
        private readonly XElement _e;
        public WorkspaceColumnImpl(ApplicationClass application, WorkspaceColumns parent, XElement e) { _application = application; Parent = parent; _e = e; }

        public string _Oid => ApplicationClass.RawOid(_e);
        public Application Application => _application;
        public WorkspaceColumns Parent { get; }
        public bool Visible => true;
        public int Width { get => (int?)_e.Attribute("width") ?? 0; set => throw new NotSupportedException("Not part of the CRM client stand-in."); }
        public WorkspaceFrames Frames => new WorkspaceFramesImpl(_application, this, _e);
        public Properties Properties => new PropertiesImpl(_e.Element("properties"));
        public int ItemIndex => _e.ElementsBeforeSelf("column").Count();
        public void Drop() => throw new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class WorkspaceFramesImpl : WorkspaceFrames
    {
        private readonly List<WorkspaceFrame> _items;
        public WorkspaceFramesImpl(ApplicationClass application, WorkspaceColumn parent, XElement e)
        {
            Application = application;
            Parent = parent;
            _items = ApplicationClass.Children(e, "frame").Select(f => (WorkspaceFrame)new WorkspaceFrameImpl(application, this, f)).ToList();
        }

        public Application Application { get; }
        public WorkspaceColumn Parent { get; }
        public bool Visible => true;
        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public WorkspaceFrame this[object varItem] => varItem is int i && i >= 0 && i < _items.Count ? _items[i] : throw ApplicationClass.NotFound(varItem);
        public bool IsItem(object varItem) => varItem is int i && i >= 0 && i < _items.Count;
        public int IndexOfItem(object varItem) => _items.IndexOf(varItem as WorkspaceFrame);
        public WorkspaceFrame Create(int lIndex) => throw new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class WorkspaceFrameImpl : WorkspaceFrame
    {
        private readonly ApplicationClass _application;
        private readonly XElement _e;
        public WorkspaceFrameImpl(ApplicationClass application, WorkspaceFrames parent, XElement e) { _application = application; Parent = parent; _e = e; }

        public string _Oid => ApplicationClass.RawOid(_e);
        public Application Application => _application;
        public WorkspaceFrames Parent { get; }
        public bool Visible => true;
        public int Height { get => (int?)_e.Attribute("height") ?? 0; set => throw new NotSupportedException("Not part of the CRM client stand-in."); }
        public OrgDataWorkspaceFrameTypesEnum Type
        {
            get => (string)_e.Attribute("layout") != null ? OrgDataWorkspaceFrameTypesEnum.ORGDATA_WSFTYPE_TABLELAYOUT
                : _e.Element("column") != null ? OrgDataWorkspaceFrameTypesEnum.ORGDATA_WSFTYPE_COLUMNS : OrgDataWorkspaceFrameTypesEnum.ORGDATA_WSFTYPE_EMPTY;
            set => throw new NotSupportedException("Not part of the CRM client stand-in.");
        }
        public TableLayout TableLayout
        {
            get => (string)_e.Attribute("layout") == null ? null : _application.TableLayouts[(string)_e.Attribute("layout")];
            set => throw new NotSupportedException("Not part of the CRM client stand-in.");
        }
        public WorkspaceColumns Columns => new WorkspaceColumnsImpl(_application, this, _e);
        public Properties Properties => new PropertiesImpl(_e.Element("properties"));
        public int ItemIndex => _e.ElementsBeforeSelf("frame").Count();
        public void Drop() => throw new NotSupportedException("Not part of the CRM client stand-in.");
    }

    // The client's properties of a design item (read only here).
    internal sealed class PropertiesImpl : Properties
    {
        private readonly List<Property> _items;
        public PropertiesImpl(XElement e) { _items = ApplicationClass.Children(e, "property").Select(p => (Property)new PropertyImpl(this, p)).ToList(); }

        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public void Refresh() { }
        public Property this[object varItem] => ApplicationClass.Named(_items, varItem, p => p.Name) ?? throw ApplicationClass.NotFound(varItem);
        public bool IsItem(object varItem) => ApplicationClass.Named(_items, varItem, p => p.Name) != null;
        public Property Create(string bstrName, object varValue) => throw new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class PropertyImpl : Property
    {
        private readonly XElement _e;
        public PropertyImpl(Properties parent, XElement e) { Parent = parent; _e = e; }

        public string _Oid => ApplicationClass.RawOid(_e);
        public Properties Parent { get; }
        public string Name { get => (string)_e.Attribute("name"); set => throw NotSupported(); }
        public object Value { get => _e.Value; set => throw NotSupported(); }
        public string Comment { get => (string)_e.Attribute("comment") ?? ""; set => throw NotSupported(); }
        public int ItemIndex => _e.ElementsBeforeSelf("property").Count();
        public void Drop() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class FontImpl : Font
    {
        private readonly XElement _e;
        public FontImpl(Application application, object parent, string name, XElement e) { Application = application; Parent = parent; Name = (string)e?.Attribute("name") ?? name; _e = e; }

        public Application Application { get; }
        public object Parent { get; }
        public string Name { get; set; }
        public string FaceName { get => (string)_e?.Attribute("face") ?? ""; set => throw NotSupported(); }
        public double Size { get => (double?)_e?.Attribute("size") ?? 0; set => throw NotSupported(); }
        public bool Bold { get => (bool?)_e?.Attribute("bold") ?? false; set => throw NotSupported(); }
        public bool Italic { get => (bool?)_e?.Attribute("italic") ?? false; set => throw NotSupported(); }
        public bool Underline { get => (bool?)_e?.Attribute("underline") ?? false; set => throw NotSupported(); }
        public int Color { get => (int?)_e?.Attribute("color") ?? 0; set => throw NotSupported(); }
        public string Comment { get => (string)_e?.Attribute("comment") ?? ""; set => throw NotSupported(); }
        public int ItemIndex => _e?.ElementsBeforeSelf().Count() ?? 0;
        public void Drop() => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class FontsImpl : Fonts
    {
        private readonly List<Font> _items;
        public FontsImpl(Application application, List<XElement> fonts) { Application = application; _items = fonts.Select(f => (Font)new FontImpl(application, this, null, f)).ToList(); }

        public Application Application { get; }
        public Application Parent => Application;
        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public Font this[object varItem] => ApplicationClass.Named(_items, varItem, f => f.Name) ?? throw ApplicationClass.NotFound(varItem);
        public bool IsItem(object varItem) => ApplicationClass.Named(_items, varItem, f => f.Name) != null;
    }

    internal sealed class DefaultFontsImpl : DefaultFonts
    {
        private readonly Application _application;
        private readonly XElement _e;
        public DefaultFontsImpl(Application application, XElement e) { _application = application; _e = e; }

        private Font Font(string name) => new FontImpl(_application, this, name, _e?.Element(char.ToLowerInvariant(name[0]) + name.Substring(1)));
        public Font StaticFont => Font("StaticFont");
        public Font DynamicFont => Font("DynamicFont");
        public Font EditableFont => Font("EditableFont");
        public Font ListFont => Font("ListFont");
    }

    internal sealed class ImageListsImpl : ImageLists
    {
        private readonly List<ImageList> _items;
        public ImageListsImpl(Application application, List<XElement> lists) { Application = application; _items = lists.Select(l => (ImageList)new ImageListImpl(l)).ToList(); }

        public Application Application { get; }
        public Application Parent => Application;
        public int Count => _items.Count;
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
        public ImageList this[object varItem] => ApplicationClass.Named(_items, varItem, l => l.Name) ?? throw ApplicationClass.NotFound(varItem);
        public bool IsItem(object varItem) => ApplicationClass.Named(_items, varItem, l => l.Name) != null;
        public Property Create(string bstrName, object varValue) => throw new NotSupportedException("Not part of the CRM client stand-in.");
    }

    // An image list of the client, also seen as the common controls' image list: its pictures are
    // numbered from 1 and have keys.
    internal sealed class ImageListImpl : ImageList, mscomctl.ImageList, mscomctl.ListImages
    {
        private readonly XElement _e;
        public ImageListImpl(XElement e) { _e = e; }

        private List<XElement> Images => _e.Elements("image").ToList();
        private XElement Image(object index) => index is string key ? Images.FirstOrDefault(i => (string)i.Attribute("key") == key)
            : Convert.ToInt32(index) >= 1 && Convert.ToInt32(index) <= Images.Count ? Images[Convert.ToInt32(index) - 1] : null;

        public string Name => (string)_e.Attribute("name");
        public void SaveImage(object varIndex, string bstrFileName) => File.WriteAllBytes(bstrFileName, Convert.FromBase64String((Image(varIndex) ?? throw ApplicationClass.NotFound(varIndex)).Value));
        public mscomctl.ListImages ListImages => this;
        int mscomctl.ListImages.Count => Images.Count;
        mscomctl.ListImage mscomctl.ListImages.this[object Index] => new ListImageImpl((string)(Image(Index) ?? throw ApplicationClass.NotFound(Index)).Attribute("key"));
        public void Drop() => throw NotSupported();
        public void Save(string bstrFileName) => throw NotSupported();
        public void Load(string bstrFileName) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed class ListImageImpl : mscomctl.ListImage
    {
        public ListImageImpl(string key) { Key = key ?? ""; }
        public string Key { get; }
    }
}
