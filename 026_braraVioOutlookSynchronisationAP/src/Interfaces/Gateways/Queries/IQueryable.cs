using System.Threading.Tasks;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Queries
{
    /// <summary>
    /// Answers the queries of an import configuration by key.
    /// </summary>
    public interface IQueryable
    {
        Task BeginQuery(object importType);
        void EndQuery();
        Task<object> Query(string key);
        Task<object> Query(string key, int index);
        bool RespondsTo(string key);
    }
}
