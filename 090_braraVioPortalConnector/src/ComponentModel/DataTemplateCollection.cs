using System.Collections.ObjectModel;

namespace braraVio.PortalConnector.ComponentModel {
    /// <summary>
    /// The templates of a DynamicTemplateSelector, in the order written in XAML.
    /// </summary>
    public class DataTemplateCollection : Collection<DynamicDataTemplate> {
    }
}
