namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    /// <summary>
    /// Where the cursor sits relative to a record.
    /// </summary>
    public enum CursorPosition
    {
        Parent,
        Direct,
    }
}
