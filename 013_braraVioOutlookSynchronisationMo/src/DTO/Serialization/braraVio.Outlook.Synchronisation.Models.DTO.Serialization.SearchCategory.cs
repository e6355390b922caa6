using System.Collections.Generic;
using System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    /// Represents a XML search category definition
    /// </summary>
    [XmlRoot("SearchCategory")]
    public sealed class SearchCategory
    {
        /// <summary>
        ///     Gets or sets the internal name for this category.
        /// </summary>
        [XmlAttribute("Name")]
        public string Name { get; set; }

        /// <summary>
        ///     Gets or sets the header shown in the UI.
        /// </summary>
        [XmlAttribute("Text")]
        public string Text { get; set; }

        /// <summary>
        ///     Gets or sets the image that is shown next to the category header.
        /// </summary>
        [XmlAttribute("Image")]
        public string Image { get; set; }

        /// <summary>
        ///     Gets or sets the type name attached to this category.
        /// </summary>
        [XmlAttribute("TypeName")]
        public string TypeName { get; set; }

        /// <summary>
        ///     Represents a list of available children subparts of this category
        /// </summary>
        [XmlArray("Groups"),
         XmlArrayItem("Group", typeof(GroupInfo))]
        public List<GroupInfo> Groups { get; set; }

        /// <summary>
        ///     Represents a list of available search expressions
        /// </summary>
        [XmlArray("SearchExpressions"),
         XmlArrayItem("SearchExpression", typeof(SearchExpression))]
        public List<SearchExpression> SearchExpressions { get; set; }
    }
}
