namespace braraVio.Web.Administration
{
    /// <summary>
    /// The site's WCF support service: IoCConfig registers it and a ServiceHost for it
    /// ("SupportServiceHost"). No file of the site names an operation of it or opens the host.
    /// </summary>
    public class SupportService
    {
    }
}
