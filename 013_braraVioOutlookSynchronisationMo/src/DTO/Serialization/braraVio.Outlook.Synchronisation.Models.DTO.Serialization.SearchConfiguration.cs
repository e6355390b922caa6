using System.Collections.Generic;
using System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents a XML seach configuration definition 
    /// </summary>
    [XmlRoot("SearchConfiguration")]
    public sealed class SearchConfiguration
    {
        /// <summary>
        ///     Defines a property name for this class type.
        /// </summary>
        public const string PropertyName = nameof(SearchConfiguration);
        /// <summary>
        ///      Gets or sets a list of search conditions <seealso cref="SearchCategory" />
        /// </summary>
        [XmlArray("SearchConditions"),
         XmlArrayItem("SearchCondition", typeof(SearchCondition))]
        public List<SearchCondition> SearchConditions { get; set; }

        /// <summary>
        ///     Gets or sets a list of categories <seealso cref="SearchCategory" />
        /// </summary>
        [XmlArray("SearchCategories"),
         XmlArrayItem("SearchCategory", typeof(SearchCategory))]
        public List<SearchCategory> SearchCategories { get; set; }
    }
}
