/*
 * Holds process-wide static state: the organisation database and application, tenant number,
 * license flag and SQL flag. The private constructor prevents instances. OrgDB must be assigned
 * before any QueryBuilder is constructed.
 */
using braraVio.Interop.Data;

namespace braraVio.CRM.AttributeFilterWizard.DbServer
{
    public class Server
    {
        private static braraVio.Interop.DbServer.Database _odb;
        private static Application _application;

        private Server() { }

        public static braraVio.Interop.DbServer.Database OrgDB
        {
            get { return _odb; }
            set { _odb = value; }
        }

        public static braraVio.Interop.Data.Application OrgApplication
        {
            get { return _application; }
            set { _application = value; }
        }

        public static int TenantNumber { get; set; }

        public static bool HasLicense { get; set; }

        public static bool IsSqlDb { get; set; }
    }
}
