namespace braraVio.Web.ComponentModel
{
    /// <summary>
    /// The names of the site's cookies, query arguments and request items.
    /// </summary>
    public enum BraraVioWebTags
    {
        braraVioAgentCaps,
        braraVioDomain,
        braraVioProvider,
        braraVioQuery,
        braraVioUser
    }
}
