namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    /// <summary>
    /// How a field mapping query is to be evaluated.
    /// </summary>
    public enum QueryType
    {
        Default,
        Constant,
        ParserRequest,
    }
}
