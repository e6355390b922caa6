using System.Xml.Serialization;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Serialization
{
    /// <summary>
    ///     Represents the specific group definition for a <see cref="SearchCategory"/>
    /// </summary>
    [XmlRoot("Group")]
    public sealed class GroupInfo
    {
        /// <summary>
        ///     Defines the default group
        /// </summary>
        public static readonly GroupInfo Default = new GroupInfo
        {
            Header = "Allgemein",
            Kind = GroupKind.Default,
            Name = "default"
        };

        /// <summary>
        ///     Gets or sets a value indicating whether group part is expanded
        /// </summary>
        [XmlAttribute("IsExpanded")]
        public bool IsExpanded { get; set; }

        /// <summary>
        ///     Gets or sets the group name
        /// </summary>
        [XmlAttribute("Name")]
        public string Name { get; set; }

        /// <summary>
        ///     Gets or sets group name/header
        /// </summary>
        [XmlAttribute("Header")]
        public string Header { get; set; }

        /// <summary>
        ///     Gets or sets group kind 
        /// </summary>
        [XmlIgnore]
        public GroupKind Kind { get; set; }
    }
}
