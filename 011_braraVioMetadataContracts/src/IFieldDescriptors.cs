using braraVio.Common.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// Ordered collection; positions matter for Create and for the integer indexer.
    /// </summary>
    public interface IFieldDescriptors : IOrderedDataCollection<IFieldDescriptor>
    {

        /// <summary>
        /// Gets the <see cref="IFieldDescriptor"/> with the specified index.
        /// </summary>
        IFieldDescriptor this[int index]
        {
            get;
        }

        /// <summary>
        /// Gets the <see cref="IFieldDescriptor"/> with the specified name.
        /// </summary>
        IFieldDescriptor this[string name]
        {
            get;
        }
        
        /// <summary>
        /// The table whose fields this collection holds.
        /// </summary>
        ITableDescriptor Owner
        {
            get;
        }

        /// <summary>
        /// Create an orphan descriptor matching type/kind for the indicated table; otherwise null.
        /// </summary>
        /// <param name="name">The descriptor name or field name if created for a table descriptor or table descriptions collection.</param>
        /// <param name="type">The descriptor type to create.</param>
        /// <param name="stringLength">Length of the string.</param>
        /// <param name="position">The position for the new field. If null appended to the collection.</param>
        /// <returns>An index or field descriptor matching kind/type parameters or null if no type exist for this kind/type.</returns>
        IFieldDescriptor Create(string name, PropertyType type, int stringLength = 0, int position = -1);

        /// <summary>
        /// Create an orphan descriptor matching type/kind for the indicated table; otherwise null.
        /// </summary>
        /// <param name="name">The descriptor name or field name if created for a table descriptor or table descriptions collection.</param>
        /// <param name="sqlName">SQL name of the descriptor name or field name if created for a table descriptor or table descriptions collection.</param>
        /// <param name="type">The descriptor type to create.</param>
        /// <param name="stringLength">Length of the string.</param>
        /// <param name="position">The position for the new field. If null appended to the collection.</param>
        /// <returns>An index or field descriptor matching kind/type parameters or null if no type exist for this kind/type.</returns>
        IFieldDescriptor Create(string name, string sqlName, PropertyType type, int stringLength = 0, int position = -1);

        /// <summary>
        /// Remove the descriptor with matching name within this collection.
        /// </summary>
        /// <param name="name">The descriptor name or field name if created for a table descriptor or table descriptions collection.</param>
        bool Remove(string name);
    }
}
