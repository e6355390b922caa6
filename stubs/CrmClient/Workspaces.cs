// Stand-in for the CRM client's table layouts, workspaces and workspace groups. The stand-in draws
// no desktop: the layouts, workspaces and workspace groups are those of the database file (Design.cs,
// WorkspaceDesign.cs), no item can be created, and the active one is whatever a caller set (at first none).
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections;
    using System.Linq;
    using System.Runtime.InteropServices;

    public partial class ApplicationClass
    {
        private TableLayouts _tableLayouts;
        private Workspaces _workspaces;
        private WorkspaceGroups _workspaceGroups;

        public TableLayouts TableLayouts => _tableLayouts ?? (_tableLayouts = new TableLayoutsImpl(this));
        public Workspaces Workspaces => _workspaces ?? (_workspaces = new WorkspacesImpl(this));
        public WorkspaceGroups WorkspaceGroups => _workspaceGroups ?? (_workspaceGroups = new WorkspaceGroupsImpl(this));
        public TableLayout ActiveTableLayout => TableLayouts.ActiveTableLayout;

        internal static COMException NotFound(object item) => new COMException("The CRM client stand-in has no '" + item + "'.", unchecked((int)0x80020006));
    }

    internal sealed class TableLayoutsImpl : TableLayouts
    {
        public TableLayoutsImpl(Application application) { Application = application; }
        public Application Application { get; }
        public Application Parent => Application;
        public int Count => ((ApplicationClass)Application).LayoutItems().Count;
        public IEnumerator GetEnumerator() => ((ApplicationClass)Application).LayoutItems().GetEnumerator();
        public bool IsItem(object varItem) => ApplicationClass.Named(((ApplicationClass)Application).LayoutItems(), varItem, l => l.Name) != null;
        public TableLayout this[object varItem] => ApplicationClass.Named(((ApplicationClass)Application).LayoutItems(), varItem, l => l.Name) ?? throw ApplicationClass.NotFound(varItem);
        public TableLayout ActiveTableLayout { get; set; }
    }

    internal sealed class WorkspacesImpl : Workspaces
    {
        public WorkspacesImpl(Application application) { Application = application; }
        public Application Application { get; }
        public Application Parent => Application;
        public int Count => ((ApplicationClass)Application).WorkspaceItems().Count;
        public IEnumerator GetEnumerator() => ((ApplicationClass)Application).WorkspaceItems().GetEnumerator();
        public bool IsItem(object varItem) => ApplicationClass.Named(((ApplicationClass)Application).WorkspaceItems(), varItem, w => w.Name) != null;
        public int IndexOfItem(object varItem) => ((ApplicationClass)Application).WorkspaceItems().FindIndex(w => string.Equals(w.Name, Convert.ToString(varItem), StringComparison.OrdinalIgnoreCase));
        public Workspace this[object varItem] => ApplicationClass.Named(((ApplicationClass)Application).WorkspaceItems(), varItem, w => w.Name) ?? throw ApplicationClass.NotFound(varItem);
        public Workspace Create(string bstrName) => throw new NotSupportedException("Not part of the CRM client stand-in.");
        public Workspace ActiveWorkspace { get; set; }
    }

    internal sealed class WorkspaceGroupsImpl : WorkspaceGroups
    {
        public WorkspaceGroupsImpl(Application application) { Application = application; }
        public Application Application { get; }
        public Application Parent => Application;
        public int Count => ((ApplicationClass)Application).WorkspaceGroupItems().Count;
        public IEnumerator GetEnumerator() => ((ApplicationClass)Application).WorkspaceGroupItems().GetEnumerator();
        public bool IsItem(object varItem) => ApplicationClass.Named(((ApplicationClass)Application).WorkspaceGroupItems(), varItem, g => g.Name) != null;
        public int IndexOfItem(object varItem) => ((ApplicationClass)Application).WorkspaceGroupItems().FindIndex(g => string.Equals(g.Name, Convert.ToString(varItem), StringComparison.OrdinalIgnoreCase));
        public WorkspaceGroup this[object varItem] => ApplicationClass.Named(((ApplicationClass)Application).WorkspaceGroupItems(), varItem, g => g.Name) ?? throw ApplicationClass.NotFound(varItem);
        public WorkspaceGroup Create(int lIndex, string bstrName) => throw new NotSupportedException("Not part of the CRM client stand-in.");
        public WorkspaceGroup ActiveWorkspaceGroup { get; set; }
    }
}
