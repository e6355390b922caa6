namespace braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio
{
    public enum QueryType : int
    {
        Default = 0,
        Constant = 1,
        /// <summary>
        /// Explicit numbers keep stored query types stable.
        /// </summary>
        ParserRequest = 2
    }
}
