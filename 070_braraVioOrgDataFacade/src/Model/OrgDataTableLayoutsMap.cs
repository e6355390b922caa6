using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A class providing support for grid layout definitions/configuration persistence.
    /// </summary>
    [Table("TableLayoutsMap")]
    public class OrgDataTableLayoutsMap
    {
        #region Properties

        /// <summary>
        /// Gets or sets the name of the column.
        /// </summary>
        /// <value>
        /// The name of the column.
        /// </value>
        [Index("IX_TableLayoutsMap_Main", IsUnique = true, Order = 1)]
        [Required]
        [MinLength(1)]
        [MaxLength(50)]
        public string ColumnName { get; set; }

        /// <summary>
        /// Gets or sets the unique ID.
        /// </summary>
        /// <value>
        /// The unique ID.
        /// </value>
        [Key]
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the sequence.
        /// </summary>
        /// <value>
        /// The sequence.
        /// </value>
        public int Sequence { get; set; }

        /// <summary>
        /// Gets or sets the layout ID.
        /// </summary>
        /// <value>
        /// The layout ID.
        /// </value>
        public int TableLayoutId { get; set; }

        /// <summary>
        /// Gets or sets the name of the view.
        /// </summary>
        /// <value>
        /// The name of the view.
        /// </value>
        [Index("IX_TableLayoutsMap_Main", IsUnique = true, Order = 0)]
        [Required]
        [MinLength(1)]
        [MaxLength(50)]
        public string ViewName { get; set; }

        #endregion Properties
    }
}
