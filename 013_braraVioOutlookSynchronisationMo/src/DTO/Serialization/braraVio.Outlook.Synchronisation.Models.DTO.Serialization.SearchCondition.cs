using System.Diagnostics;
using System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents a XML search condition definition
    /// </summary>
    [XmlRoot("SearchCondition")]
    [DebuggerDisplay("Description = {Description}")]
    public sealed class SearchCondition
    {
        /// <summary>
        ///     Gets or sets the name of a search condition
        /// </summary>
        [XmlAttribute("Description")]
        public string Description { get; set; }

        /// <summary>
        ///     Gets or sets the request installed
        /// </summary>
        [XmlAttribute("Request")]
        public string Request { get; set; }
    }
}
