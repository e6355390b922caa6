namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    /// <summary>
    /// Byte-backed values with Default as zero, so an unset field reads as Default.
    /// </summary>
    public enum SaveLocations : byte
    {
        Default = 0x0,
        Internal = 0x1,
        External = 0x2,
        // The spellings that callers use for these values.
        Database = Internal,
        FileSystem = External
    }
}
