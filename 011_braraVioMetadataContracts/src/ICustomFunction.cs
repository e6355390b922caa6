using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Entity wrapper interface for custom functions.
    /// </summary>
    public interface ICustomFunction : IDataEntityBase, IDataModificationInfo, IDataCreationInfo
    {
        /// <summary>
        /// Gets or sets an array of arguments that are provided to the function when the function is called.
        /// </summary>
        /// <value>The arguments.</value>
        PropertyDescriptor[] Arguments
        {
            // Arguments and ArgumentTypes are separate arrays; ArgumentTypes has no setter, so
            // keeping it in step is up to the implementation.
            get; set;
        }

        /// <summary>
        /// Gets or sets the arguments type array.
        /// </summary>
        /// <value>The argument types.</value>
        PropertyType[] ArgumentTypes
        {
            // The summary says "sets", but there is no setter.
            get;
        }

        /// <summary>
        /// Expression is an optional comment describing the action performed with function expression.
        /// </summary>
        string Comment
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the expression used to calculate the value of the result.
        /// </summary>
        /// <value>The expression.</value>
        /// <example>
        /// string.Padr(string has1, string has2, int len)
        ///   {
        ///      // return string concatenation of string expr1+padded spaces of combined length of 
        ///      // expr1 + expr2
        ///      return substr(has1 + space(len - length(has1) - length(has2)) + has2), 1, len);
        ///   }
        /// </example>
        string Expression
        {
            // Free-form source text, stored as a string; this interface does not check its syntax.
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

        /// <summary>
        /// Gets or sets the type of the return value.
        /// </summary>
        /// <value>The type of the return value if the function returns a scalar value.</value>
        PropertyType ReturnType
        {
            // Per its value doc, meaningful when the function returns a scalar value.
            get; set;
        }
    }
}
