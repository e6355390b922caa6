namespace braraVio.Metadata.Contracts.Enums
{
    /// <summary>
    /// How strictly access is granted where no access vector decides (setting Database.Settings.PolicyRestrictionLevel).
    /// </summary>
    public enum PolicyRestrictionLevel
    {
        Off = 0,
        None = Off,
        Relaxed = 1,
        Restricted = 2
    }
}
