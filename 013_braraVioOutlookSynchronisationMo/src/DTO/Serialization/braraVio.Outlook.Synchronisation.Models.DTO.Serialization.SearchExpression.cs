using System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents a XML search expression assigned to the individual <see cref="SearchCategory" />
    /// </summary>
    [XmlRoot("SearchExpression")]
    public sealed class SearchExpression
    {
        /// <summary>
        ///     Gets or sets the expression value.
        /// </summary>
        [XmlAttribute("Value")]
        public string Value { get; set; }

        /// <summary>
        ///     Gets or sets the compare to value.
        /// </summary>
        [XmlAttribute("CompareTo")]
        public string CompareTo { get; set; }

        /// <summary>
        ///     Gets or sets group name which assigns search expression to its logical UI category part.
        /// </summary>
        [XmlAttribute("GroupName")]
        public string GroupName { get; set; }
    }
}
