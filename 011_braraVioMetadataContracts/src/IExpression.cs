using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// A definition of an expression.
    /// </summary>
    public interface IExpression : IDataEntityBase, IDataModificationInfo, IDataCreationInfo
    {
        /// <summary>
        /// Gets or sets the content of an optional comment describing the action performed for the expression.
        /// </summary>
        /// <value>The comment.</value>
        /// <example>
        ///  Data type: property string
        ///
        ///  [Checks that an invoice exist in the database prior to any value being entered into the invoice field and prevents such an invoice from being saved when not used]
        /// </example> 
        string Comment
        {
            // Descriptive only; it does not affect evaluation of Expression.
            get; set;
        }

        /// <summary>
        /// Gets or sets the value or calculation to perform on the event.
        /// </summary>
        /// <value>The expression.</value>
        /// <example>
        ///  exists invoice
        /// </example>
        string Expression
        {
            // Stored as text; evaluation happens elsewhere.
            get; set;
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <value>The properties.</value>
        new IDataProperties Properties
        {
            // Hides the base Properties with IDataProperties.
            get;
        }

        #region Title Properties

        /// <summary>
        /// Gets or sets the static title.
        /// </summary>
        /// <value>The static title of the expression.</value>
        string StaticTitle
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        /// <value>The title of the expression.</value>
        string Title
        {
            // Settable here, unlike the read-only Title on other descriptors.
            get; set;
        }

        /// <summary>
        /// Kept with StaticTitle and Title under the title region.
        /// </summary>
        string TitleExpression
        {
            get; set;
        }

        #endregion
    }
}
