/*
 * Paging settings for one client kind. pageSize defaults to 50 and pagesToAutoShortcut to 20 when
 * the attribute is absent. The tag constants keep the attribute names and the property keys
 * identical.
 */
namespace braraVio.Web.Configuration
{
    using System.Configuration;

    public class ClientConfiguration : ConfigurationElement
    {
        public const string PageSizeTag = "pageSize";

        public const string PagesToAutoShortcutTag = "pagesToAutoShortcut";

        [ConfigurationProperty(PageSizeTag, DefaultValue = 50, IsRequired = false)]
        public int PageSize
        {
            // The attribute declares an int, so the configuration system converts the text before
            // this cast.
            get { return (int)this[PageSizeTag]; }
            set { this[PageSizeTag] = value; }
        }

        [ConfigurationProperty(PagesToAutoShortcutTag, DefaultValue = 20, IsRequired = false)]
        public int PagesToAutoShortcut
        {
            get { return (int)this[PagesToAutoShortcutTag]; }
            set { this[PagesToAutoShortcutTag] = value; }
        }
    }
}
