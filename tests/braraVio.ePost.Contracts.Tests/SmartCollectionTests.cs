using System.Collections.Generic;
using System.Collections.Specialized;
using Xunit;

namespace braraVio.ePost.Contracts.Tests
{
    public sealed class SmartCollectionTests
    {
        /// <summary>
        /// A bulk add (the elements of a mailbox node) tells the view once, with a reset, instead of
        /// once per item; while notifications are suppressed nothing is told.
        /// </summary>
        [Fact]
        public void A_bulk_add_raises_one_reset()
        {
            var collection = new SmartCollection<string>();
            var changes = new List<NotifyCollectionChangedAction>();
            collection.CollectionChanged += (sender, e) => changes.Add(e.Action);

            collection.AddRange(new[] { "a", "b", "c" });
            collection.SuppressCollectionChanged = true;
            collection.AddRange(new[] { "d" });

            Assert.Equal(NotifyCollectionChangedAction.Reset, Assert.Single(changes));
            Assert.Equal(new[] { "a", "b", "c", "d" }, collection);
        }
    }
}
