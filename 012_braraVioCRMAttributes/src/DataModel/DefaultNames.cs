namespace braraVio.CRM.Attributes.DataModel
{
    /// <summary>
    /// The placeholder names that a value row of the attribute config tables may hold in Wert:
    /// one value per database user, the current date, and the date picker that stands in for it
    /// in the window (the names the web control 076 and the window 052 use for the same rows).
    /// </summary>
    public static class DefaultNames
    {
        public const string Username = "<Benutzername>";
        public const string CurrentDate = "<Datum>";
        public const string ContentPicker = "<DatePickerControl>";
    }
}
