/*
 * Organisation feature groups; Standard, zero, is the only defined member.
 */
namespace braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio
{
    public enum OrgFeatureGroup : int
    {
        Standard = 0
    }
}
