namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    /// <summary>
    /// Where the cursor sits relative to a record.
    /// </summary>
    public enum CursorPosition
    {
        Parent,
        Direct,
        // The spellings that callers use for these values: a new record under the parent record,
        // or the record itself.
        OnRootLevelBase = Parent,
        OnRootLevel = Direct,
        // No record: the values are written into the table's current record.
        BeforeFirst,
    }
}
