/*
 * Tests the ordered and owned entity collections with a small Item entity and an Entity Framework
 * context over Effort's in-memory databases. OrderedItems supplies what the base class needs: a
 * logger, an empty Autofac scope, a current user, and contexts on one shared transient connection.
 * StoredItems gives each instance its own connection, so a test can seed rows and read the result
 * of Save. The tests check positions after Add and MoveItem, that Save deletes a removed row the
 * context has loaded, and that an owned collection keeps its owner.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Common;
using System.Data.Entity;
using System.Linq;
using Autofac;
using braraVio.Common.Contracts;
using braraVio.Data.Common.Collections;
using braraVio.Data.Contracts.Entity;
using log4net;
using Newtonsoft.Json;
using Xunit;

namespace braraVio.Data.Tests
{
    /// <summary>An ordered element as the collections keep it.</summary>
    public class Item : IDataEntityBase, IOrderedElement
    {
        [Key]
        public Guid ObjectId { get; set; } = Guid.NewGuid();

        /// <summary>
        /// Zero means not yet stored, and IsNew is derived from it.
        /// </summary>
        public int UniqueId { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// With the default -1, Add appends the item at the end; a non-negative Position makes Add
        /// insert there instead, as the tests show.
        /// </summary>
        public int Position { get; set; } = -1;

        [NotMapped]
        public bool IsModified { get; set; }

        [NotMapped]
        public bool IsNew => UniqueId == 0;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Fills this instance from JSON instead of creating a new one.
        /// </summary>
        public void ParseJson(string jsonString, JsonSerializerSettings serializerSettings = null) => JsonConvert.PopulateObject(jsonString, this, serializerSettings);

        public string ToJson(JsonSerializerSettings serializerSettings = null) => JsonConvert.SerializeObject(this, serializerSettings);

        /// <summary>
        /// MemberwiseClone copies fields only, so reference members are shared with the clone.
        /// </summary>
        public object Clone() => MemberwiseClone();
    }

    public class ItemContext : DbContext
    {
        /// <summary>
        /// Passing false leaves the connection open when a context is disposed, so the in-memory
        /// database survives from one context to the next.
        /// </summary>
        public ItemContext(DbConnection connection) : base(connection, false)
        {
        }

        public DbSet<Item> Items { get; set; }
    }

    /// <summary>The ordered collection over an in-memory database, owned by an item.</summary>
    public class OrderedItems : OrderedEntityCollectionBase<Item, ItemContext>
    {
        /// <summary>
        /// Static, so every OrderedItems instance and every context it creates share one in-memory
        /// database.
        /// </summary>
        private static readonly DbConnection Connection = Effort.DbConnectionFactory.CreateTransient();
        /// <summary>
        /// An empty container: the collection gets a scope, but nothing is registered in it.
        /// </summary>
        private readonly ILifetimeScope _scope = new ContainerBuilder().Build();

        protected override ILog Logger => LogManager.GetLogger(typeof(OrderedItems));

        protected override ILifetimeScope Scope => _scope;

        /// <summary>
        /// The cast through object is needed because TContext is generic; callers must ask for
        /// ItemContext or the cast fails.
        /// </summary>
        protected override TContext CreateDataContext<TContext>() => (TContext)(object)new ItemContext(Connection);

        protected override bool HasCurrentUser => true;
    }

    /// <summary>The ordered collection over an in-memory database of its own, whose rows a test can write.</summary>
    public class StoredItems : OrderedItems
    {
        /// <summary>
        /// One database per instance, so rows seeded here are not seen by other tests.
        /// </summary>
        private readonly DbConnection _connection = Effort.DbConnectionFactory.CreateTransient();

        protected override TContext CreateDataContext<TContext>() => (TContext)(object)NewContext();

        /// <summary>
        /// Public so the test can open contexts on the same database the collection uses.
        /// </summary>
        public ItemContext NewContext() => new ItemContext(_connection);
    }

    public class OwnedItems : OwnedCollection<Item, Item, ItemContext>
    {
        public OwnedItems(Item owner) : base(owner) { }

        protected override ILog Logger => LogManager.GetLogger(typeof(OwnedItems));

        protected override ILifetimeScope Scope => null;

        /// <summary>
        /// Only the owner is tested, so creating a context is refused outright.
        /// </summary>
        protected override TContext CreateDataContext<TContext>() => throw new NotSupportedException();
    }

    public class CollectionTests
    {
        [Fact]
        public void OrderedCollection_AppendsInOrderAndShiftsOnMove()
        {
            var items = new OrderedItems();
            var first = new Item { Name = "first" };
            var second = new Item { Name = "second" };
            var third = new Item { Name = "third" };
            items.Add(first);
            items.Add(second);
            items.Add(third);

            Assert.Equal(new[] { 0, 1, 2 }, new[] { first.Position, second.Position, third.Position });
            Assert.Same(second, items[1]);

            // Moving the last item to the front shifts the other two back by one each, giving
            // third, first, second.
            Assert.Equal(2, items.MoveItem(third, 0));
            Assert.Equal(new[] { "third", "first", "second" }, Enumerable.Range(0, 3).Select(p => items[p].Name));
            Assert.Equal(2, items.GetItemPosition(second.ObjectId));
            // With three items the valid positions are 0 to 2, so 3 is out of range.
            Assert.Throws<ArgumentOutOfRangeException>(() => items.MoveItem(first, 3));
        }

        [Fact]
        public void OrderedCollection_MoveOneSlotToTheFrontShiftsTheNeighbour()
        {
            var items = new OrderedItems();
            var first = new Item { Name = "first" };
            var second = new Item { Name = "second" };
            items.Add(first);
            items.Add(second);

            // Moving the second item to the front swaps the two positions.
            Assert.Equal(1, items.MoveItem(second, 0));

            Assert.Equal(new[] { 1, 0 }, new[] { first.Position, second.Position });
        }

        [Fact]
        public void OrderedCollection_AddAtAPositionShiftsTheElementsFromThere()
        {
            var items = new OrderedItems();
            var first = new Item { Name = "first" };
            var second = new Item { Name = "second" };
            items.Add(first);
            items.Add(second);

            var inserted = new Item { Name = "inserted", Position = 0 };
            // Position 0 is set before Add, so the item goes in at the front and the existing two
            // move to 1 and 2.
            items.Add(inserted);

            Assert.Equal(new[] { 0, 1, 2 }, new[] { inserted.Position, first.Position, second.Position });
        }

        [Fact]
        public void Save_DeletesARemovedItemThatTheContextAlreadyHolds()
        {
            var items = new StoredItems();
            // A non-zero UniqueId marks the row as already stored rather than new.
            var stored = new Item { Name = "stored", UniqueId = 1 };
            using (var context = items.NewContext())
            {
                context.Items.Add(stored);
                context.SaveChanges();
            }

            // The item was written only to the database, not added to the collection, yet Remove
            // is expected to find it by ObjectId.
            Assert.True(items.Remove(stored.ObjectId));
            using (var context = items.NewContext())
            {
                // Loading first puts the row into the context, the case the test name describes,
                // before Save applies the removal.
                context.Items.Load();
                items.Save(context);
                context.SaveChanges();
            }

            using (var context = items.NewContext())
            {
                // A fresh context on the same connection shows the row deleted.
                Assert.Empty(context.Items);
            }
        }

        [Fact]
        public void OwnedCollection_KeepsItsOwner()
        {
            var owner = new Item { Name = "owner" };
            // The constructor's owner comes back as the same instance.
            Assert.Same(owner, new OwnedItems(owner).Owner);
        }
    }
}
