using System.Collections.Generic;
using System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents a XML configuration for import mechanism
    /// </summary>
    [XmlRoot("ImportConfiguration")]
    public sealed class ImportConfiguration
    {
        /// <summary>
        ///     Gets or sets a list of <see cref="ImportType" />s.
        /// </summary>
        [XmlArray("ImportTypes"),
         XmlArrayItem("ImportType", typeof(ImportType))]
        public List<ImportType> ImportTypes { get; set; }
    }
}
