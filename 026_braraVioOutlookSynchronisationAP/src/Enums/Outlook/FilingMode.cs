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
        // The spelling of the Outlook add-in's ribbon (046): filing straight into the import table.
        DirectStore = Directer,
    }
}
