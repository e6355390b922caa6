namespace braraVio.Outlook.Synchronisation.API.Enums.Outlook
{
    /// <summary>
    /// Filing behaviour; None turns filing off.
    /// </summary>
    public enum FilingMode
    {
        None,
        Search,
        Direct,
        Directer,
    }
}
