namespace braraVio.Outlook.Synchronisation.API.Enums.BraraVio
{
    /// <summary>
    /// Feature group names; the members are used as group values.
    /// </summary>
    public enum OrgFeatureGroup
    {
        Standard,
        // The group that the sync puts the user's new "OutlookFavorit" markers into.
        DiverseInformationen,
    }
}
