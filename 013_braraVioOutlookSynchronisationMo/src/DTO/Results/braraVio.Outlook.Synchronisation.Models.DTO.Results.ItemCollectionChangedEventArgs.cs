using System;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Results;

namespace braraVio.Outlook.Synchronisation.Models.DTO.Results
{
    /// <inheritdoc />
    public sealed class ItemCollectionChangedEventArgs : EventArgs, IItemCollectionChangedEventArgs
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="ItemCollectionChangedEventArgs" /> class.
        /// </summary>
        /// <param name="operation"></param>
        public ItemCollectionChangedEventArgs(CollectionChangeOperation operation) => Operation = operation;

        /// <inheritdoc />
        public CollectionChangeOperation Operation { get; private set; }
    }
}
