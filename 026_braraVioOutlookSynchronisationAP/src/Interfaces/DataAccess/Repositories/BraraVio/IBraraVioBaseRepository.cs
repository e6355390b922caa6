namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio
{
    /// <summary>
    /// The database and table that the sync's CRM repositories work on.
    /// </summary>
    public interface IBraraVioBaseRepository : IOrgBaseRepository
    {
    }
}
