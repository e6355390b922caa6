namespace braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio
{
    public enum QueryType : int
    {
        Default = 0,
        Constant = 1,
        /// <summary>
        /// Explicit numbers keep stored query types stable.
        /// </summary>
        ParserRequest = 2,
        // The spelling of the ePost filing (077) and the add-in (046): a mapping whose value is not
        // an Outlook column.
        Query = ParserRequest
    }
}
