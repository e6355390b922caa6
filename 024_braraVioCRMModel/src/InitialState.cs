/*
 * Holds the active workspace group, workspace, table layout, table, parent record oid and tenant.
 * It also carries a flag for showing the records of all tenants. All of these are plain settable
 * properties.
 */
namespace braraVio.CRM.Model
{
    using Interop.Data;
    using Interop.DbServer;

    public class InitialState
    {
        public WorkspaceGroup ActiveWSGroup { get; set; }
        public Workspace ActiveWS { get; set; }
        public TableLayout ActiveTL { get; set; }
        public Table ActiveTable { get; set; }
        public string ActiveTableParentOid { get; set; }
        public Tenant ActiveTenant { get; set; }
        public bool ShowRecordsForAllTenants { get; set; }
    }
}
