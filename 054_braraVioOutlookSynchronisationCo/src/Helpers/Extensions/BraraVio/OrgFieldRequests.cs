using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.BraraVio
{
    /// <summary>
    /// The parser requests of a field as properties: the server's type library gives them as
    /// get_ methods, which C# cannot declare as properties of the interface.
    /// </summary>
    public static class OrgFieldRequests
    {
        extension(Field orgField)
        {
            public ParserRequest SaveCheckErrorMessagePrq => orgField.get_SaveCheckErrorMessagePrq();
        }
    }
}
