using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts.ComponentModel;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// An entity wrapper for a persisted variable.
    /// </summary>
    public interface IPersistedVariable : IDataEntityBase, IDataModificationInfo, IDataCreationInfo
    {
        /// <summary>
        /// Gets or sets the array separator to use if the variable is an array.
        /// </summary>
        /// <value>The array separator.</value>
        string ArraySeparator
        {
            // Only meaningful when IsArray is true.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the content of an optional comment describing the action performed with variable.
        /// </summary>
        /// <value>The comment.</value>
        string Comment
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the number of values in the array; otherwise 1 if only one item is persisted.
        /// </summary>
        /// <value>The count of values.</value>
        int CountValues
        {
            // Returns 1 for a single value, never 0 for a scalar.
            get;
        }

        /// <summary>
        /// True if the value is an array.
        /// </summary>
        /// <value><c>true</c> if this instance is array; otherwise, <c>false</c>.</value>
        bool IsArray
        {
            // Read-only; it follows from the value and options.
            get;
        }

        /// <summary>
        /// Gets the options for this persisted variable.
        /// </summary>
        /// <value>The options.</value>
        PersistVarOptions Options
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the expression of the variable.
        /// </summary>
        /// <value>The expression.</value>
        string Expression
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the properties.
        /// </summary>
        /// <value>The properties.</value>
        new IDataProperties Properties
        {
            get;
        }

        /// <summary>
        /// Gets the system type for the value of this entity.
        /// </summary>
        /// <value>The type of the system.</value>
        Type SystemType
        {
            // SystemType and ValueType are set separately and can describe the same value twice.
            get; set;
        }

        /// <summary>
        /// Gets or sets the table definition of a custom table variable.
        /// </summary>
        /// <value>The table descriptor for a table valued persisted variable.</value>
        ITableDescriptor Table
        {
            // Per its summary, used only for table-valued variables.
            get; set;
        }

        /// <summary>
        /// Gets or sets the type of the return value.
        /// </summary>
        /// <value>The type of the value if the variable is a scalar value.</value>
        PropertyType ValueType
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        /// <value>The value.</value>
        object Value
        {
            // Untyped; ValueAsArray and ValueAsText return converted views of it.
            get; set;
        }

        /// <summary>
        /// Convert the value to an array.
        /// </summary>
        /// <value>The value as an array.</value>
        Array ValueAsArray
        {
            get;
        }

        /// <summary>
        /// Gets the value as a string.
        /// </summary>
        /// <value>The value as a string.</value>
        string ValueAsText
        {
            get;
        }
    }
}
