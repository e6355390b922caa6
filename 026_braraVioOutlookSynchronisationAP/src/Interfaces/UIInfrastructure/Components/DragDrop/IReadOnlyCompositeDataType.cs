using System.Collections.Generic;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components.DragDrop
{
    /// <summary>
    /// Represents the read only interface of "CompositeDataObject".
    /// </summary>
    public interface IReadOnlyCompositeDataType : IDataObject
    {
        /// <summary>
        /// The nested data objects that this composite bundles.
        /// </summary>
        IList<object> Children { get; }

        /// <summary>
        /// Yields every child of type T, and may yield nothing.
        /// </summary>
        IEnumerable<T> FindDataObjects<T>();

        /// <summary>
        /// Single-result form of FindDataObjects; what it returns when nothing matches depends on
        /// the implementation.
        /// </summary>
        T FindDataObject<T>();
    }
}
