namespace braraVio.Web.ComponentModel
{
    /// <summary>
    /// Marks the controllers that serve one kind of org data record as JSON (addresses, contacts,
    /// processes, activities). No caller goes through it.
    /// </summary>
    public interface IBraraVioDataController
    {
    }
}
