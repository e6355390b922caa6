using System.Collections.Generic;
using System.Xml.Serialization;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents a XML import type 
    /// </summary>
    [XmlInclude(typeof(FieldMapping))]
    [XmlRoot("ImportType")]
    public sealed class ImportType
    {
        /// <summary>
        ///     Gets or sets the type of the data in the table.
        /// </summary>
        [XmlAttribute("DataType")]
        public string DataType { get; set; }
        /// <summary>
        ///     Gets or sets the type of the file when data type is <c>braraVio.File</c>
        /// </summary>
        [XmlAttribute("FileType")]
        public string FileType { get; set; }
        
        /// <summary>
        ///     Gets or sets a list of <see cref="FieldMapping"/>s. 
        /// </summary>
        [XmlArray("FieldMappings"),
         XmlArrayItem("FieldMapping", typeof(FieldMapping))]
        public List<FieldMapping> FieldMappings { get; set; }
    }
}
