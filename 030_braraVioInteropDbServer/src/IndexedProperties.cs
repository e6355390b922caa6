// The server's properties that its type library gives only as get_/set_ methods or as a named
// indexer with optional parameters, which C# cannot declare on the interfaces: here they stand as
// extension properties, so callers read and set them by name.
namespace braraVio.Interop.DbServer
{
    public static class IndexedProperties
    {
        extension(Tables tables)
        {
            public Tenant ActiveTenant
            {
                get => tables.get_ActiveTenant();
                set => tables.set_ActiveTenant(value);
            }
        }

        extension(Tenant tenant)
        {
            public string DisplayName => tenant[OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL];

            public Permission Permission => tenant.get_Permission();
        }

        extension(Field self)
        {
            public PersistVar LookupValues => self.get_LookupValues();
        }

        extension(UserMark userMark)
        {
            public System.Array MarkedRecords => userMark.get_MarkedRecords();
        }

        // Named indexers that C# callers (065) ask for by their accessor, as the type library gives it.
        public static int get_UsersCount(this License license, OrgDbUserActivityEnum Activity = OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT) => license[Activity];

        public static string get_DisplayName(this BinaryObject binaryObject, OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => binaryObject[Options];

        public static string get_DisplayName(this Tenant tenant, OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL) => tenant[Options];

        // License.HasFeature[FeatureCode], which C# cannot declare beside the UsersCount indexer: the
        // task manager (084) asks for it as a method; it is read by name, through IDispatch.
        public static bool HasFeature(this License license, string FeatureCode)
            => (bool)license.GetType().InvokeMember("HasFeature", System.Reflection.BindingFlags.GetProperty, null, license, new object[] { FeatureCode });
    }
}
