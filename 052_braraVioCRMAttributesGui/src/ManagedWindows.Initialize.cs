using DBAPI = braraVio.Interop.DbServer;
using ORGAPI = braraVio.Interop.Data;

namespace braraVio.CRM.Attributes.Gui {

    /// <summary>
    /// The IWindows member that the window overloads call first: it keeps the host application,
    /// opens the window's own database session on the same tenant, and takes a snapshot of what
    /// the user has active in the client (workspace group, workspace, table layout, table and the
    /// master record the table shows).
    /// </summary>
    public partial class ManagedWindows
    {
        public void Initialize(ORGAPI.Application application) {
            _orgData = application;
            _dbNewSession = application.Database.NewSession();
            DBAPI.Table activeTable = application.ActiveTable;
            DBAPI.Table activeMaster = activeTable == null ? null : activeTable.ActiveMaster;
            _initialState = new Model.InitialState {
                ActiveWSGroup = application.WorkspaceGroups.ActiveWorkspaceGroup,
                ActiveWS = application.Workspaces.ActiveWorkspace,
                ActiveTL = application.ActiveTableLayout,
                ActiveTable = activeTable,
                ActiveTableParentOid = activeMaster == null || activeMaster.Eof ? null : activeMaster.RecordOid,
                ActiveTenant = application.Database.Tables.get_ActiveTenant(),
                ShowRecordsForAllTenants = application.Database.Tables.ShowRecordsForAllTenants
            };
            _dbNewSession.Tables.set_ActiveTenant(_initialState.ActiveTenant);
            _dbNewSession.Tables.ShowRecordsForAllTenants = _initialState.ShowRecordsForAllTenants;
            _initialized = true;
        }
    }
}
