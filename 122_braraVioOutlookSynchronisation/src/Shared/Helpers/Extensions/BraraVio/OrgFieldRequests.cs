using braraVio.Interop.DbServer;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.BraraVio
{
    /// <summary>
    /// The parser requests of a field as properties: the server's type library gives them as
    /// get_ methods, which C# cannot declare as properties of the interface (the ePost filing, 077,
    /// reads the save check's message of the field that refused a write).
    /// </summary>
    public static class OrgFieldRequests
    {
        extension(Field orgField)
        {
            public ParserRequest SaveCheckErrorMessagePrq => orgField.get_SaveCheckErrorMessagePrq();
        }
    }
}
