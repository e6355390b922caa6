using System;
using System.Collections.Specialized;
using System.Data.Entity;
using System.Linq;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Desktop.Design.Contracts;

namespace braraVio.Desktop.Design.Data.Model
{
	/// <summary>
	/// The collection members of a container that its other part leaves out.
	/// </summary>
	public partial class LayoutContainer
	{
		/// <summary>
		/// Adds the element at the position; a negative or too large position appends it, any other
		/// moves the children from that position on up by one.
		/// </summary>
		public void Add(ILayoutElement item, int position)
		{
			var entry = item.ArgumentNotNull(nameof(item)).ArgumentIsOfType<LayoutElement>();

			lock (_syncLock)
			{
				if (ChildElements.Any(p => p.ObjectId == entry.ObjectId))
					throw new DuplicateEntryException(entry.ObjectId);

				if (position < 0 || position > ChildElements.Count)
					position = ChildElements.Count;
				else
					MoveOthersUpFrom(position);

				DeletedItems.Remove(entry);
				entry.Position = position;
				entry.ContainerElement = this;
				ChildElements.Add(entry);
			}

			OnCollectionChanged(NotifyCollectionChangedAction.Add, entry);
		}

		public ILayoutElement this[Guid objectId] => Find(objectId) ?? throw new EntityNotFoundException(objectId);

		/// <summary>
		/// The child at the position.
		/// </summary>
		public ILayoutElement this[int position] =>
			ChildElements.FirstOrDefault(p => p.Position == position) ?? throw new ArgumentOutOfRangeException(nameof(position));

		/// <summary>
		/// Reloads the children from the store, unless refreshing is suppressed and not forced.
		/// </summary>
		public void Refresh(bool enforceRefresh = false)
		{
			if (_suppressRefresh && !enforceRefresh)
				return;

			using (var ctx = CreateSafeDataContext<DesignDataContext>())
			{
				ctx.Entry(this).State = EntityState.Unchanged;
				LoadDescendants(ctx);
			}
		}
	}
}
