using System.Threading.Tasks;

namespace braraVio.ePost.Filing
{
    /// <summary>
    /// An item that the mail client can delete once it has been filed (the setting "delete after
    /// filing").
    /// </summary>
    public interface IDeletable
    {
        Task DeleteAsync();
    }
}
