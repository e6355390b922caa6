/*
 * Three kinds of group: Default, Selection and Search, with the values 0 to 2.
 */
namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    public enum GroupKind
    {
        Default,
        Selection,
        Search,
    }
}
