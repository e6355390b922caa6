/*
 * Stores named string settings as rows of the Properties table.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace braraVio.PortalConnector.Service.Data
{
    [Table("Properties")]
    public class LocalProperty
    {
        /// <summary>
        /// The name is the key and must be set.
        /// </summary>
        [Key]
        [Required]
        public string PropertyName { get; set; }

        public string PropertyValue { get; set; }
    }
}
