using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace braraVio.OrgDataFacade.Model
{
    /// <summary>
    /// A class providing support for grid layout definitions/configuration persistence.
    /// </summary>
    [Table("TableLayouts")]
    public class OrgDataTableLayout
    {
        #region Properties

        /// <summary>
        /// Gets or sets the alignment.
        /// </summary>
        /// <value>
        /// The alignment.
        /// </value>
        [MaxLength(1)]
        public string Alignment { get; set; }

        /// <summary>
        /// Gets or sets the column name.
        /// </summary>
        /// <value>
        /// The column name.
        /// </value>
        [Index("IX_TableLayouts_Main", IsUnique = true, Order = 1)]
        [MinLength(1)]
        [MaxLength(50)]
        public string ColumnName { get; set; }

        /// <summary>
        /// Gets or sets the name of the database field.
        /// </summary>
        /// <value>
        /// The name of the database field.
        /// </value>
        [MaxLength(50)]
        public string DatabaseField { get; set; }

        /// <summary>
        /// Gets or sets the decimals.
        /// </summary>
        /// <value>
        /// The decimals.
        /// </value>
        public int DecimalUnits { get; set; }

        /// <summary>
        /// Gets or sets the expression.
        /// </summary>
        /// <value>
        /// The expression.
        /// </value>
        public string Expression { get; set; }

        /// <summary>
        /// Gets or sets the unique ID.
        /// </summary>
        /// <value>
        /// The unique ID.
        /// </value>
        [Key]
        [Index("PK_TableLayouts", IsUnique = true)]
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        [MaxLength(50)]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the name of the symbol list.
        /// </summary>
        /// <value>
        /// The name of the symbol list.
        /// </value>
        [MaxLength(50)]
        public string SymbolListName { get; set; }

        /// <summary>
        /// Gets or sets the name of the table.
        /// </summary>
        /// <value>
        /// The name of the table.
        /// </value>
        [Index("IX_TableLayouts_Main", IsUnique = true, Order = 0)]
        [MinLength(1)]
        [MaxLength(50)]
        public string TableName { get; set; }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        /// <value>
        /// The title.
        /// </value>
        [MaxLength(50)]
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the title expression.
        /// </summary>
        /// <value>
        /// The title expression.
        /// </value>
        [MaxLength(50)]
        public string TitleExpression { get; set; }

        /// <summary>
        /// Gets or sets the width.
        /// </summary>
        /// <value>
        /// The width.
        /// </value>
        public int Width { get; set; }

        #endregion Properties
    }
}
