// The OrgDb stand-in's tenant names (the Outlook add-in, 046, shows the active tenant): the title,
// or the name and the title.
namespace braraVio.Interop.DbServer
{
    internal sealed partial class TenantImpl
    {
        string Tenant.this[OrgDbDisplayNameEnum Options]
            => Options == OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NAMEANDTITLE && Title != Name ? Name + " (" + Title + ")" : Title;
    }
}
