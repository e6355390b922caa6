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
        // The spellings that callers use for these values, matched by meaning: a constant that
        // has no Outlook column and is written on create, a CRM expression that is read but not
        // written, a field mapped both ways.
        Format = Constant,
        Skip = Constant,
        Used = Constant,
        FindFeatures = Constant,
        InField = Constant,
        Frequency = Constant,
        Local = Constant,
        AppointmentsCompare = Constant,
        Function = ParserRequest,
        Expression = ParserRequest,
        Field = ParserRequest,
        Select = ParserRequest,
        IsMultiOption = ParserRequest,
        SEARCH = ParserRequest,
        CloudFallback = ParserRequest,
        Compare = Default,
        Outlook = Default,
    }
}
