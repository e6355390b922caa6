using braraVio.Interop.DbServer;

namespace braraVio.Core.Parser.Contracts
{
    /// <summary>How a parser request is created (the server's OrgDbCreateRequestEnum).</summary>
    public enum CreateRequestOption
    {
        None = OrgDbCreateRequestEnum.ORGDB_CREATEREQUEST_NORMAL
    }
}
