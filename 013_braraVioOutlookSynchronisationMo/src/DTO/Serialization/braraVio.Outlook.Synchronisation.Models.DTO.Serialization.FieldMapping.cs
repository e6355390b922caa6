using System.Xml.Serialization;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents a field mapping XML node for a <seealso cref="ImportType" />
    /// </summary>
    [XmlRoot("FieldMapping")]
    public sealed class FieldMapping
    {
        /// <summary>
        ///     Gets or sets the target field name
        /// </summary>
        [XmlAttribute("Target")]
        public string Target { get; set; }

        /// <summary>
        ///     Gets or sets the query expression
        /// </summary>
        [XmlAttribute("Query")]
        public string Query { get; set; }

        /// <summary>
        ///     Gets or sets the query type for the value resolution
        /// </summary>
        [XmlAttribute("QueryType")]
        public QueryType QueryType { get; set; }
    }
}
