using System.Threading.Tasks;
using System.Windows.Media;
using Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Capabilities
{
    /// <summary>
    /// An Outlook element that can be filed into a CRM record: it answers the queries of the
    /// table's import configuration.
    /// </summary>
    public interface IFileable : ISynchronizable
    {
        string DataType { get; }
        string FileType { get; }
        ImageSource Image { get; }
        string Text { get; }
        Task BeginQuery(object importType = null);
        void EndQuery();
        Task<object> Query(string key);
        Task<object> Query(string key, int index);
        bool RespondsTo(string key);
        Folder GetCurrentFolder();
    }
}
