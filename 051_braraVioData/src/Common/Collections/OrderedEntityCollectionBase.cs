#region START_OF_FILE

#region USING LIST

using System;
using System.Data.Entity;
using System.Linq;
using braraVio.Common.Contracts;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;

#endregion

namespace braraVio.Data.Common.Collections
{
    /// <summary>
    /// Implementation of <see cref="T:braraVio.Data.Contracts.Collections.IDataCollection`1" />
    /// </summary>
    public abstract class OrderedEntityCollectionBase<T, TContext> : EntityCollectionBase<T, TContext>, IOrderedDataCollection<T>
        where T : class, IDataEntityBase, IOrderedElement
        where TContext: DbContext
    {
        /// <summary>
        /// Checks if the elements in the <see cref="E:Collections" /> are out of sync.
        /// </summary>
        public bool NeedsRefresh => Count != CurrentElements.Count(p => p.UniqueId != 0);

        /// <summary>
        /// Gets the element at the given ordering position, or null when none holds it.
        /// </summary>
        public virtual T this[int position] => CurrentElements.FirstOrDefault(p => p.Position == position);

        /// <summary>
        /// Refresh the <see cref="P:CurrentElements" />.
        /// </summary>
        protected virtual void RefreshCurrentElements()
        {
        }

        /// <summary>
        /// Adds the specified item. If the ordering position is -1, the Collection will be extended.
        /// </summary>
        public override void Add(T item)
        {
            var position = Guard.ArgumentNotNull(item, nameof(item)).Position;

            // Put the new element at the last position if no position is specified
            if (position == -1)
            {
                // With -1, position becomes Count taken before base.Add, so the item lands after
                // the existing elements.
                position = Count;
            }

            // Add item
            base.Add(item);

            // Shift elements
            MoveItem(item, position, true);
        }

        /// <summary>
        /// Gets the <see cref="T:braraVio.Data.Contracts.Collections.IDataCollection" />'s <see cref="T:braraVio.Data.Contracts.Collections.IReadOnlyDataCollection`1" /> position of given <paramref name="item" />.
        /// </summary>
        /// <param name="item">Item to look for.</param>
        /// <returns>The item's index.</returns>
        /// <exception cref="T:braraVio.Data.Contracts.Diagnostics.EntityNotFoundException">Thrown when the <paramref name="item" /> is not contained in the collection.</exception>
        public virtual int GetItemPosition(T item)
        {
            Guard.ArgumentNotNull(item, nameof(item));
            // An item whose Position lies outside 0..Count-1 fails here, before the membership
            // check runs.
            Guard.ArgumentIsInRange(item.Position, 0, Count - 1, null);

            if (!Contains(item))
            {
                throw new EntityNotFoundException(item.ObjectId);
            }

            return item.Position;
        }

        /// <summary>
        /// Gets the <see cref="T:braraVio.Data.Contracts.Collections.IDataCollection" />'s <see cref="T:braraVio.Data.Contracts.Collections.IReadOnlyDataCollection`1" /> position of given <paramref name="objectId" />.
        /// </summary>
        /// <param name="objectId">The <see cref="P:braraVio.Data.Contracts.Entity.IDataEntityBase.ObjectId" /> the <paramref name="item" /> to look for.</param>
        /// <returns>The item's index or -1 if there was no item with the specified <paramref name="objectId" />.</returns>
        public virtual int GetItemPosition(Guid objectId)
        {
            if (!Contains(objectId))
            {
                return -1;
            }

            var item = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
            // Returns -1 both when the id is absent and when no element in CurrentElements matches
            // it.
            return item?.Position ?? -1;
        }

        /// <summary>
        /// Not supported by this type.
        /// </summary>
        /// <exception cref="T:System.NotSupportedException">Always thrown.</exception>
        public virtual int GetItemPosition(string name)
        {
            throw new NotSupportedException(braraVio.Data.Messages.Resources.Error_NotSupportedByType);
        }

        /// <summary>
        /// Moves the item. This will cause all other elements between <paramref name="targetPosition" /> and the element's old position to shift.
        /// </summary>
        /// <param name="item">Item to move.</param>
        /// <param name="targetPosition">Position the element shoulb be moved to.</param>
        /// <param name="inserting">set to <c>true</c> for inserting new items with default position.</param>
        /// <returns>The element's old position.</returns>
        public int MoveItem(T item, int targetPosition, bool inserting = false)
        {
            Guard.ArgumentNotNull(item, nameof(item));

            // When not inserting, this check runs before the range guard, so an item already at
            // targetPosition returns at once even when that value is out of range.
            if (!inserting && item.Position == targetPosition)
            {
                return targetPosition;
            }
            
            Guard.ArgumentIsInRange(targetPosition, 0, Count - 1, null);

            if (NeedsRefresh)
            {
                RefreshCurrentElements();
            }
            
            // The caller's instance is swapped for the tracked element with the same ObjectId, so
            // positions are written to the entities the collection holds.
            item = CurrentElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);

            if (item is null)
            {
                throw new EntityNotFoundException();
            }

            try
            {
                // The collection is locked for the whole move and is always unlocked in finally,
                // even when a shift throws.
                SetReadOnly(this, true);
                int oldPosition = item.Position;
                // Parking the moved item at Int32.MinValue keeps it outside every shift range, so
                // the neighbour loop below never moves it along with the others.
                item.Position = Int32.MinValue;
                if (inserting)
                {
                    // On insert the new item is already counted, so every slot from targetPosition
                    // through Count is pushed back by one to free targetPosition.
                    ShiftElements(targetPosition, Count, 1);
                }
                else
                {
                    if (oldPosition > targetPosition)
                    {
                        // Moving toward the front: the items from targetPosition to oldPosition -
                        // 1 each move back one slot, e.g. item at 4 to 1 shifts 1,2,3 to 2,3,4.
                        ShiftUp(targetPosition, oldPosition - 1);
                    }
                    else
                    {
                        // Moving toward the back: the items from oldPosition to targetPosition
                        // move forward one slot; the item's own old slot is already parked, e.g.
                        // item at 1 to 4 shifts 2,3,4 to 1,2,3.
                        ShiftDown(oldPosition, targetPosition);
                    }   
                }
                
                item.Position = targetPosition;

                return oldPosition;
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }

        /// <summary>
        /// Moves the item with given <see cref="P:braraVio.Data.Contracts.Entity.IDataEntityBase.ObjectId" />. This will cause all other elements between <paramref name="targetPosition" /> and the element's old position to shift.
        /// </summary>
        /// <param name="objectId">The id of the element to move.</param>
        /// <param name="targetPosition">Position the element shoulb be moved to.</param>
        /// <returns>The element's old position, or the target position if the element is already there.</returns>
        public int MoveItem(Guid objectId, int targetPosition)
        {
            Guard.ArgumentIsInRange(targetPosition, 0, Count - 1, null);

            if (NeedsRefresh)
            {
                RefreshCurrentElements();
            }

            // The refresh runs before lookup so the indexer and the later shifts see current
            // elements.
            var item = this[objectId];

            if (item.Position == targetPosition)
            {
                return item.Position;
            }

            // Try to move the item
            try
            {
                SetReadOnly(this, true);
                int oldPosition = item.Position;
                // Parked outside all shift ranges, as in the other overload.
                item.Position = Int32.MinValue;

                if (oldPosition > targetPosition)
                {
                    ShiftUp(targetPosition, oldPosition - 1);
                }
                else
                {
                    ShiftDown(oldPosition, targetPosition);
                }

                item.Position = targetPosition;

                return oldPosition;
            }
            catch (Exception ex)
            {
                // The failure is logged and rethrown unchanged; finally still unlocks the
                // collection.
                Logger.Error(ex);
                throw;
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }
        
        /// <summary>
        /// Shifts elements between given positions.
        /// </summary>
        protected void ShiftElements(int startPosition, int endPosition, int increment)
        {
            // no shifting is needed if the the end position is smaller than the start position
            if (startPosition > endPosition)
            {
                // A reversed range shifts nothing; when start equals end, that single slot is
                // shifted.
                return;
            }

            // Only shift elements between the given positions, since the move item action has taken care of the old position of the item.
            foreach (T p in CurrentElements.Where(p => p.Position >= startPosition && p.Position <= endPosition).ToList())
            {
                p.Position += increment;
            }
        }

        /// <summary>
        /// Shifts elements upwards within the given boundaries.
        /// Elements that have a position before <paramref name="startPosition"/> will not be touched.
        /// Elements that have a position after <paramref name="endPosition"/> will not touched.
        /// </summary>
        /// <param name="startPosition">Element's position after which all further elements should be shifted.</param>
        /// <param name="endPosition">Element's position before which all elements shot be shifted.</param>
        /// <param name="increment">The increment by which the position should be shifted.</param>
        protected void ShiftUp(int startPosition, int endPosition = Int32.MaxValue - 1, int increment = 1)
        {
            ShiftElements(startPosition,endPosition,increment);
        }

        /// <summary>
        /// Shifts elements downwords within the given boundaries.
        /// Elements that have a position before <paramref name="startPosition"/> will not be touched.
        /// Elements that have a position after <paramref name="endPosition"/> will not touched.
        /// </summary>
        /// <param name="startPosition">Element's position after which all further elements should be shifted.</param>
        /// <param name="endPosition">Element's position before which all elements shot be shifted.</param>
        /// <param name="increment">The increment by which the position should be shifted.</param>
        protected void ShiftDown(int startPosition, int endPosition = Int32.MaxValue, int increment = 1)
        {
            ShiftElements(startPosition, endPosition, -increment);
        }

        /// <summary>
        /// Removes gaps between elements.
        /// </summary>
        public void Ungap()
        {
            int expectedPosition = 0;
            // Elements are renumbered 0, 1, 2, ... in their current order; e.g. positions 0, 2, 5
            // become 0, 1, 2. Equal positions keep their relative order but get consecutive
            // numbers.
            foreach (T item in CurrentElements.OrderBy(o => o.Position).ToList())
            {
                if (item.Position != expectedPosition)
                {
                    item.Position = expectedPosition;
                }
                expectedPosition++;
            }
        }

        /// <summary>
        /// Sets the order of the <see cref="P:braraVio.Data.Contracts.Collections.IDataCollectionBase`1.CurrentElements" />.
        /// The number of given order must match the number of elements in the <see cref="P:braraVio.Data.Contracts.Collections.IDataCollectionBase`1.CurrentElements" />.
        /// </summary>
        /// <param name="items">The order that should be applied. Make sure that you don;t have gaps and that you order all elements.</param>
        /// <exception cref="T:System.ArgumentException">If the number of elements in<paramref name="items" /> don't match the number of elements in the <see cref="P:braraVio.Data.Contracts.Collections.IDataCollectionBase`1.CurrentElements" /></exception>
        public void SetOrder(T[] items)
        {
            Guard.ArgumentNotNull(items, nameof(items));

            // Only the lengths are compared, so duplicate entries can still pass this check.
            if (items.Length != Count)
            {
                throw new ArgumentException(Messages.Resources.Error_ArraysMustBeOfSameSize);
            }

            if (NeedsRefresh)
            {
                RefreshCurrentElements();
            }

            int position = 0;
            try
            {
                SetReadOnly(this, true);
                while (position < items.Length)
                {
                    var item = items[position];
                    // Each array entry is matched by ObjectId. Its array index becomes the
                    // element's Position.
                    var match = CurrentElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
                    if (match is null)
                    {
                        // An unknown ObjectId stops the loop; entries before it already have their
                        // new positions.
                        throw new ArgumentException();
                    }

                    match.Position = position;
                    position++;
                }
            }
            finally
            {
                SetReadOnly(this, false);
            }
            
        }
    }
}
#endregion
